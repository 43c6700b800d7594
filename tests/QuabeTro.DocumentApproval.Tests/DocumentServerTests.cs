/*
 * Runs the document server through ServerProxy in two ways: in this process, and over HTTP from a
 * web host started for the test. The in-process tests set the thread principal before each call so
 * the server's role checks see an Author or a Reviewer. Documents travel as DataSets whose first
 * row carries the authorization policy in DocPolicy; a test gets a document, changes its title
 * with Edited and sends it back with an action name. The hosted class prepares a folder, starts
 * the host and registers a binary HTTP client channel before calling; Dispose stops the host and
 * removes the folder. Both classes share one SQL Server collection fixture, so they share one
 * database.
 */
using System;
using System.Collections;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Http;
using System.Security.Principal;
using System.Threading;
using QuabeTro.Constable;
using QuabeTro.DocumentApproval.Server.DataAccess;
using QuabeTro.Remoting;
using Xunit;

namespace QuabeTro.DocumentApproval.Tests
{
	/// <summary>
	/// DocumentServer in this process, called as its callers do, through ServerProxy.
	/// </summary>
	[Collection("SQL Server")]
	public class DocumentServerTests
	{
		private SqlServerFixture _sql;
		private ServerProxy _server = new ServerProxy("QuabeTro.DocumentApproval.Server, QuabeTro.DocumentApproval.Server.DocumentServer");

		public DocumentServerTests(SqlServerFixture sql)
		{
			_sql = sql;
		}

		/// <summary>
		/// The principal stays on this thread until replaced. CreateDocumentAsAuthor succeeds as
		/// Author and then gets PermissionDeniedException after switching to Reviewer, and
		/// DeniedActionChangesNothing switches back and forth the same way.
		/// </summary>
		private static void As(string user, string role)
		{
			Thread.CurrentPrincipal = new GenericPrincipal(new GenericIdentity(user), new string[] { role });
		}

		/// <summary>
		/// Invoke wraps the server's exceptions in TargetInvocationException, as the hosted test
		/// asserts. Rethrowing the inner exception lets Assert.Throws name
		/// PermissionDeniedException or ArgumentException directly.
		/// </summary>
		private DataSet Call(string method, params object[] args)
		{
			try
			{
				return (DataSet)_server.Invoke(method, args);
			}
			catch (TargetInvocationException ex)
			{
				throw ex.InnerException;
			}
		}

		/// <summary>
		/// Every result used here holds the document in the first row of the first table.
		/// </summary>
		private static DataRow Row(DataSet document)
		{
			return document.Tables[0].Rows[0];
		}

		private static string State(DataSet document)
		{
			// A document that is not yet stored has no state_id to assert, so its state is read
			// from the policy object instead, for example "New" right after CreateDocument.
			return ((AuthorizationPolicy)Row(document)["DocPolicy"]).CurrentState.Id;
		}

		/// <summary>
		/// The document as a client sends it back, policy column included, with a new title.
		/// </summary>
		internal static DataSet Edited(DataSet document, string title)
		{
			// Copy duplicates schema and data, so the caller's set keeps its old title.
			// DeniedActionChangesNothing sends the same original document twice and then reads its
			// id.
			DataSet copy = document.Copy();
			copy.Tables[0].Rows[0]["title"] = title;
			return copy;
		}

		private DataSet NewDocument(string action, string title)
		{
			As("ann", "Author");
			// Creates the document and applies the first action in one step, so the result is what
			// the server returned after that action, such as a stored Draft after "Save".
			return Call("ExecuteDocumentAction", action, Edited(Call("CreateDocument"), title));
		}

		[Fact]
		public void CreateDocumentAsAuthor()
		{
			As("ann", "Author");
			DataSet document = Call("CreateDocument");
			// The id stays DBNull until a Save inserts the row.
			Assert.Equal(DBNull.Value, Row(document)["id"]);
			Assert.Equal("ann", Row(document)["author_user_id"]);
			Assert.Equal("New", State(document));
			As("rita", "Reviewer");
			Assert.Throws<PermissionDeniedException>(() => Call("CreateDocument"));
		}

		[Fact]
		public void SaveInsertsThenUpdates()
		{
			DataSet document = NewDocument("Save", "first");
			Assert.Equal("Draft", Row(document)["state_id"]);
			Assert.Equal("Draft", State(document));
			int id = (int)Row(document)["id"];
			document = Call("ExecuteDocumentAction", "SaveAndRelease", Edited(document, "second"));
			// The id from the first insert is kept, which shows the second save updated the row
			// instead of inserting another one.
			Assert.Equal(id, Row(document)["id"]);
			Assert.Equal("second", Row(document)["title"]);
			Assert.Equal("Released", Row(document)["state_id"]);
		}

		[Fact]
		public void SaveAndReleaseThenOpen()
		{
			int id = (int)Row(NewDocument("SaveAndRelease", "released"))["id"];
			As("rita", "Reviewer");
			DataSet document = Call("OpenDocument", id.ToString());
			Assert.Equal("released", Row(document)["title"]);
			Assert.Equal("Released", State(document));
			Assert.Throws<ArgumentException>(() => Call("OpenDocument", "-5"));
		}

		[Fact]
		public void ReviewAndApproveAsReviewer()
		{
			DataSet document = NewDocument("SaveAndRelease", "to review");
			As("rita", "Reviewer");
			document = Call("ExecuteDocumentAction", "Review", Edited(document, "ignored"));
			Assert.Equal("InReview", Row(document)["state_id"]);
			Assert.Equal("rita", Row(document)["reviewer_user_id"]);
			// The reviewer sent the title "ignored", yet the stored title is unchanged, so Review
			// does not write the client's edits.
			Assert.Equal("to review", Row(document)["title"]);
			document = Call("ExecuteDocumentAction", "Approve", Edited(document, "ignored"));
			Assert.Equal("Approved", Row(document)["state_id"]);
			Assert.Equal("ann", Row(document)["author_user_id"]);
		}

		[Fact]
		public void DeleteReturnsNewDocument()
		{
			DataSet document = NewDocument("Save", "to delete");
			int id = (int)Row(document)["id"];
			document = Call("ExecuteDocumentAction", "Delete", Edited(document, "to delete"));
			Assert.Equal(DBNull.Value, Row(document)["id"]);
			Assert.Equal("New", State(document));
			// After Delete, the old id fails the same way a negative id does.
			Assert.Throws<ArgumentException>(() => Call("OpenDocument", id.ToString()));
		}

		[Fact]
		public void DeniedActionChangesNothing()
		{
			DataSet document = NewDocument("Save", "kept");
			As("rita", "Reviewer");
			Assert.Throws<PermissionDeniedException>(() => Call("ExecuteDocumentAction", "Save", Edited(document, "overwritten")));
			As("ann", "Author");
			Assert.Throws<PermissionDeniedException>(() => Call("ExecuteDocumentAction", "Approve", Edited(document, "overwritten")));
			// Reads back from the server rather than the local copy, to prove both denied calls
			// left the stored row as it was.
			DataRow stored = Row(Call("OpenDocument", Row(document)["id"].ToString()));
			Assert.Equal("kept", stored["title"]);
			Assert.Equal("Draft", stored["state_id"]);
		}

		[Fact]
		public void LookupDocumentsFilters()
		{
			NewDocument("Save", "lookup alpha");
			NewDocument("SaveAndRelease", "lookup beta");
			// The first argument matches part of the title regardless of case ("lookup" and
			// "LOOKUP"), and empty strings do not filter. The count of 2 holds only while no other
			// document in the shared database has "lookup" in its title.
			Assert.Equal(2, Call("LookupDocuments", "lookup", "", "", "").Tables[0].Rows.Count);
			DataTable released = Call("LookupDocuments", "LOOKUP", "ann", "", "Released").Tables[0];
			Assert.Equal(1, released.Rows.Count);
			Assert.Equal("lookup beta", released.Rows[0]["title"]);
			Assert.Equal(0, Call("LookupDocuments", "lookup", "nobody", "", "").Tables[0].Rows.Count);
		}
	}

	/// <summary>
	/// DocumentServer published by ASP.NET at DocumentServer.rem (run-web.sh), with a copy of its
	/// folder whose web.config points at this test's SQL Server stand-in.
	/// </summary>
	[Collection("SQL Server")]
	public class HostedDocumentServerTests : IDisposable
	{
		private SqlServerFixture _sql;
		private string _folder;
		private Process _web;
		private ServerProxy _server;

		public HostedDocumentServerTests(SqlServerFixture sql)
		{
			_sql = sql;
			string source = Path.Combine(Hosts.Root, "src/QuabeTro.DocumentApproval.Server");
			// The fixture's port goes into the folder name, so each database instance gets its own
			// folder.
			_folder = Path.Combine(Path.GetTempPath(), "document-server-" + sql.Port);
			Directory.CreateDirectory(Path.Combine(_folder, "bin"));
			foreach (string file in Directory.GetFiles(Path.Combine(source, "bin")))
				File.Copy(file, Path.Combine(_folder, "bin", Path.GetFileName(file)), true);
			foreach (string name in new string[] { "_documentPolicy.caze", "_appPolicy.caze" })
				File.Copy(Path.Combine(source, name), Path.Combine(_folder, name), true);
			string config = File.ReadAllText(Path.Combine(source, "web.config"));
			// Only the server part of the connection string is rewritten. This points the hosted
			// server at the same database that the test's own DocumentDataBase writes to. If
			// web.config lacks that exact text, it is copied unchanged.
			File.WriteAllText(Path.Combine(_folder, "web.config"), config.Replace("127.0.0.1,14330", "127.0.0.1," + sql.Port));

			int port = Hosts.FreePort();
			// Start returns only once the port accepts connections, so the proxy below can call
			// right away.
			_web = Hosts.Start(Path.Combine(Hosts.Root, "run-web.sh"), _folder + " " + port, port);
			// Mono's ASP.NET remoting handler hands no SOAPAction on, so the client speaks the
			// binary formatter; its transport keeps each response's connection, hence the limit.
			System.Net.ServicePointManager.DefaultConnectionLimit = 100;
			// Channels belong to the application domain and outlive this instance, which is built
			// again for every test, so the channel is registered only the first time.
			if (ChannelServices.GetChannel("http binary") == null)
			{
				Hashtable properties = new Hashtable();
				properties["name"] = "http binary";
				ChannelServices.RegisterChannel(new HttpClientChannel(properties, new BinaryClientFormatterSinkProvider()), false);
			}
			_server = new ServerProxy("http://127.0.0.1:" + port + "/DocumentServer.rem");
		}

		public void Dispose()
		{
			Hosts.Stop(_web);
			// The host is stopped first, so the folder it runs from is deleted only after it has
			// exited.
			Directory.Delete(_folder, true);
		}

		[Fact]
		public void PolicyLookupAndOpenOverHttp()
		{
			AuthorizationPolicy policy = (AuthorizationPolicy)_server.Invoke("GetApplicationPolicy");
			Assert.Equal("Running", policy.CurrentState.Id);
			Assert.Equal(1, policy.ActionRules.Count);

			DocumentDataBase db = new DocumentDataBase(_sql.ConnectionString, false);
			int id = (int)db.InsertDocument("hosted", "", "ann", "", "Locked", "Locked").Tables[0].Rows[0]["id"];
			// The row is committed directly, so the server running in another process can find it
			// through LookupDocuments and OpenDocument.
			db.Commit();
			DataTable found = ((DataSet)_server.Invoke("LookupDocuments", new object[] { "hosted", "", "", "" })).Tables[0];
			Assert.Equal(1, found.Rows.Count);

			DataSet document = (DataSet)_server.Invoke("OpenDocument", new object[] { id.ToString() });
			AuthorizationPolicy documentPolicy = (AuthorizationPolicy)document.Tables[0].Rows[0]["DocPolicy"];
			Assert.Equal("Locked", documentPolicy.CurrentState.Id);
			// The document policy carries 13 action rules, against 1 in the application policy.
			Assert.Equal(13, documentPolicy.ActionRules.Count);

			// The document goes back with its policy; the anonymous caller is no Author.
			TargetInvocationException denied = Assert.Throws<TargetInvocationException>(() =>
				_server.Invoke("ExecuteDocumentAction", new object[] { "Unlock", DocumentServerTests.Edited(document, "changed") }));
			Assert.IsType<PermissionDeniedException>(denied.InnerException);
			// A fresh DocumentDataBase reads the stored row, confirming the denied Unlock left the
			// title unchanged.
			Assert.Equal("hosted", new DocumentDataBase(_sql.ConnectionString, false).ReadDocument(id).Tables[0].Rows[0]["title"]);
		}
	}
}
