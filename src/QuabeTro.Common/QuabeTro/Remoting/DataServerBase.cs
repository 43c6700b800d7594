using System;
using System.ComponentModel;
using System.Data;
using QuabeTro.Data;

namespace QuabeTro.Remoting
{
	/// <summary>
	/// Provides an abstraction for a very common server functionality, that of using a database
	/// transaction to consistently track database operations performed by server methods.
	/// </summary>
	public abstract class DataServerBase : ServerBase
	{
		private DataBase _database;

		/// <summary>
		/// Called by the ServerMethodEntryInternal method to initialize a database object.
		/// </summary>
		/// <param name="startTransaction">Indicates whether or not to start a new transaction.</param>
		/// <returns>The method builds and returns a new DataBase object.</returns>
		/// <remarks>
		/// Override this method to hook up your own database provider or creation model.
		/// </remarks>
		protected abstract DataBase InitializeDataBase(bool startTransaction);

		/// <summary>
		/// Called before entering any server method. Initializes the database context.
		/// This method must be called to prepare a database context, one that is transacted.
		/// </summary>
		protected virtual void ServerMethodEntryTransacted()
		{
			// This overwrites any earlier context without closing it, so each entry call must be
			// paired with one exit call.
			_database = InitializeDataBaseInternal(true);
		}

		/// <summary>
		/// Called before entering any server method. Initializes the database context.
		/// This method must be called to prepare a database context, one that is not transacted.
		/// </summary>
		protected virtual void ServerMethodEntryNotTransacted()
		{
			_database = InitializeDataBaseInternal(false);
		}

		/// <summary>
		/// This method previously was used with a typographical mistake. It is kept for
		/// the sake of, but should not be used.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected virtual void ServerMethodEntyNotTransacted()
		{
			// The misspelled name forwards to the correct one, so overriding the correct one also
			// changes this one.
			ServerMethodEntryNotTransacted();
		}

		/// <summary>
		/// Called before exiting a successful server method, one that has no return value.
		/// </summary>
		protected void ServerMethodExitSuccess()
		{
			ServerMethodExitInternal(null, null);
		}

		/// <summary>
		/// Called before exiting a successful server method, one that has an object return value.
		/// </summary>
		protected object ServerMethodExitSuccess(object returnValue)
		{
			return ServerMethodExitInternal(null, returnValue);
		}

		/// <summary>
		/// Called before exiting a successful server method, one that has data set return value.
		/// </summary>
		protected DataSet ServerMethodExitSuccess(DataSet returnValue)
		{
			return (DataSet)ServerMethodExitInternal(null, returnValue);
		}

		/// <summary>
		/// Called before exiting a successful server method, one that has a boolean type return value.
		/// </summary>
		protected bool ServerMethodExitSuccess(bool returnValue)
		{
			return (bool)ServerMethodExitInternal(null, returnValue);
		}

		/// <summary>
		/// Called before exiting a successful server method, one that has an integer type return value.
		/// </summary>
		protected int ServerMethodExitSuccess(int returnValue)
		{
			// The same boxed value comes back on success, so the unboxing cast cannot fail.
			return (int)ServerMethodExitInternal(null, returnValue);
		}

		/// <summary>
		/// Called before exiting a failed server method.
		/// </summary>
		protected virtual void ServerMethodExitFailure(Exception ex)
		{
			ServerMethodExitInternal(ex, null);
		}

		/// <summary>
		/// Provides the default exit functionality for a server method.
		/// </summary>
		/// <param name="ex">If not null, indicates a failure in exiting.</param>
		/// <param name="returnValue">The method's return value, if any.</param>
		[EditorBrowsable(EditorBrowsableState.Never)]
		protected virtual object ServerMethodExitInternal(Exception ex, object returnValue)
		{
			try
			{
				// A missing context is not an error. A non-transacted DataBase's Commit or
				// Rollback simply closes the connection.
				if (ex == null)
				{
					if (GetDataBase() != null)
					{
						GetDataBase().Commit();
					}
					return returnValue;
				}
				else
				{
					if (GetDataBase() != null)
					{
						GetDataBase().Rollback();
					}

					// On failure the exception is not rethrown here, so the server method must
					// throw it itself after calling ServerMethodExitFailure.
					return null;
				}
			}
			finally
			{
				// The field is cleared even if Commit or Rollback throws, so GetDataBase returns
				// null after any exit.
				_database = null;
			}
		}

		private DataBase InitializeDataBaseInternal(bool startTransaction)
		{
			// Entry methods go through this wrapper rather than calling the abstract factory
			// directly.
			return InitializeDataBase(startTransaction);
		}

		/// <summary>
		/// Returns the current database object, initialized by the call to one of the method
		/// entry methods, ServerMethodEntryTransacted or ServerMethodEntryNotTransacted.
		/// </summary>
		protected DataBase GetDataBase()
		{
			return _database;
		}
	}
}
