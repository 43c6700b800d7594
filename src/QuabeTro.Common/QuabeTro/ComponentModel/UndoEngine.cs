/*
 * Records changes made to an IChangeEventSource and replays them through undo and redo stacks. The
 * engine subscribes to the source's InstanceChanging and InstanceChanged events. On a changing
 * event it asks the event args for a ChangeUndoManager and appends it to a pending
 * UndoItemCollection, which is the open recording. On a changed event it commits the matching
 * manager, and when that manager is the first in the recording, the whole recording is pushed as
 * one undo item. Undo and Redo move the last item between the two stacks, and both throw while a
 * recording is open or another undo/redo is running. An UndoGroup keeps one recording open across
 * many change pairs until the group is committed or rolled back, and only one group can be active
 * at a time.
 */
using System;
using System.Text;

namespace QuabeTro.ComponentModel
{
    public sealed class UndoEngine
    {
        public UndoEngine() : this(null) { }
        public UndoEngine(IChangeEventSource rootInstance) : this(rootInstance, DefaultUndoLimit) { }
        public UndoEngine(IChangeEventSource rootInstance, int undoLimit)
        {
            // Assigning through the property subscribes to the source's events and clears all
            // history before the limits are applied.
            this.RootInstance = rootInstance;
            this._undoItems.Limit = undoLimit;
            this._redoItems.Limit = undoLimit;
        }

        /// <summary>Raised after <see cref="Undo" />.</summary>
        public event EventHandler UndoComplete;
        /// <summary>Raised after <see cref="Redo" />.</summary>
        public event EventHandler RedoComplete;

        /// <summary>
        /// Replacing the source unsubscribes from the old one, discards all history, any open
        /// recording and any active group, then subscribes to the new source; assigning null only
        /// detaches.
        /// </summary>
        public IChangeEventSource RootInstance
        {
            get
            {
                return this._rootInstance;
            }
            set
            {
                if (this._rootInstance != null)
                {
                    this._rootInstance.InstanceChanging -= HandleRootInstanceChanging;
                    this._rootInstance.InstanceChanged -= HandleRootInstanceChanged;
                }
                this._rootInstance = value;

                this.Clear();

                if (this._rootInstance != null)
                {
                    this._rootInstance.InstanceChanging += HandleRootInstanceChanging;
                    this._rootInstance.InstanceChanged += HandleRootInstanceChanged;
                }
            }
        }

        /// <summary>
        /// An active group is detached, so a later Commit on it throws ObjectDisposedException and
        /// a later Rollback on it returns false.
        /// </summary>
        public void Clear()
        {
            if (this._pendingUndoItems != null) this.CancelPendingUndoItems();
            if (this._activeUndoGroup != null) this.RollbackUndoGroup();
            this._undoItems.Clear();
            this._redoItems.Clear();
        }

        /// <summary>
        /// HandleRootInstanceChanging takes this label for the next recorded change and resets it
        /// to null on every changing event it handles, even one that ends up not recorded.
        /// BeginUndoGroup also writes its label here.
        /// </summary>
        public string NextChangeLabel
        {
            get
            {
                return this._nextChangeLabel;
            }
            set
            {
                this._nextChangeLabel = value;
            }
        }
        /// <summary>
        /// The getter reads the undo stack and the setter applies the value to both stacks;
        /// lowering it drops the oldest entries at once.
        /// </summary>
        public int Limit
        {
            get
            {
                return _undoItems.Limit;
            }
            set
            {
                this._undoItems.Limit = value;
                this._redoItems.Limit = value;
            }
        }
        public UndoItemCollection UndoItems
        {
            get
            {
                return _undoItems;
            }
        }
        public UndoItemCollection RedoItems
        {
            get
            {
                return _redoItems;
            }
        }

        /// <summary>
        /// Unlike Undo, this does not look at IsRecording.
        /// </summary>
        public bool CanUndo
        {
            get
            {
                return !this.IsUndoingOrRedoing && this._undoItems.Last != null;
            }
        }
        /// <summary>
        /// For a committed recording this is the label of its first manager, because
        /// UndoItemCollection.Label returns the label of its first item.
        /// </summary>
        public string UndoLabel
        {
            get
            {
                if (_undoItems.Last != null)
                    return _undoItems.Last.Label;

                return string.Empty;
            }
        }
        public void Undo()
        {
            this.EnsureNotUndoingOrRedoing();
            this.EnsureNotRecording();

            // While the flag is set, both change handlers ignore the events raised by item.Undo,
            // so replaying a change does not record a new one.
            this._isUndoing = true;
            try
            {
                IUndoItem item = this._undoItems.Last;
                if (item == null)
                    throw new UndoException(ResHelper.GetString("Err.NothingToUndo"));

                // If item.Undo throws, the item stays on the undo stack; the finally block still
                // clears the flag and raises UndoComplete, including in the nothing-to-undo case.
                item.Undo();
                this._undoItems.RemoveLast();
                this._redoItems.Add(item);
            }
            finally
            {
                this._isUndoing = false;
                this.OnUndoComplete();
            }
        }

        public bool CanRedo
        {
            get
            {
                return !this.IsUndoingOrRedoing && this._redoItems.Last != null;
            }
        }
        public string RedoLabel
        {
            get
            {
                if (_redoItems.Last != null)
                    return _redoItems.Last.Label;

                return string.Empty;
            }
        }
        public void Redo()
        {
            this.EnsureNotUndoingOrRedoing();
            this.EnsureNotRecording();

            // Mirrors Undo: the redo stack's top item is replayed and then moved back onto the
            // undo stack.
            this._isRedoing = true;
            try
            {
                IUndoItem item = this._redoItems.Last;
                if (item == null)
                    throw new UndoException(ResHelper.GetString("Err.NothingToRedo"));

                item.Redo();
                this._redoItems.RemoveLast();
                this._undoItems.Add(item);
            }
            finally
            {
                this._isRedoing = false;
                this.OnRedoComplete();
            }
        }

        public bool IsUndoing
        {
            get
            {
                return _isUndoing;
            }
        }
        public bool IsRedoing
        {
            get
            {
                return _isRedoing;
            }
        }
        /// <summary>
        /// While false, both change handlers ignore events and group begin or commit throws.
        /// Setting the current value returns at once; any real change throws during undo, redo or
        /// recording.
        /// </summary>
        public bool IsEnabled
        {
            get
            {
                return _isEnabled;
            }
            set
            {
                if (_isEnabled == value)
                    return;

                this.EnsureNotUndoingOrRedoing();
                this.EnsureNotRecording();

                _isEnabled = value;
            }
        }
        public bool IsUndoingOrRedoing
        {
            get
            {
                return this.IsUndoing || this.IsRedoing;
            }
        }
        /// <summary>
        /// Only checked by HandleRootInstanceChanging when a new changing event arrives while a
        /// recording is open outside a group, so no timer is involved.
        /// </summary>
        public TimeSpan RecordingExpirationInterval
        {
            get
            {
                return _recordingExpirationInterval;
            }
            set
            {
                _recordingExpirationInterval = value;
            }
        }
        public bool IsRecording
        {
            get
            {
                return _pendingUndoItems != null;
            }
        }
        /// <summary>
        /// Discards the open recording without storing it and returns whether there was one.
        /// </summary>
        public bool ResetRecording()
        {
            if (this._pendingUndoItems != null)
            {
                this.CancelPendingUndoItems();
                return true;
            }

            return false; // nothing was there...
        }

        public bool IsUndoGroupActive
        {
            get
            {
                return _activeUndoGroup != null;
            }
        }
        public UndoGroup BeginUndoGroup()
        {
            return this.BeginUndoGroup(null);
        }
        /// <summary>
        /// With an explicit label, that label is also stored in NextChangeLabel. Without one, the
        /// current NextChangeLabel is used or, if that is null, a resource default, which is then
        /// stored. Example: with NextChangeLabel "Paste", BeginUndoGroup(null) makes a group
        /// labelled "Paste". The first changing event then gives "Paste" to its manager, and the
        /// committed collection's Label becomes "Paste".
        /// </summary>
        public UndoGroup BeginUndoGroup(string label)
        {
            this.EnsureEnabled();
            this.EnsureNotUndoingOrRedoing();
            this.EnsureNotRecording();

            if (this._activeUndoGroup != null)
                throw new UndoException(ResHelper.GetString("Err.NestedBeginUndoGroup"));

            if (label != null)
                this._nextChangeLabel = label;
            else
            {
                if (this._nextChangeLabel != null)
                    label = this._nextChangeLabel;
                else
                    this._nextChangeLabel = label = ResHelper.GetString("Info.UndoGroupLabel");
            }

            // Opening the recording here keeps IsRecording true for the group's whole lifetime. As
            // a result Undo and Redo throw, and HandleRootInstanceChanged never pushes it on its
            // own.
            this.AllocatePendingUndoItems();
            this._activeUndoGroup = new UndoGroup(this, label);

            TraceHelper.TraceVerbose("Undo group '{0}' activated.", label);
            return this._activeUndoGroup;
        }
        public void CommitUndoGroup()
        {
            this.CommitUndoGroup(this._activeUndoGroup);
        }
        /// <summary>
        /// The group must be the active one by reference. All changes recorded since BeginUndoGroup
        /// become one undo item, and the redo stack is cleared. A group that saw no changes still
        /// pushes an empty collection whose Label is empty and whose Undo and Redo do nothing.
        /// </summary>
        public void CommitUndoGroup(UndoGroup group)
        {
            this.EnsureEnabled();
            this.EnsureNotUndoingOrRedoing();

            if (this._activeUndoGroup == null)
                throw new UndoException(ResHelper.GetString("Err.StandaloneCommitUndoGroup"));
            if (!object.ReferenceEquals(this._activeUndoGroup, group))
                throw new UndoException(ResHelper.GetString("Err.InvalidUndoGroup"));

            string label = this._activeUndoGroup.Label;

            // Detaching first makes any later Commit on the same group throw and any later
            // Rollback return false.
            this._activeUndoGroup.ReleaseOwner();
            this._activeUndoGroup = null;

            this.CommitPendingUndoItems();

            TraceHelper.TraceVerbose("Undo group '{0}' committed.", label);
        }
        /// <summary>
        /// Reports failure by returning false instead of throwing, because UndoGroup.Rollback and
        /// Dispose call it and return its result.
        /// </summary>
        public bool RollbackUndoGroup(UndoGroup group)
        {
            if (this._activeUndoGroup == null || !object.ReferenceEquals(this._activeUndoGroup, group))
            {
                TraceHelper.TraceVerbose("Cannot rollback undo group; mismatched group parameter or no group active.");
                return false;
            }
            if (!(this.IsEnabled && !this.IsUndoingOrRedoing))
            {
                TraceHelper.TraceVerbose("Cannot rollback undo group; IsEnabled={0}, IsUndoing={1}, IsRedoing={2}.", this.IsEnabled, this.IsUndoing, this.IsRedoing);
                return false;
            }

            string label = this._activeUndoGroup.Label;

            this._activeUndoGroup.ReleaseOwner();
            this._activeUndoGroup = null;

            // The recorded managers are dropped without calling Undo, so changes already applied
            // to the source stay in place; only their history is lost.
            this.CancelPendingUndoItems();

            TraceHelper.TraceVerbose("Undo group '{0}' rollbacked.", label);
            return true;
        }
        public bool RollbackUndoGroup()
        {
            return this.RollbackUndoGroup(this._activeUndoGroup);
        }

        private void HandleRootInstanceChanging(object sender, ChangeEventArgs e)
        {
            if (sender == null || e == null)
            {
                TraceHelper.TraceWarning("Sender={0}, e={1}.", TraceHelper.GetObjectString(sender), TraceHelper.GetObjectString(e));
                return;
            }
            if (!this.IsEnabled || this.IsUndoingOrRedoing)
                return;

            // The index is reset first, so a changing event that is ignored or declined leaves -1.
            this._pendingChangingUndoItemIndex = -1;
            TraceHelper.TraceVerbose("Sender={0} [{1}], e={2} [{3}], NextChangeLabel='{4}'.", sender, sender.GetType().FullName, e, e.GetType().FullName, this.GetStringForTrace(this._nextChangeLabel));

            string label = this._nextChangeLabel;                
            // consume the label...
            this._nextChangeLabel = null;

            // The event args decide which manager type records the change, and a null result
            // leaves the engine's state untouched apart from the consumed label.
            ChangeUndoManager manager = e.CreateChangeUndoManager();
            if (manager == null)
            {
                TraceHelper.TraceWarning("{0}.CreateChangeUndoManager returned null.", e.GetType().FullName);
                return;
            }
            TraceHelper.TraceVerbose("{0} [{1}] created.", manager, manager.GetType().FullName);

            if (this._pendingUndoItems == null)
            {
                TraceHelper.TraceVerbose("Creating pending UndoItemCollection.");
                this.AllocatePendingUndoItems();
            }                
            else
            {
                TraceHelper.TraceVerbose("Pending UndoItemCollection already created.");

                // An open recording older than RecordingExpirationInterval (1500 ms by default) is
                // dropped unrecorded and a fresh one started, so a "changing" event whose
                // "changed" never arrived cannot keep the engine stuck in recording, where Undo,
                // Redo and BeginUndoGroup all throw. An active group's recording ends only with
                // its commit or rollback.
                if (this._activeUndoGroup == null && DateTime.Now - this._pendingUndoItemsAllocationTime > this._recordingExpirationInterval)
                {
                    TraceHelper.TraceWarning("Recording time expired (was allocated on {0:u}.{1:000}). Starting over!", this._pendingUndoItemsAllocationTime, this._pendingUndoItemsAllocationTime.Millisecond);
                    this.CancelPendingUndoItems();
                    this.AllocatePendingUndoItems();
                }
                else
                {
                    // While a change is already pending, a nested changing event is skipped
                    // entirely when the latest manager's args ask to ignore nested changes.
                    ChangeUndoManager cm = (ChangeUndoManager)this._pendingUndoItems.Last;
                    if (cm != null && cm.EventArgs.IgnoreNestedChanges)
                    {
                        TraceHelper.TraceVerbose("Ignoring nested event.");
                        return;
                    }
                }
            }

            // Initialize decides whether this change is recorded; Add returns the manager's
            // position in the recording.
            if (manager.Initialize(sender, e, label))
            {
                TraceHelper.TraceVerbose("Storing undo manager.");
                this._pendingChangingUndoItemIndex = this._pendingUndoItems.Add(manager);
            }
            else
            {
                TraceHelper.TraceVerbose("Abandoning undo manager.");
                // When the first manager of a fresh recording declines, the empty recording is
                // dropped so IsRecording goes back to false; an active group keeps its recording.
                if (this._pendingUndoItems.Count == 0 && this._activeUndoGroup == null)
                {
                    TraceHelper.TraceVerbose("Abandoning pending items.");
                    this.CancelPendingUndoItems();
                }
            }
        }
        /// <summary>
        /// Finds the first pending manager that matches this changed event and commits it. The
        /// recording is finished only when that manager is the first one.
        /// </summary>
        private void HandleRootInstanceChanged(object sender, ChangeEventArgs e)
        {
            if (sender == null || e == null)
            {
                TraceHelper.TraceWarning("Sender={0}, e={1}", TraceHelper.GetObjectString(sender), TraceHelper.GetObjectString(e));
                return;
            }
            if (!this.IsEnabled || this.IsUndoingOrRedoing)
                return;
            TraceHelper.TraceVerbose("Sender={0} [{1}], e={2}.", sender, sender.GetType().FullName, e, e.GetType().FullName);

            if (this._pendingUndoItems == null)
            {
                TraceHelper.TraceVerbose("No pending 'changing' event.");
                return;
            }            

            int pendingUndoManagerIndex = -1;
            for (int i = 0; i < this._pendingUndoItems.Count; i++)
            {
                if (((ChangeUndoManager)this._pendingUndoItems[i]).Match(sender, e))
                {
                    pendingUndoManagerIndex = i;
                    break;
                }
            }

            TraceHelper.TraceVerbose("Pending undo manager index={0}, pending changing index={1}.", pendingUndoManagerIndex, this._pendingChangingUndoItemIndex);
            // A changed event with no pending match is ignored and leaves the recording open.
            if (pendingUndoManagerIndex < 0)
                return;

            ChangeUndoManager pm = (ChangeUndoManager)this._pendingUndoItems[pendingUndoManagerIndex];
            pm.Commit();
            TraceHelper.TraceVerbose("{0} [{1}] - committed.", pm, pm.GetType().FullName);

            // Example: changing A (index 0), then changing B (index 1), then changed B commits
            // only B and leaves the recording open. Changed A then commits A and pushes [A, B] as
            // one undo item, whose Undo reverses B before A.
            if (pendingUndoManagerIndex == 0) // keep the rest of the transaction in the correct order, commit only the first one...
            {
                // Inside a group nothing is pushed here; CommitUndoGroup pushes the whole
                // recording.
                if (this._activeUndoGroup == null)
                {
                    TraceHelper.TraceVerbose("Committing pending undo manager.");
                    this.CommitPendingUndoItems();
                }
                else
                {
                    TraceHelper.TraceVerbose("Continuing the active '{0}' undo group.", this._activeUndoGroup);
                }
            }
        }

        private void OnUndoComplete()
        {
            if (this.UndoComplete != null)
                this.UndoComplete(this, EventArgs.Empty);
        }
        private void OnRedoComplete()
        {
            if (this.RedoComplete != null)
                this.RedoComplete(this, EventArgs.Empty);
        }

        /// <summary>
        /// The guard helpers throw UndoException with a resource message and are called at the
        /// start of public operations.
        /// </summary>
        private void EnsureNotUndoingOrRedoing()
        {
            if (this.IsUndoingOrRedoing)
                throw new UndoException(ResHelper.GetString("Err.CannotUndoWhileUndoing"));
        }
        private void EnsureNotRecording()
        {
            if (this.IsRecording)
                throw new UndoException(ResHelper.GetString("Err.CannotUndoWhileRecording"));
        }
        private void EnsureEnabled()
        {
            if (!this.IsEnabled)
                throw new UndoException(ResHelper.GetString("Err.EngineNotEnabled"));
        }

        /// <summary>
        /// The timestamp is what the expiration check in HandleRootInstanceChanging compares
        /// against.
        /// </summary>
        private void AllocatePendingUndoItems()
        {
            _pendingUndoItems = new UndoItemCollection();
            _pendingUndoItemsAllocationTime = DateTime.Now;
        }
        /// <summary>
        /// The whole recording becomes one undo item; when the undo stack is already at Limit, its
        /// oldest entry is dropped.
        /// </summary>
        private void CommitPendingUndoItems()
        {
            this._undoItems.Add(this._pendingUndoItems);
            // A new change makes the undone steps stale, so they can no longer be redone.
            this._redoItems.Clear();
            this._pendingUndoItems = null;
            this._pendingChangingUndoItemIndex = -1;
        }
        /// <summary>
        /// Ends the recording without storing anything; a group, if active, stays active.
        /// </summary>
        private void CancelPendingUndoItems()
        {
            this._pendingUndoItems = null;
            this._pendingChangingUndoItemIndex = -1;
        }
        private string GetStringForTrace(string s)
        {
            return s == null ? "(null)" : s;
        }

        public const int DefaultUndoLimit = 1000;
        private static readonly UndoEngine[] EmptyUndoEngineArray = new UndoEngine[0];

        private UndoGroup _activeUndoGroup;
        private string _nextChangeLabel;
        private UndoItemCollection _pendingUndoItems;
        /// <summary>
        /// Holds the recording position of the manager stored by the latest changing event, or -1;
        /// in this class it is only written and traced.
        /// </summary>
        private int _pendingChangingUndoItemIndex;
        private IChangeEventSource _rootInstance;
        private bool _isUndoing = false;
        private bool _isRedoing = false;
        private bool _isEnabled = true;
        private UndoItemCollection _undoItems = new UndoItemCollection();
        private UndoItemCollection _redoItems = new UndoItemCollection();
        private TimeSpan _recordingExpirationInterval = TimeSpan.FromMilliseconds(1500d);
        /// <summary>
        /// Holds local time from DateTime.Now and is set each time a recording is opened.
        /// </summary>
        private DateTime _pendingUndoItemsAllocationTime = DateTime.MinValue;

        /// <summary>Represents an undo group - a group of changes to be considered a single "unit" NO NESTING ALLOWED.</summary>
        public sealed class UndoGroup : IDisposable
        {
            /// <summary>
            /// Only the engine creates groups; _owner set here marks the group as open until it is
            /// committed or rolled back.
            /// </summary>
            internal UndoGroup(UndoEngine owner, string label)
            {
                this._owner = owner;
                this._label = label;
            }

            public override string ToString()
            {
                return this._label;
            }

            /// <summary>Committing the "unit" of undo.</summary>
            public void Commit()
            {
                // Commit on a group already committed, rolled back or detached throws
                // ObjectDisposedException. _owner is cleared before the engine call, so the group
                // counts as disposed even if CommitUndoGroup throws.
                this.EnsureOwned();
                UndoEngine owner = this._owner;
                this._owner = null;
                owner.CommitUndoGroup(this);
            }
            /// <summary>Rollbacks the entire "unit" of undo.</summary>
            public bool Rollback()
            {
                // A second call, or a call after Commit, returns false without touching the
                // engine.
                if (this._owner == null)
                    return false;
                UndoEngine owner = this._owner;
                this._owner = null;
                return owner.RollbackUndoGroup(this);
            }

            public string Label
            {
                get
                {
                    return this._label;
                }
            }
            /// <summary>
            /// Becomes true after Commit, Rollback, or when the engine detaches the group in Clear
            /// or on a root change.
            /// </summary>
            public bool IsDisposed
            {
                get
                {
                    return this._owner == null;
                }
            }

            /// <summary>
            /// Lets a using block discard a group that was never committed; after Commit it does
            /// nothing.
            /// </summary>
            void IDisposable.Dispose()
            {
                this.Rollback();
            }

            internal void ReleaseOwner()
            {
                this._owner = null;
            }

            private void EnsureOwned()
            {
                if (this._owner == null)
                    throw new ObjectDisposedException(ResHelper.GetString("Err.UndoGroupDisposed"));
            }

            private UndoEngine _owner;
            private string _label;
        }
    }
}
