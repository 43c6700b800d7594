/*
 * Typed lists of states, roles, actions and properties, built on ChangeableCollectionBase and each
 * given an ICollectionUpdater. The base class enforces item type and unique ids in OnValidate and
 * OnInsert, and finds items by id with a linear search. The four subclasses add typed indexers,
 * Add and AddNew on top of it. Only RoleCollection has a public constructor; the others are
 * created within this assembly, as the policy does.
 */
namespace QuabeTro.Constable.Model {
    using System;
    using QuabeTro.ComponentModel;

    /// <summary>
    /// A list of named objects with unique ids. The updater it is given checks what may change and
    /// does the work that follows a change (a policy's updater removes the rules of a removed item).
    /// </summary>
    [Serializable]
    public abstract class NamedObjectCollectionBase : ChangeableCollectionBase {
        protected NamedObjectCollectionBase(ICollectionUpdater updater) : base(updater) {
        }

        protected abstract Type ItemType { get; }

        /// <summary>
        /// Linear search by exact id, and a null id finds nothing. When nothing is found, it throws
        /// ArgumentException naming the id if throwIfMissing is set, and returns null otherwise.
        /// The string indexers pass true.
        /// </summary>
        public NamedObjectBase LookupItemById(string id, bool throwIfMissing) {
            if(id != null) {
                foreach(NamedObjectBase item in List) {
                    if(item.Id == id)
                        return item;
                }
            }
            if(throwIfMissing)
                throw new ArgumentException(ResHelper.GetString("Err_ItemNotFound", id), "id");
            return null;
        }

        public bool Contains(NamedObjectBase item) {
            return List.Contains(item);
        }

        /// <summary>
        /// Removes by id, not by position, and an unknown id throws through LookupItemById before
        /// anything is removed.
        /// </summary>
        public void RemoveAt(string id) {
            List.Remove(LookupItemById(id, true));
        }

        protected override void OnValidate(object value) {
            base.OnValidate(value);
            // IsInstanceOfType also admits subclasses, so a RoleCollection takes WindowsRole and
            // ComPlusRole items as well as Role.
            if(!ItemType.IsInstanceOfType(value))
                throw ExceptionHelper.GetInvalidCastException(ItemType, value.GetType());
        }

        /// <summary>
        /// Refuses the same object twice, and also a different object with an id already listed.
        /// For example, adding a new State("Draft") while another "Draft" is present throws the
        /// duplicate-id error, and the list is left unchanged.
        /// </summary>
        protected override void OnInsert(int index, object value) {
            base.OnInsert(index, value);
            if(List.Contains(value))
                throw ExceptionHelper.GetDuplicateObjectException();
            string id = ((NamedObjectBase)value).Id;
            if(LookupItemById(id, false) != null)
                throw ExceptionHelper.GetDuplicateIDException(id);
        }
    }

    [Serializable]
    public class StateCollection : NamedObjectCollectionBase {
        internal StateCollection(ICollectionUpdater updater) : base(updater) {
        }

        protected override Type ItemType {
            get { return typeof(State); }
        }

        public State this[int index] {
            get { return (State)List[index]; }
        }

        public State this[string id] {
            get { return (State)LookupItemById(id, true); }
        }

        public int Add(State state) {
            return List.Add(state);
        }

        /// <summary>
        /// Creates the item, adds it and returns it. If the id is taken, Add throws and the new
        /// object is not kept.
        /// </summary>
        public virtual State AddNew(string id) {
            State state = new State(id);
            Add(state);
            return state;
        }
    }

    [Serializable]
    public class RoleCollection : NamedObjectCollectionBase {
        public RoleCollection(ICollectionUpdater updater) : base(updater) {
        }

        protected override Type ItemType {
            get { return typeof(Role); }
        }

        public Role this[int index] {
            get { return (Role)List[index]; }
        }

        public Role this[string id] {
            get { return (Role)LookupItemById(id, true); }
        }

        public int Add(Role role) {
            return List.Add(role);
        }

        /// <summary>
        /// Same pattern as the other AddNew methods. It always creates a plain Role, so WindowsRole
        /// and ComPlusRole items must be built and passed to Add.
        /// </summary>
        public virtual Role AddNew(string id) {
            Role role = new Role(id);
            Add(role);
            return role;
        }
    }

    [Serializable]
    public class ActionCollection : NamedObjectCollectionBase {
        internal ActionCollection(ICollectionUpdater updater) : base(updater) {
        }

        protected override Type ItemType {
            get { return typeof(Action); }
        }

        public Action this[int index] {
            get { return (Action)List[index]; }
        }

        public Action this[string id] {
            get { return (Action)LookupItemById(id, true); }
        }

        public int Add(Action action) {
            return List.Add(action);
        }

        public virtual Action AddNew(string id) {
            Action action = new Action(id);
            Add(action);
            return action;
        }
    }

    [Serializable]
    public class PropertyCollection : NamedObjectCollectionBase {
        internal PropertyCollection(ICollectionUpdater updater) : base(updater) {
        }

        protected override Type ItemType {
            get { return typeof(Property); }
        }

        public Property this[int index] {
            get { return (Property)List[index]; }
        }

        public Property this[string id] {
            get { return (Property)LookupItemById(id, true); }
        }

        public int Add(Property property) {
            return List.Add(property);
        }

        public virtual Property AddNew(string id) {
            Property property = new Property(id);
            Add(property);
            return property;
        }
    }
}
