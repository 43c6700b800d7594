/*
 * Runs the document stored procedures (insert, update, list, read, delete) over the connection and
 * optional transaction that the DataBase base class sets up from the constructor arguments. Each
 * method builds a flat array of parameter names and values. It passes that array with a procedure
 * name to CreateStoredProcedureCommand, then either fills a DataSet or runs a non-query.
 * GetNewDocument reuses the read procedure to get an empty table with the right columns.
 */
using System.Data;
using System.Data.SqlClient;
using QuabeTro.Data;

namespace QuabeTro.DocumentApproval.Server.DataAccess
{
	public class DocumentDataBase : DataBase
	{
		public DocumentDataBase(string connectionString, bool startTransaction) : base(connectionString, startTransaction)
		{
		}

		public DataSet InsertDocument(object title, object content, object authorUserId, object reviewerUserId, object stateId, object stateName)
		{
			// Even indexes hold parameter names and the next odd index holds that parameter's
			// value, so six fields need 12 slots; a name and value that get out of step would bind
			// values to the wrong parameters.
			object[] parameters = new object[12];
			parameters[0] = "@title";
			parameters[1] = DataHelper.StringToDB(title);
			parameters[2] = "@content";
			parameters[3] = DataHelper.StringToDB(content);
			parameters[4] = "@author_user_id";
			parameters[5] = DataHelper.StringToDB(authorUserId);
			parameters[6] = "@reviewer_user_id";
			parameters[7] = DataHelper.StringToDB(reviewerUserId);
			parameters[8] = "@state_id";
			parameters[9] = DataHelper.StringToDB(stateId);
			parameters[10] = "@state_name";
			parameters[11] = DataHelper.StringToDB(stateName);
			SqlCommand storedProcedureCommand = CreateStoredProcedureCommand("quabetro_da_sp_insert_document", parameters);
			return this.FillDataSet(storedProcedureCommand);
		}

		public DataSet UpdateDocument(int id, object title, object content, object authorUserId, object reviewerUserId, object stateId, object stateName)
		{
			object[] parameters = new object[14];
			parameters[0] = "@id";
			// The id goes in as a plain int, while every other value first passes through
			// DataHelper.StringToDB.
			parameters[1] = id;
			parameters[2] = "@title";
			parameters[3] = DataHelper.StringToDB(title);
			parameters[4] = "@content";
			parameters[5] = DataHelper.StringToDB(content);
			parameters[6] = "@author_user_id";
			parameters[7] = DataHelper.StringToDB(authorUserId);
			parameters[8] = "@reviewer_user_id";
			parameters[9] = DataHelper.StringToDB(reviewerUserId);
			parameters[10] = "@state_id";
			parameters[11] = DataHelper.StringToDB(stateId);
			parameters[12] = "@state_name";
			parameters[13] = DataHelper.StringToDB(stateName);
			SqlCommand storedProcedureCommand = CreateStoredProcedureCommand("quabetro_da_sp_update_document", parameters);
			return this.FillDataSet(storedProcedureCommand);
		}

		public DataSet GetDocuments(object title, object authorUserId, object reviewerUserId, object stateId)
		{
			object[] parameters = new object[8];
			parameters[0] = "@title";
			parameters[1] = DataHelper.StringToDB(title);
			parameters[2] = "@author_user_id";
			parameters[3] = DataHelper.StringToDB(authorUserId);
			parameters[4] = "@reviewer_user_id";
			parameters[5] = DataHelper.StringToDB(reviewerUserId);
			parameters[6] = "@state_id";
			parameters[7] = DataHelper.StringToDB(stateId);
			SqlCommand storedProcedureCommand = CreateStoredProcedureCommand("quabetro_da_sp_get_documents", parameters);
			return this.FillDataSet(storedProcedureCommand);
		}

		public DataSet ReadDocument(int id)
		{
			object[] parameters = new object[2];
			parameters[0] = "@id";
			parameters[1] = id;
			SqlCommand storedProcedureCommand = CreateStoredProcedureCommand("quabetro_da_sp_read_document", parameters);
			return this.FillDataSet(storedProcedureCommand);
		}

		public DataSet GetNewDocument()
		{
			// Reading id -1 is expected to return the table's columns but no rows, and the assert
			// checks this in debug builds only.
			DataTable table = this.ReadDocument(-1).Tables[0];
			System.Diagnostics.Debug.Assert(table.Rows.Count == 0);
			// Adding one blank row gives callers a single editable record, returned inside the
			// same DataSet the read filled.
			table.Rows.Add(table.NewRow());
			return table.DataSet;
		}

		public int DeleteDocument(int id)
		{
			object[] parameters = new object[2];
			parameters[0] = "@id";
			parameters[1] = id;
			SqlCommand storedProcedureCommand = CreateStoredProcedureCommand("quabetro_da_sp_delete_document", parameters);
			// Returns the count from ExecuteNonQuery instead of filling a DataSet.
			return storedProcedureCommand.ExecuteNonQuery();
		}
	}
}
