/*
 * Contract for objects that raise InstanceChanging and InstanceChanged through ChangeEventHandler.
 */
namespace QuabeTro.ComponentModel 
{
	public interface IChangeEventSource
	{
		event ChangeEventHandler InstanceChanging;
		event ChangeEventHandler InstanceChanged;
	}
}
