/*
 * Contract that invokes a server-side method by name with an object array of arguments and returns
 * an object.
 */
using System.Runtime;


namespace QuabeTro.Remoting 
{
	public interface IRemoteServer 
	{
		object Invoke(string method, object[] args);
	}
}
