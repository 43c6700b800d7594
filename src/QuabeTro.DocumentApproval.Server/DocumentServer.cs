using System;
using System.Data;
using System.Diagnostics;
using QuabeTro.Data;
using QuabeTro.Constable;
using QuabeTro.Constable.Model;
using QuabeTro.DocumentApproval.Server.DataAccess;

namespace QuabeTro.DocumentApproval.Server
{
  /// <summary>
  /// Server component that exposes the document approval operations.
  /// </summary>
  public class DocumentServer : QuabeTro.Remoting.DataServerBase
  {
    /// <summary>
    /// Get the application security policy.
    /// </summary>
    public AuthorizationPolicy GetApplicationPolicy()
    {
      return LoadAppPolicy();
    }

    /// <summary>
    /// Create a new document.
    /// </summary>
    public DataSet CreateDocument()
    {
      try
      {
        // Mark the beginning of the execution of a server method.
        ServerMethodEntryNotTransacted();

        // Retrieve the application policy and execute the security action.
        AuthorizationPolicy appPolicy = LoadAppPolicy();
        appPolicy.ExecuteAction("CreateDocument");

        // Retrieve the document policy.
        AuthorizationPolicy docPolicy = LoadDocPolicy();
        docPolicy.CurrentState = docPolicy.States["New"];

        // Create a new document - PERFORMANCE, if we have many rows in the Document table, schema only
        // works much faster than just SELECT * FROM Document.
        DataRow row = DB.GetNewDocument().Tables[0].Rows[0];
        row["title"] = "";
        row["content"] = "";
        row["author_user_id"] = docPolicy.CurrentPrincipal.Identity.Name;
        row["reviewer_user_id"] = "";
        row["state_id"] = docPolicy.CurrentState.Id;
        row["state_name"] = docPolicy.CurrentState.Name;
        AttachAuthorizationPolicyToDocument(docPolicy, row.Table);
        row.Table.DataSet.AcceptChanges();

        // Mark the end of the execution of a server method.
        return ServerMethodExitSuccess(row.Table.DataSet);
      }
      catch(Exception ex)
      {
        ServerMethodExitFailure(ex);
        throw;
      }
    }

    /// <summary>
    /// Execute a document action:
    ///   1) If document is new, action can be New, Save or SaveAndRelease
    ///   2) Otherwise, action can be Delete, Save, SaveAndRelease, Lock, Unlock, Cancel, Approve or Reject.
    /// </summary>
    /// <param name="actionId">action id</param>
    /// <param name="document">document to apply the operation in, can be the new document, or an edited document (command bar).</param>
    /// <returns>all properties returned by the DB, and not changed by the user (Id, author, etc.)</returns>
    public DataSet ExecuteDocumentAction(string actionId, DataSet document)
    {
      // Validate parameters.
      if (actionId == null)
        throw new ArgumentNullException("actionId");
      if (document == null)
        throw new ArgumentNullException("document");
      if (document.Tables.Count == 0)
        throw new ArgumentException("Empty document DataSet.");
      if (document.Tables[0].Rows.Count == 0)
        throw new ArgumentException("Empty document DataTable.");
      
      DataRow row;

      try
      {
        // Mark the beginning of the execution of a server method.
        ServerMethodEntryTransacted();

        // Execute the action.
        row = ExecuteDocumentActionInternal(actionId, document.Tables[0].Rows[0]);

        // Mark the end of the execution of a server method.
        return ServerMethodExitSuccess(row.Table.DataSet);
      }
      catch(Exception ex)
      {
        ServerMethodExitFailure(ex);
        throw;
      }
    }

    /// <summary>
    /// Open an existing document:
    ///   1) Attach the document policy for the document's current state.
    /// </summary>
    /// <remarks>Document should exist in the DB.</remarks>
    /// <param name="id">document id</param>
    /// <returns>the DataSet for the document.</returns>
    public DataSet OpenDocument(string id)
    {
      // Validate parameters.
      if (id == null)
        throw new ArgumentNullException("id");

      DataTable tblDoc;
      AuthorizationPolicy docPolicy;

      try
      {
        // Mark the beginning of the execution of a server method.
        ServerMethodEntryNotTransacted();

        // Read the document.
        tblDoc = DB.ReadDocument(int.Parse(id)).Tables[0];
        if (tblDoc.Rows.Count == 0)
          throw new ArgumentException(string.Format("Document with the given Id ({0}) doesn't exist in the database.", id));

        // Set the document's current state and retrieve it's UserPermissions.
        docPolicy = LoadDocPolicy();
        docPolicy.CurrentState = docPolicy.States[tblDoc.Rows[0]["state_id"].ToString()];
        AttachAuthorizationPolicyToDocument(docPolicy, tblDoc);
        tblDoc.DataSet.AcceptChanges();

        // Mark the end of the execution of a server method.
        return ServerMethodExitSuccess(tblDoc.DataSet);
      }
      catch(Exception ex)
      {
        ServerMethodExitFailure(ex);
        throw;
      }
    }

    /// <summary>
    /// Search for documents with the given criteria.
    /// </summary>
    public DataSet LookupDocuments(
      string title,
      string authorUserId,
      string reviewerUserId,
      string stateId)
    {
      DataTable tblDocuments;

      try
      {
        // Mark the beginning of the execution of a server method.
        ServerMethodEntryNotTransacted();

        // Lookup documents.
        tblDocuments = DB.GetDocuments(
          title, authorUserId, reviewerUserId, stateId).Tables[0];
        tblDocuments.DataSet.AcceptChanges();

        // Mark the end of the execution of a server method.
        return ServerMethodExitSuccess(tblDocuments.DataSet);
      }
      catch(Exception ex)
      {
        ServerMethodExitFailure(ex);
        throw;
      }
    }

    /// <summary>
    /// Execute any document action - for internal use only.
    /// </summary>
    /// <param name="actionId">the action to execute.</param>
    /// <param name="documentRow">the row containing all document's properties.</param>
    /// <returns>the document row after operating on it - needed, since we can add default values.</returns>
    private DataRow ExecuteDocumentActionInternal(string actionId, DataRow documentRow)
    {
      Debug.Assert(actionId != null);
      Debug.Assert(documentRow != null);

      // load the documment policy - will throw an exception if the user can't continue.
      AuthorizationPolicy docPolicy = LoadDocPolicy();

      // Execute this part only if the security action doesn't return a new document, as it's not
      // relevant in that case.
      DataRow docFromDB;
      bool isNewDocument;
      if (documentRow["id"] == DBNull.Value)
      {
        isNewDocument = true;
        docPolicy.CurrentState = docPolicy.States["New"];
      }
      else
      {
        isNewDocument = false;
        docFromDB = DB.ReadDocument(DataHelper.IntFromDB(documentRow["id"])).Tables[0].Rows[0];
        docPolicy.CurrentState = docPolicy.States[docFromDB["state_id"].ToString()];
      }

      // Update the current state object - get editable values. Different data should come from outside
      // the server since the client can't read all that data from the document anyway, and hence, it's impossible
      // to implement it client side - we need server side validation anyway.
      string title = null;
      if (docPolicy.IsPropertyChangeable("title"))
        title = DataHelper.StringFromDB(documentRow["title"]);
      string content = null;
      if (docPolicy.IsPropertyChangeable("content"))
        content = DataHelper.StringFromDB(documentRow["content"]);
      string authorUserId = null;
      if (isNewDocument)
        authorUserId = docPolicy.CurrentPrincipal.Identity.Name;
      string reviewerUserId = null;
      if (isNewDocument)
        reviewerUserId = ""; // reviewer is empty if not set during creation.
      else
        if (actionId == "Review")
        reviewerUserId = docPolicy.CurrentPrincipal.Identity.Name; // current reviewer is set to the principal on the server if it's a review action - making sure.

      // execute here, because for some actions we may depend on the result of the security manager.
      docPolicy.ExecuteAction(actionId);

      // update the client object (append new values).
      DataRow returnRow;
      if (isNewDocument)
      {
        returnRow = DB.InsertDocument(title, content, authorUserId, reviewerUserId,
          docPolicy.CurrentState.Id, docPolicy.CurrentState.Name).Tables[0].Rows[0];
      }
      else 
      {
        if (actionId == "Delete")
        {
          DB.DeleteDocument(DataHelper.IntFromDB(documentRow["id"]));
          returnRow = DB.GetNewDocument().Tables[0].Rows[0];
        }
        else
          returnRow = DB.UpdateDocument(
            DataHelper.IntFromDB(documentRow["id"]), title, content, authorUserId, reviewerUserId,
            docPolicy.CurrentState.Id, docPolicy.CurrentState.Name).Tables[0].Rows[0];
      }
      returnRow["state_id"] = docPolicy.CurrentState.Id;
      returnRow["state_name"] = docPolicy.CurrentState.Name;
      AttachAuthorizationPolicyToDocument(docPolicy, returnRow.Table);
      returnRow.Table.DataSet.AcceptChanges();
      
      // return the row.
      return returnRow;
    }

    /// <summary>
    /// Attach the document policy to a "DocPolicy" column in the document's DataTable.
    /// </summary>
    /// <param name="docPolicy">the policy to attach.</param>
    /// <param name="doc">the document's datatable.</param>
    /// <remarks>will fail if the document has no row, or if the DocPolicy column already exists.</remarks>
    private void AttachAuthorizationPolicyToDocument(AuthorizationPolicy docPolicy, DataTable doc)
    {
      Debug.Assert(docPolicy != null);
      Debug.Assert(doc != null);
      Debug.Assert(doc.Columns["DocPolicy"] == null);
      Debug.Assert(doc.Rows.Count > 0);
      DataColumn colDocPolicy = doc.Columns.Add(
        "DocPolicy", typeof(AuthorizationPolicy));
      doc.Rows[0][colDocPolicy] = docPolicy;
    }

    private DocumentDataBase DB
    {
      get {return (DocumentDataBase)GetDataBase();}
    }

    /// <summary>
    /// Load the database component.
    /// </summary>
    /// <param name="startTransaction">initialize a connection and a transaction also.</param>
    protected override DataBase InitializeDataBase(bool startTransaction)
    {
      // get connection string from the web.config file.
      string connectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
      if (connectionString == null)
      {
        Debug.Assert(false, "Your web.config file doesn't contain a 'ConnectionString' entry in the <appSettings> section.");
        throw new InvalidOperationException("The application isn't configured correctly: missing ConnectionString entry in the application's configuration file.");
      }

      // return the database object.
      return new DocumentDataBase(connectionString, startTransaction);
    }

    /// <summary>
    /// Load the document policy object.
    /// </summary>
    /// <returns>fills the CurrentState and CurrentPrincipal.</returns>
    private AuthorizationPolicy LoadDocPolicy()
    {
      return LoadPolicyFile("_documentPolicy.caze");
    }

    /// <summary>
    /// Load the application policy object.
    /// </summary>
    /// <returns>fills the CurrentPrincipal.</returns>
    private AuthorizationPolicy LoadAppPolicy()
    {
      return LoadPolicyFile("_appPolicy.caze");
    }

    /// <summary>
    /// Load the .caze file that contains a security policy for this application, located
    /// in place of the folder that holds the server assembly.
    /// </summary>
    /// <param name="fileName">the name of the policy file.</param>
    private AuthorizationPolicy LoadPolicyFile(string fileName)
    {
      // Get the physical path to the policy file.
      string codeBase = typeof(DocumentServer).Assembly.GetName(false).CodeBase;
      string[] path = codeBase.Split('/');
      path[path.Length - 2] = fileName;
      string policyFile = string.Join("/", path, 0, path.Length - 1);

      return AuthorizationPolicyLoader.LoadFromFile(policyFile);
    }
  }
}
