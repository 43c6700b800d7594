/*
 * Contract that exposes two arrays of senders, one for property changes and one for collection
 * changes.
 */
namespace QuabeTro.ComponentModel 
{
	public interface IChangeEventObserver
	{
		object[] ObservedPropertyChangeSenders { get; }
		object[] ObservedCollectionChangeSenders { get; }
	}
}
