/*
 * Contract with two methods that forward a sender and ChangeEventArgs, one for the changing event
 * and one for the changed event.
 */
namespace QuabeTro.ComponentModel 
{
	public interface IChangeEventPropagator 
	{
		void PropagateChangingEvent(object sender, ChangeEventArgs e);
		void PropagateChangedEvent(object sender, ChangeEventArgs e);
	}
}
