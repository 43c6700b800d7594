using System;
using System.Data;
using System.Data.SqlClient;

namespace QuabeTro.Data
{
	/// <summary>
	/// Represents a Microsoft SQL Server database call contex.
	/// </summary>
	public class DataBase : MarshalByRefObject, IDisposable
	{
		private SqlConnection _connection;
		private SqlTransaction _transaction;
		private bool _isDisposed;

		/// <summary>
		/// Initializes a new instance of the DataBase class given the connection string
		/// and transaction state.
		/// </summary>
		/// <param name="connectionString">The connection string to the target database.</param>
		/// <param name="startTransaction">Indicates whether or not to start a database transaction.</param>
		/// <exception cref="ArgumentNullException">Raised if any required parameters are null.</exception>
		public DataBase(string connectionString, bool startTransaction)
		{
			if (connectionString == null)
			{
				throw new ArgumentNullException("connectionString");
			}

			_connection = new SqlConnection(connectionString);
			// The connection stays open from here until Commit, Rollback or Dispose.
			_connection.Open();

			if (startTransaction)
			{
				// Serializable holds range locks until Commit or Rollback, so a long-lived
				// instance blocks other writers.
				_transaction = _connection.BeginTransaction(IsolationLevel.Serializable);
			}
		}

		/// <summary>
		/// Gets the underlying data base connection object.
		/// </summary>
		public SqlConnection Connection
		{
			get { return _connection; }
		}

		/// <summary>
		/// Gets the underlying data base transaction object, or null if non has been started.
		/// </summary>
		public SqlTransaction Transaction
		{
			get { return _transaction; }
		}

		/// <summary>
		/// Creates a command for calling a stored procedure.
		/// </summary>
		/// <param name="procedureName">The name of the stored procedure to call.</param>
		/// <param name="args">The parameters to the stored procedure, as name-value pairs.</param>
		/// <returns>The constructed SQL command object.</returns>
		public SqlCommand CreateStoredProcedureCommand(string procedureName, params object[] args)
		{
			if (procedureName == null)
			{
				throw new ArgumentNullException("procedureName");
			}
			if (args == null)
			{
				throw new ArgumentNullException("args");
			}
			CheckDisposed();

			SqlCommand cmd = new SqlCommand();
			cmd.CommandText = procedureName;
			cmd.Connection = Connection;
			// This joins the command to the open transaction, or leaves it null when none was
			// started. SqlClient refuses to run a command on a connection with a pending
			// transaction unless the command carries that transaction.
			cmd.Transaction = Transaction;
			cmd.CommandType = CommandType.StoredProcedure;
			// Arguments are read in name/value pairs, so { "@Id", 5, "@Name", "x" } gives two
			// parameters. Each name must be a string because of the cast.
			for (int i = 0; i + 1 <= args.Length; i += 2)
			{
				SqlParameter param = new SqlParameter((string)args[i], args[i+1]);
				cmd.Parameters.Add(param);
			}
			return cmd;
		}

		/// <summary>
		/// Retrieves data from the result of a command into a new data set object.
		/// </summary>
		/// <param name="cmd">The command whose result to fill the data set with.</param>
		/// <returns>The constructed data set.</returns>
		public DataSet FillDataSet(SqlCommand cmd)
		{
			// The adapter leaves an already open connection open, so the connection can be used
			// again after the fill.
			CheckDisposed();

			DataSet ds = new DataSet();
			using (SqlDataAdapter adapter = new SqlDataAdapter(cmd))
			{
				adapter.Fill(ds);
			}
			return ds;
		}

		/// <summary>
		/// Commits the current transaction.
		/// </summary>
		public void Commit()
		{
			if (_transaction != null)
			{
				_transaction.Commit();
			}

			((IDisposable)this).Dispose();
		}

		/// <summary>
		/// Rolls back the current transaction.
		/// </summary>
		public void Rollback()
		{
			if (_transaction != null)
			{
				_transaction.Rollback();
			}

			((IDisposable)this).Dispose();
		}

		void IDisposable.Dispose()
		{
			if (_isDisposed)
			{
				return;
			}

			try
			{
				DisposeManagedResources();
				DisposeUnmanagedResources();
			}
			finally
			{
				// The flag is set in finally, so the object counts as disposed even if closing
				// throws, and a second Dispose does nothing.
				_isDisposed = true;
				GC.SuppressFinalize(this);
			}
		}

		/// <summary>
		/// Gets a value that indicates whether or not this object has been disposed.
		/// </summary>
		protected bool IsDisposed
		{
			get { return _isDisposed; }
		}

		/// <summary>
		/// Raises an ObjectDisposedException if this object has been disposed.
		/// </summary>
		protected void CheckDisposed()
		{
			if (_isDisposed)
			{
				throw new ObjectDisposedException(ToString());
			}
		}

		/// <summary>
		/// Called by the finalizer to dispose of any unmanaged resources this
		/// object encapsulates.
		/// </summary>
		~DataBase()
		{
			// Only unmanaged cleanup runs here because managed members may already be finalized.
			// Errors are swallowed because an exception thrown from a finalizer ends the process.
			if (!_isDisposed)
			{
				try
				{
					DisposeUnmanagedResources();
				}
				catch
				{}
			}
		}

		/// <summary>
		/// Called by the IDisposable interface implementation to dispose managed resources.
		/// </summary>
		protected virtual void DisposeManagedResources()
		{
			// The transaction is disposed before the connection closes. Disposing a transaction
			// that was never committed rolls it back.
			if (_transaction != null)
			{
				_transaction.Dispose();
			}
			if (_connection != null)
			{
				if (_connection.State != ConnectionState.Closed)
				{
					_connection.Close();
				}
				_connection.Dispose();
			}
			_transaction = null;
			_connection = null;
		}

		/// <summary>
		/// Called by the IDisposable interface implementation to dispose unmanaged resources.
		/// </summary>
		protected virtual void DisposeUnmanagedResources()
		{
			// Nothing here.
		}
	}
}
