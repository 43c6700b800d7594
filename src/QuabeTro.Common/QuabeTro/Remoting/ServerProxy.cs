using System;
using System.Reflection;

namespace QuabeTro.Remoting
{
	/// <summary>
	/// A client interface for accessing a remote object's IRemoteServer.Invoke() special method.
	/// </summary>
	public class ServerProxy : IRemoteServer
	{
		private IRemoteServer _server;

		/// <summary>
		/// Initializes a new instance of the ServerProxy class given a remoting URL or type name
		/// combination. The object type must implement IRemoteServer and have a default
		/// no-parameter constructor.
		/// </summary>
		/// <param name="serverUrlOrTypeName">A remoting URL or a CLR type name to instantiate.
		/// For example: TCP://domain:port/TcpService.rem.</param>
		/// <remarks>
		/// Examples:
		/// 
		/// The following snippet invokes the CLR remoting infrastructure to create an object
		/// whose endpoind is the TCP remoting server and the URI is "TcpService".
		/// ServerProxy svr = new ServerProxy("tcp://someserver:80/TcpService");
		/// 
		/// The following snippet does not use remoting at all, but instantiates a type
		/// named "TestType" from the calling assembly. The assembly is always situated on
		/// the local computer.
		/// ServerProxy svr = new ServerProxy("TestType");
		/// </remarks>
		/// <exception cref="ArgumentNullException"><i>serverUrlOrTypeName</i> is null.</exception>
		/// <exception cref="ArgumentException"><i>serverUrlOrTypeName</i> is an invalid URL or does
		/// not resolve to type that implements IRemoteServer.</exception>
		/// <exception cref="System.TypeLoadException">Cannot locate the type with the requested name.</exception>
		public ServerProxy(string serverUrlOrTypeName)
		{
			if (serverUrlOrTypeName == null)
			{
				throw new ArgumentNullException("serverUrlOrTypeName");
			}

			// Any string containing "//" is treated as a remoting URL. GetObject only builds a
			// proxy, so a wrong URL or a server that cannot be reached shows up at the first
			// Invoke, not here.
			if (serverUrlOrTypeName.IndexOf("//") >= 0)
			{
				// Connect to the remote server at the given URL.
				_server = Activator.GetObject(typeof(IRemoteServer), serverUrlOrTypeName) as IRemoteServer;
			}
			else
			{
				// Create a new instance locally and directly (no remoting involved).
				int commaPos = serverUrlOrTypeName.IndexOf(',');
				// Text before the first comma is the assembly and the rest is the type, e.g. "Lib,
				// Lib.Svc" gives assembly "Lib" and type "Lib.Svc". A leading comma (position 0)
				// falls through to the calling-assembly lookup.
				if (commaPos > 0)
				{
					string assemblyName = serverUrlOrTypeName.Substring(0, commaPos).Trim();
					string typeName = serverUrlOrTypeName.Substring(commaPos+1).Trim();
					_server = Activator.CreateInstance(assemblyName, typeName).Unwrap() as IRemoteServer;
				}
				else
				{
					// The type is looked up in the assembly that called this constructor. The
					// lookup ignores case and throws TypeLoadException when nothing matches.
					Assembly assembly = Assembly.GetCallingAssembly();
					Type type = assembly.GetType(serverUrlOrTypeName, true, true);
					// Passing false means only a public parameterless constructor can be used.
					_server = Activator.CreateInstance(type, false) as IRemoteServer;
				}
			}

			// The as-casts give null when the created object does not implement IRemoteServer.
			if (_server == null)
			{
				throw new ArgumentException(string.Format("Cannot create an instance of '{0}'.",
					serverUrlOrTypeName), serverUrlOrTypeName);
			}
		}

		/// <summary>
		/// Initializes a new instance of the ServerProxy class wrapping the given IRemoteServer instance.
		/// </summary>
		/// <param name="server">An IRemoteServer instance.</param>
		/// <exception cref="System.ArgumentNullException"><i>server</i> is null.</exception>
		public ServerProxy(IRemoteServer server)
		{
			if (server == null)
			{
				throw new ArgumentNullException("server");
			}
			_server = server;
		}

		/// <summary>
		/// Shadows IRemoteServer.Invoke() by delegating the call to the server directly.
		/// </summary>
		public virtual object Invoke(string method, object[] args)
		{
			return _server.Invoke(method, args);
		}

		/// <summary>
		/// Calls IRemoteServer.Invoke explicitly.
		/// </summary>
		public object Invoke(string method)
		{
			// An empty array is passed rather than null, which ServerBase resolves the same way:
			// to the parameterless overload.
			return this.Invoke(method, new object[] {});
		}

		/// <summary>
		/// Provides access to the underlying remote server.
		/// </summary>
		protected IRemoteServer RemoteServer
		{
			get { return _server; }
		}
	}
}
