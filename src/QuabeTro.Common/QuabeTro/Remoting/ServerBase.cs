using System;
using System.Reflection;

namespace QuabeTro.Remoting
{
	/// <summary>
	/// Provides the basis for implementing objects that may be published using .NET remoting,
	/// specifically with MarshalByRefObject.
	/// </summary>
	public abstract class ServerBase : MarshalByRefObject, IRemoteServer
	{
		/// <summary>
		/// Default constructor. Remoting objects must define a no-parameter constructor to
		/// support the CreateInstance() method of the Activator class.
		/// </summary>
		protected ServerBase()
		{
		}

		object IRemoteServer.Invoke(string method, object[] args)
		{
			BindingFlags bindingAttr = BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase;
			Type[] argTypes = Type.EmptyTypes;
			// Null or empty args leave EmptyTypes, which matches only a parameterless overload.
			if (args != null && args.Length > 0)
			{
				argTypes = new Type[args.Length];
				ResolveArgumentTypes(method, args, argTypes);
			}

			MethodInfo info = this.GetType().GetMethod(method, bindingAttr, null, argTypes, null);
			// Only methods declared on a subclass of ServerBase can be called. Members of Object
			// and MarshalByRefObject, such as ToString, are refused even though they are public.
			if (info == null || info.DeclaringType == null || !info.DeclaringType.IsSubclassOf(typeof(ServerBase)))
			{
				throw new System.Reflection.TargetException(string.Format("Method '{0}' not found on '{1}'.",
					method, this.GetType().FullName));
			}
			// Exceptions thrown by the target method arrive wrapped in TargetInvocationException.
			return info.Invoke(this, args);
		}

		/// <summary>
		/// Resolves the types of all arguments into the give types array.
		/// </summary>
		/// <param name="method">The method name to invoke.</param>
		/// <param name="args">The arguments to this method.</param>
		/// <param name="argTypes">The destination argument types array.</param>
		protected virtual void ResolveArgumentTypes(string method, object[] args, Type[] argTypes)
		{
			for (int i = 0; i < args.Length; i++)
			{
				// A null argument has no runtime type to pick an overload by, so it is rejected.
				if (args[i] == null)
				{
					throw new ArgumentNullException("args[" + i.ToString() + "]");
				}
				argTypes[i] = args[i].GetType();
			}
		}
	}
}
