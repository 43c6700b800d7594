/*
 * Adds to the permission flags a set of hooks that match CollectionBase's protected On* callbacks.
 * Each hook takes the affected collection as an extra first argument, and OnSet and OnSetComplete
 * receive both the replaced value and the new value.
 */
using System.Collections;

namespace QuabeTro.ComponentModel 
{
	public interface ICollectionUpdater : IChangeableCollection
	{
		void OnInsert(CollectionBase collection, int index, object value);
		void OnInsertComplete(CollectionBase collection, int index, object value);
		void OnRemove(CollectionBase collection, int index, object value);
		void OnRemoveComplete(CollectionBase collection, int index, object value);
		void OnClear(CollectionBase collection);
		void OnClearComplete(CollectionBase collection);
		void OnSet(CollectionBase collection, int index, object oldValue, object newValue);
		void OnSetComplete(CollectionBase collection, int index, object oldValue, object newValue);
		void OnValidate(CollectionBase collection, object value);
	}
}
