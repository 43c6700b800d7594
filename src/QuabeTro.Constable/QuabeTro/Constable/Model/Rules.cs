/*
 * Models authorization rules and their typed lists. Every rule ties a required role and state to
 * one protected object, an action or a property, and carries visible and enabled flags. An action
 * rule also names the state that executing it leads to. RefersTo tells the owning policy whether a
 * rule must go when a named object is removed. The rule lists use Find on the object, role and
 * state ids to refuse a second rule for the same triple, and AddNew resolves ids through the
 * owning policy's collections.
 */
namespace QuabeTro.Constable.Model {
    using System;
    using QuabeTro.ComponentModel;

    /// <summary>
    /// Grants a role something in a state. Visible and enabled unless the policy says otherwise.
    /// </summary>
    [Serializable]
    public abstract class RuleBase {
        private Role _role;
        private State _state;
        private bool _isVisible = true;
        private bool _isEnabled = true;

        /// <summary>
        /// The null checks here mean Role and State are never null afterwards. Subclasses check
        /// their own objects after this base call.
        /// </summary>
        protected RuleBase(Role role, State state) {
            if(role == null)
                throw ExceptionHelper.GetArgumentNullException("role");
            if(state == null)
                throw ExceptionHelper.GetArgumentNullException("state");
            _role = role;
            _state = state;
        }

        public Role Role {
            get { return _role; }
        }

        public State State {
            get { return _state; }
        }

        public bool IsVisible {
            get { return _isVisible; }
            set { _isVisible = value; }
        }

        public bool IsEnabled {
            get { return _isEnabled; }
            set { _isEnabled = value; }
        }

        /// <summary>
        /// The action or property the rule governs. Find and the duplicate check compare its Id.
        /// </summary>
        internal abstract NamedObjectBase ProtectedObject { get; }

        /// <summary>
        /// Compares references, so only the very objects held count, not another object with the
        /// same id.
        /// </summary>
        internal virtual bool RefersTo(NamedObjectBase item) {
            return item == _role || item == _state || item == ProtectedObject;
        }
    }

    /// <summary>
    /// Lets a role execute an action in a state, which moves the policy to the target state.
    /// </summary>
    [Serializable]
    public class ActionRule : RuleBase {
        private Action _action;
        private State _targetState;

        /// <summary>
        /// Nothing stops targetState from being the same as state, which gives an action that
        /// leaves the policy where it is.
        /// </summary>
        public ActionRule(Action action, Role role, State state, State targetState) : base(role, state) {
            if(action == null)
                throw ExceptionHelper.GetArgumentNullException("action");
            if(targetState == null)
                throw ExceptionHelper.GetArgumentNullException("targetState");
            _action = action;
            _targetState = targetState;
        }

        public Action Action {
            get { return _action; }
        }

        public State TargetState {
            get { return _targetState; }
        }

        internal override NamedObjectBase ProtectedObject {
            get { return _action; }
        }

        /// <summary>
        /// Adds the target state, so removing a state also drops the rules that lead into it.
        /// </summary>
        internal override bool RefersTo(NamedObjectBase item) {
            return base.RefersTo(item) || item == _targetState;
        }

        public override string ToString() {
            // For example "Submit: Clerk in Draft -> Review".
            return string.Format("{0}: {1} in {2} -> {3}", _action.Id, Role.Id, State.Id, _targetState.Id);
        }
    }

    /// <summary>
    /// Lets a role see or change a property in a state.
    /// </summary>
    [Serializable]
    public class PropertyRule : RuleBase {
        private Property _property;

        public PropertyRule(Property property, Role role, State state) : base(role, state) {
            if(property == null)
                throw ExceptionHelper.GetArgumentNullException("property");
            _property = property;
        }

        public Property Property {
            get { return _property; }
        }

        internal override NamedObjectBase ProtectedObject {
            get { return _property; }
        }

        public override string ToString() {
            return string.Format("{0}: {1} in {2}", _property.Id, Role.Id, State.Id);
        }
    }

    /// <summary>
    /// Rules of one kind, at most one for an object, a role and a state. The owning policy, when
    /// there is one, resolves the ids given to AddNew.
    /// </summary>
    [Serializable]
    public abstract class RuleCollectionBase : ChangeableCollectionBase {
        /// <summary>
        /// Null for the detached lists returned by GetDefinedActionRules and
        /// GetDefinedPropertyRules.
        /// </summary>
        private AuthorizationPolicy _policy;

        internal RuleCollectionBase(AuthorizationPolicy policy, ICollectionUpdater updater) : base(updater) {
            _policy = policy;
        }

        protected AuthorizationPolicy Policy {
            get { return _policy; }
        }

        protected abstract Type ItemType { get; }

        /// <summary>
        /// Matches by id strings rather than references, and all three ids must match. For example,
        /// Submit/Clerk/Draft and Submit/Manager/Draft coexist. The target state is not part of the
        /// key, so one role cannot have two targets for an action in one state.
        /// </summary>
        internal RuleBase Find(string objectId, string roleId, string stateId) {
            foreach(RuleBase rule in List) {
                if(rule.ProtectedObject.Id == objectId && rule.Role.Id == roleId && rule.State.Id == stateId)
                    return rule;
            }
            return null;
        }

        protected override void OnValidate(object value) {
            base.OnValidate(value);
            if(!ItemType.IsInstanceOfType(value))
                throw ExceptionHelper.GetInvalidCastException(ItemType, value.GetType());
        }

        /// <summary>
        /// Both checks run before the item enters the list, so a throw leaves the list unchanged.
        /// </summary>
        protected override void OnInsert(int index, object value) {
            base.OnInsert(index, value);
            if(List.Contains(value))
                throw ExceptionHelper.GetDuplicateObjectException();
            RuleBase rule = (RuleBase)value;
            if(Find(rule.ProtectedObject.Id, rule.Role.Id, rule.State.Id) != null)
                throw ExceptionHelper.GetDuplicateAuthorizationRuleException(rule.ProtectedObject.Id, rule.Role.Id, rule.State.Id);
        }
    }

    [Serializable]
    public class ActionRuleCollection : RuleCollectionBase {
        internal ActionRuleCollection(AuthorizationPolicy policy, ICollectionUpdater updater) : base(policy, updater) {
        }

        protected override Type ItemType {
            get { return typeof(ActionRule); }
        }

        public ActionRule this[int index] {
            get { return (ActionRule)List[index]; }
        }

        public int Add(ActionRule rule) {
            return List.Add(rule);
        }

        /// <summary>
        /// Each id goes through the policy's throwing indexers, so an unknown id raises
        /// ArgumentException before any rule is built. The flags are set before Add, and Add throws
        /// if the action, role and state triple is already present.
        /// </summary>
        public ActionRule AddNew(string actionId, string roleId, string stateId, string targetStateId, bool isVisible, bool isEnabled) {
            ActionRule rule = new ActionRule(Policy.Actions[actionId], Policy.Roles[roleId], Policy.States[stateId], Policy.States[targetStateId]);
            rule.IsVisible = isVisible;
            rule.IsEnabled = isEnabled;
            Add(rule);
            return rule;
        }

        /// <summary>
        /// Returns null when no rule has these three ids.
        /// </summary>
        public ActionRule Lookup(string actionId, string roleId, string stateId) {
            return (ActionRule)Find(actionId, roleId, stateId);
        }
    }

    [Serializable]
    public class PropertyRuleCollection : RuleCollectionBase {
        internal PropertyRuleCollection(AuthorizationPolicy policy, ICollectionUpdater updater) : base(policy, updater) {
        }

        protected override Type ItemType {
            get { return typeof(PropertyRule); }
        }

        public PropertyRule this[int index] {
            get { return (PropertyRule)List[index]; }
        }

        public int Add(PropertyRule rule) {
            return List.Add(rule);
        }

        /// <summary>
        /// Resolves ids and rejects duplicates the same way as the action rule AddNew, but without
        /// a target state.
        /// </summary>
        public PropertyRule AddNew(string propertyId, string roleId, string stateId, bool isVisible, bool isEnabled) {
            PropertyRule rule = new PropertyRule(Policy.Properties[propertyId], Policy.Roles[roleId], Policy.States[stateId]);
            rule.IsVisible = isVisible;
            rule.IsEnabled = isEnabled;
            Add(rule);
            return rule;
        }
    }
}
