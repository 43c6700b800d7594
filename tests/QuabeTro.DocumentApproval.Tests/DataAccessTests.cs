/*
 * Checks the document data access layer against a SQL Server supplied by a shared fixture: the
 * stored procedure wrappers, commit and rollback, and the data server pattern in which a method
 * enters a transaction and exits by committing on success or rolling back on failure. TitleServer
 * follows that pattern and is called through ServerProxy by its type name. Checks rely on ids
 * returned by inserts and on lower bounds of counts rather than on an empty table.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using QuabeTro.Data;
using QuabeTro.DocumentApproval.Server.DataAccess;
using QuabeTro.Remoting;
using Xunit;

namespace QuabeTro.DocumentApproval.Tests
{
	/// <summary>
	/// A data server as its callers write one: each method enters, works, and exits.
	/// </summary>
	public class TitleServer : DataServerBase
	{
		/// <summary>
		/// The proxy receives only the type name, so the connection string reaches the server
		/// through this static field, set before the calls.
		/// </summary>
		public static string ConnectionString;

		/// <summary>
		/// Supplies the database the base class works with, opening a transaction when asked.
		/// </summary>
		protected override DataBase InitializeDataBase(bool startTransaction)
		{
			return new DocumentDataBase(ConnectionString, startTransaction);
		}

		public int Insert(string title, bool fail)
		{
			try
			{
				// Comes first so the insert below runs inside the method's transaction.
				ServerMethodEntryTransacted();
				int id = (int)((DocumentDataBase)GetDataBase()).InsertDocument(title, "", "a", "", "New", "New").Tables[0].Rows[0]["id"];
				// Failing after the insert lets the test check that the failure path undoes it.
				if (fail)
					throw new InvalidOperationException("failed after the insert");
				return ServerMethodExitSuccess(id);
			}
			catch (Exception ex)
			{
				// Reports the failure so the transaction is rolled back, then rethrows so the
				// caller still sees the exception.
				ServerMethodExitFailure(ex);
				throw;
			}
		}
	}

	[Collection("SQL Server")]
	public class DataAccessTests
	{
		private SqlServerFixture _sql;

		public DataAccessTests(SqlServerFixture sql)
		{
			_sql = sql;
		}

		private DocumentDataBase Open(bool transacted)
		{
			return new DocumentDataBase(_sql.ConnectionString, transacted);
		}

		[Fact]
		public void DocumentProceduresWork()
		{
			DocumentDataBase db = Open(false);
			DataRow row = db.InsertDocument("Plan", "text", "ann", "", "Draft", "Draft").Tables[0].Rows[0];
			int id = (int)row["id"];
			Assert.Equal("ann", row["author_user_id"]);
			// The inserted row comes back with 7 columns; ReadDocument keeps that shape even for a
			// missing id, with no rows.
			Assert.Equal(7, row.Table.Columns.Count);
			Assert.Equal("Plan", db.ReadDocument(id).Tables[0].Rows[0]["title"]);
			DataTable missing = db.ReadDocument(-1).Tables[0];
			Assert.Equal(0, missing.Rows.Count);
			Assert.Equal(7, missing.Columns.Count);
			DataTable created = db.GetNewDocument().Tables[0];
			// GetNewDocument gives a row that has not been stored yet, so its id is null.
			Assert.Equal(DBNull.Value, created.Rows[0]["id"]);

			// Null arguments leave those columns as they were, so title and author keep their
			// values.
			row = db.UpdateDocument(id, null, "new text", null, "rev", "Released", "Released").Tables[0].Rows[0];
			Assert.Equal("Plan", row["title"]);
			Assert.Equal("new text", row["content"]);
			Assert.Equal("ann", row["author_user_id"]);
			Assert.Equal("rev", row["reviewer_user_id"]);

			db.InsertDocument("Other plan", "", "bob", "", "Draft", "Draft");
			Assert.True(db.GetDocuments("", "", "", "").Tables[0].Rows.Count >= 2);
			// The title filter finds Plan from plan, and combined filters must all match; the
			// second query fails on the author and returns nothing.
			Assert.Equal(1, db.GetDocuments("plan", "ann", "rev", "Released").Tables[0].Rows.Count);
			Assert.Equal(0, db.GetDocuments("Plan", "bob", null, "Released").Tables[0].Rows.Count);
			// DeleteDocument returns the rows removed, 0 once the document is gone.
			Assert.Equal(1, db.DeleteDocument(id));
			Assert.Equal(0, db.DeleteDocument(id));
			db.Commit();
		}

		[Fact]
		public void UnknownProcedureIsSqlError()
		{
			DocumentDataBase db = Open(false);
			// An unknown procedure raises SqlException whose message names it.
			SqlException ex = Assert.Throws<SqlException>(() => db.FillDataSet(db.CreateStoredProcedureCommand("no_such_procedure")));
			Assert.Contains("no_such_procedure", ex.Message);
			db.Rollback();
		}

		[Fact]
		public void CommitKeepsAndRollbackDrops()
		{
			// The first insert is committed; in the second transaction both a new insert and an
			// update of the kept row are rolled back.
			DocumentDataBase db = Open(true);
			int kept = (int)db.InsertDocument("kept", "", "a", "", "New", "New").Tables[0].Rows[0]["id"];
			db.Commit();
			db = Open(true);
			int dropped = (int)db.InsertDocument("dropped", "", "a", "", "New", "New").Tables[0].Rows[0]["id"];
			db.UpdateDocument(kept, "changed", null, null, null, null, null);
			db.Rollback();
			db = Open(false);
			Assert.Equal("kept", db.ReadDocument(kept).Tables[0].Rows[0]["title"]);
			Assert.Equal(0, db.ReadDocument(dropped).Tables[0].Rows.Count);
			db.Commit();
		}

		[Fact]
		public void DataServerCommitsOnSuccessAndRollsBackOnFailure()
		{
			TitleServer.ConnectionString = _sql.ConnectionString;
			ServerProxy proxy = new ServerProxy("QuabeTro.DocumentApproval.Tests.TitleServer");
			int id = (int)proxy.Invoke("Insert", new object[] { "by server", false });
			// The failure arrives wrapped in TargetInvocationException, the wrapper used for
			// exceptions thrown inside reflected calls.
			Assert.Throws<System.Reflection.TargetInvocationException>(() => proxy.Invoke("Insert", new object[] { "lost", true }));
			DocumentDataBase db = Open(false);
			Assert.Equal("by server", db.ReadDocument(id).Tables[0].Rows[0]["title"]);
			Assert.Equal(0, db.GetDocuments("lost", "", "", "").Tables[0].Rows.Count);
			db.Commit();
		}
	}
}
