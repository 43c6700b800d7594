-- Schema of the document approval database: the documents table and the five procedures that
-- DocumentDataBase calls. Every value arrives as a parameter.

CREATE TABLE documents (
	id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
	title nvarchar(256) NULL,
	content nvarchar(4000) NULL,
	author_user_id nvarchar(256) NULL,
	reviewer_user_id nvarchar(256) NULL,
	state_id nvarchar(256) NULL,
	state_name nvarchar(256) NULL
)
GO

CREATE PROCEDURE quabetro_da_sp_insert_document
	@title nvarchar(256), @content nvarchar(4000), @author_user_id nvarchar(256),
	@reviewer_user_id nvarchar(256), @state_id nvarchar(256), @state_name nvarchar(256)
AS
	INSERT INTO documents (title, content, author_user_id, reviewer_user_id, state_id, state_name)
	VALUES (@title, @content, @author_user_id, @reviewer_user_id, @state_id, @state_name)
	SELECT id, title, content, author_user_id, reviewer_user_id, state_id, state_name
	FROM documents WHERE id = SCOPE_IDENTITY()
GO

-- A NULL parameter keeps the stored value of its column.
CREATE PROCEDURE quabetro_da_sp_update_document
	@id int, @title nvarchar(256), @content nvarchar(4000), @author_user_id nvarchar(256),
	@reviewer_user_id nvarchar(256), @state_id nvarchar(256), @state_name nvarchar(256)
AS
	UPDATE documents SET
		title = ISNULL(@title, title),
		content = ISNULL(@content, content),
		author_user_id = ISNULL(@author_user_id, author_user_id),
		reviewer_user_id = ISNULL(@reviewer_user_id, reviewer_user_id),
		state_id = ISNULL(@state_id, state_id),
		state_name = ISNULL(@state_name, state_name)
	WHERE id = @id
	SELECT id, title, content, author_user_id, reviewer_user_id, state_id, state_name
	FROM documents WHERE id = @id
GO

-- No row, but the same columns, when no document has that id.
CREATE PROCEDURE quabetro_da_sp_read_document
	@id int
AS
	SELECT id, title, content, author_user_id, reviewer_user_id, state_id, state_name
	FROM documents WHERE id = @id
GO

-- NULL or '' leaves a filter out; the title matches as a substring.
CREATE PROCEDURE quabetro_da_sp_get_documents
	@title nvarchar(256), @author_user_id nvarchar(256), @reviewer_user_id nvarchar(256),
	@state_id nvarchar(256)
AS
	SELECT id, title, content, author_user_id, reviewer_user_id, state_id, state_name
	FROM documents
	WHERE (ISNULL(@title, '') = '' OR title LIKE '%' + @title + '%')
		AND (ISNULL(@author_user_id, '') = '' OR author_user_id = @author_user_id)
		AND (ISNULL(@reviewer_user_id, '') = '' OR reviewer_user_id = @reviewer_user_id)
		AND (ISNULL(@state_id, '') = '' OR state_id = @state_id)
	ORDER BY id
GO

CREATE PROCEDURE quabetro_da_sp_delete_document
	@id int
AS
	DELETE FROM documents WHERE id = @id
GO
