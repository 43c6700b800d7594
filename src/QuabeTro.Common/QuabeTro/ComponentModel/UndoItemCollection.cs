/*
 * Holds an ordered list of IUndoItem and is an IUndoItem itself, so a recording of several changes
 * can sit on an undo stack as a single entry. The engine uses it for its undo and redo stacks,
 * pushing with Add and popping through Last and RemoveLast, and also for an open recording. The
 * size is bounded by Limit: adding past it, or lowering it, drops items from the front, which are
 * the oldest. Null and duplicate items are rejected. Undo walks the items backward and Redo walks
 * them forward.
 */
using System;
using System.Collections;

namespace QuabeTro.ComponentModel
{
    public sealed class UndoItemCollection : IEnumerable, IUndoItem
    {
        public UndoItemCollection() : this(UndoEngine.DefaultUndoLimit) { }
        public UndoItemCollection(int limit)
        {
            this.Limit = limit;
        }

        public int Limit
        {
            get
            {
                return this._limit;
            }
            // Negative values throw. Example: lowering from 5 to 3 with 5 items removes the two
            // oldest and keeps former indices 2 to 4; raising the value keeps all items.
            set
            {
                if (value < 0)
                    throw new ArgumentException(ResHelper.GetString("Err.InvalidMaxUndoItemsValue", value));
                if (value == this._limit)
                    return;

                if (value < this._limit)
                    while (this._items.Count > value)
                        this._items.RemoveAt(0);

                this._limit = value;
            }
        }

        /// <summary>
        /// Items are undone last to first, the reverse of the recording order Redo uses.
        /// </summary>
        public void Undo()
        {
            TraceHelper.TraceVerbose("Undoing:");
            for (int i = this.Count - 1; i >= 0; i--)
            {
                IUndoItem item = this[i];
                TraceHelper.TraceVerbose("  Item#{0}: {1} [{2}]", i, item.Label, item.GetType().FullName);
                item.Undo();
            }
        }
        public void Redo()
        {
            TraceHelper.TraceVerbose("Redoing:");
            for (int i = 0; i < this.Count; i++)
            {
                IUndoItem item = this[i];
                TraceHelper.TraceVerbose("  Item#{0}: {1} [{2}]", i, item.Label, item.GetType().FullName);
                item.Redo();
            }
        }

        /// <summary>
        /// Returns the first item's label, which for a recording belongs to the outermost change,
        /// or an empty string when the collection is empty.
        /// </summary>
        public string Label
        {
            get
            {
                if (this.Count == 0)
                    return string.Empty;                

                return this[0].Label;
            }
        }

        public IUndoItem this[int index]
        {
            get
            {
                return (IUndoItem)this._items[index];
            }
        }

        public bool Contains(IUndoItem item)
        {
            return this._items.Contains(item);
        }
        /// <summary>
        /// Duplicates are found with ArrayList.Contains, which compares with Equals. Example: at
        /// Limit 3 with 3 items, the new item makes the count 4, index 0 is removed, and 2 is
        /// returned. At Limit 0 the item is removed at once and -1 is returned.
        /// </summary>
        public int Add(IUndoItem item)
        {
            ValidationHelper.ValidateNotNullArgument(item, "item");
            if (this._items.Contains(item))
                throw new InvalidOperationException(ResHelper.GetString("Err.DuplicateChangeUndoItems", item));

            this._items.Add(item);

            if (this._items.Count > this.Limit)
                this._items.RemoveAt(0);

            return this._items.Count - 1;
        }

        public IUndoItem Last
        {
            get
            {
                if (this._items.Count > 0)
                    return this[this._items.Count - 1];

                return null;
            }
        }
        /// <summary>
        /// On an empty collection ArrayList.RemoveAt(-1) throws ArgumentOutOfRangeException, so the
        /// engine checks Last before calling this.
        /// </summary>
        public void RemoveLast()
        {
            this._items.RemoveAt(this._items.Count - 1);
        }

        /// <summary>Gets the number of items in the collection.</summary>
        public int Count
        {
            get
            {
                return this._items.Count;
            }
        }
        /// <summary>Removes all items from the collection.</summary>
        public void Clear()
        {
            this._items.Clear();
        }

        public IEnumerator GetEnumerator()
        {
            return this._items.GetEnumerator();
        }

        private int _limit;
        private ArrayList _items = new ArrayList();
    }
}
