/*
 * Holds a policy's states, roles, actions, properties and its two rule lists, and decides, for the
 * current state and principal, whether an action may run and whether a property may change.
 * ExecuteAction and IsPropertyChangeable both filter rules through IsGranted. IsGranted compares
 * the rule's state with CurrentState, then lets a ResolveRoleMembership handler or the rule's role
 * judge the principal. All six collections share one PolicyCollectionUpdater, so a removal or
 * clear in any of them reaches RemoveReferences, which drops the rules pointing at the items that
 * went. For XML, ReadXml loads a separate policy through AuthorizationPolicyLoader and moves its
 * contents in, and WriteXml writes the loader's XML.
 */
namespace QuabeTro.Constable {
    using System;
    using System.Collections;
    using System.Security.Principal;
    using System.Threading;
    using System.Xml;
    using System.Xml.Schema;
    using System.Xml.Serialization;
    using QuabeTro.ComponentModel;
    using QuabeTro.Constable.Model;

    /// <summary>
    /// States, roles, actions and properties, and the rules that let a role execute an action or
    /// change a property in a state. Serializable, and in XML it takes the loader's format, so it
    /// travels over remoting and inside a DataSet.
    /// </summary>
    [Serializable]
    public class AuthorizationPolicy : NamedObjectBase, IXmlSerializable {
        private StateCollection _states;
        private RoleCollection _roles;
        private ActionCollection _actions;
        private PropertyCollection _properties;
        private ActionRuleCollection _actionRules;
        private PropertyRuleCollection _propertyRules;
        /// <summary>
        /// Rules are matched against this state. It becomes null after Clear or when the current
        /// state is removed. Every rule has a non-null State, so a null current state grants
        /// nothing and every action and property is denied.
        /// </summary>
        private State _currentState;
        /// <summary>
        /// Not serialized, so after deserialization CurrentPrincipal falls back to the thread
        /// principal until it is set again.
        /// </summary>
        [NonSerialized]
        private IPrincipal _currentPrincipal;

        /// <summary>
        /// The field: target puts NonSerialized on the event's backing delegate, so handlers are
        /// not carried along when the policy is serialized.
        /// </summary>
        [field: NonSerialized]
        public event ActionExecutionEventHandler ActionExecuted;

        [field: NonSerialized]
        public event ResolveRoleMembershipEventHandler ResolveRoleMembership;

        /// <summary>
        /// A single updater holding this policy is shared by all six collections, so a removal in
        /// any of them can clean up both rule lists. The rule lists also get the policy, so their
        /// AddNew can resolve ids against States, Roles, Actions and Properties.
        /// </summary>
        public AuthorizationPolicy(string id) : base(id) {
            PolicyCollectionUpdater updater = new PolicyCollectionUpdater(this);
            _states = new StateCollection(updater);
            _roles = new RoleCollection(updater);
            _actions = new ActionCollection(updater);
            _properties = new PropertyCollection(updater);
            _actionRules = new ActionRuleCollection(this, updater);
            _propertyRules = new PropertyRuleCollection(this, updater);
        }

        /// <summary>
        /// For XML serialization only: ReadXml gives the policy its id and content.
        /// </summary>
        private AuthorizationPolicy() : this("") {
        }

        public StateCollection States {
            get { return _states; }
        }

        public RoleCollection Roles {
            get { return _roles; }
        }

        public ActionCollection Actions {
            get { return _actions; }
        }

        public PropertyCollection Properties {
            get { return _properties; }
        }

        public ActionRuleCollection ActionRules {
            get { return _actionRules; }
        }

        public PropertyRuleCollection PropertyRules {
            get { return _propertyRules; }
        }

        public State CurrentState {
            get { return _currentState; }
            set { _currentState = value; }
        }

        /// <summary>
        /// The thread's principal unless one was set.
        /// </summary>
        public IPrincipal CurrentPrincipal {
            // Setting null makes the getter fall back to Thread.CurrentPrincipal again.
            get { return (_currentPrincipal != null) ? _currentPrincipal : Thread.CurrentPrincipal; }
            set { _currentPrincipal = value; }
        }

        /// <summary>
        /// Collects every enabled rule for actionId that IsGranted allows, which means it belongs
        /// to the current state and the principal holds its role. Disabled rules and rules for
        /// other actions are skipped before IsGranted runs, so membership handlers are not asked
        /// about them. If nothing is collected, a permission-denied error is thrown and the state
        /// stays as it is.
        /// </summary>
        public void ExecuteAction(string actionId) {
            ArrayList rules = new ArrayList();
            foreach(ActionRule rule in _actionRules) {
                if(rule.IsEnabled && rule.Action.Id == actionId && IsGranted(rule))
                    rules.Add(rule);
            }
            if(rules.Count == 0)
                throw ExceptionHelper.GetPermissionDeniedException();

            ActionRule executed = (ActionRule)rules[0];
            // When the principal holds several roles, several rules can apply, and they must all
            // lead to the same target state object. For example, Submit by Clerk and Submit by
            // Manager in Draft, both leading to Review, pass. If one led to Approved instead, the
            // call throws and CurrentState is not changed.
            foreach(ActionRule rule in rules) {
                if(rule.TargetState != executed.TargetState)
                    throw ExceptionHelper.GetNondeterministicExecutionException();
            }
            // The state changes before the event is raised, so handlers already see the new
            // CurrentState. The event carries the first collected rule.
            _currentState = executed.TargetState;
            if(ActionExecuted != null)
                ActionExecuted(this, new ActionExecutionEventArgs(executed));
        }

        /// <summary>
        /// Returns true at the first enabled, granted rule for the property. Unlike ExecuteAction
        /// it needs no consistency check, and an unknown id simply yields false.
        /// </summary>
        public bool IsPropertyChangeable(string propertyId) {
            foreach(PropertyRule rule in _propertyRules) {
                if(rule.IsEnabled && rule.Property.Id == propertyId && IsGranted(rule))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Lists the rules that pass the visibility and enablement filters and are granted right
        /// now. The result list has no policy and a policy-less updater, so removing from it
        /// cascades nowhere. It holds the same rule objects as the policy's list.
        /// </summary>
        public ActionRuleCollection GetDefinedActionRules(VisibleOption visible, EnabledOption enabled) {
            ActionRuleCollection rules = new ActionRuleCollection(null, new PolicyCollectionUpdater(null));
            foreach(ActionRule rule in _actionRules) {
                if(IsDefined(rule, visible, enabled))
                    rules.Add(rule);
            }
            return rules;
        }

        public PropertyRuleCollection GetDefinedPropertyRules(VisibleOption visible, EnabledOption enabled) {
            PropertyRuleCollection rules = new PropertyRuleCollection(null, new PolicyCollectionUpdater(null));
            foreach(PropertyRule rule in _propertyRules) {
                if(IsDefined(rule, visible, enabled))
                    rules.Add(rule);
            }
            return rules;
        }

        /// <summary>
        /// The rule lists are emptied first, so clearing the named collections afterwards leaves no
        /// rules to search. Setting _currentState to null here keeps it from pointing at a state
        /// outside the emptied collection.
        /// </summary>
        public void Clear() {
            _actionRules.Clear();
            _propertyRules.Clear();
            _states.Clear();
            _roles.Clear();
            _actions.Clear();
            _properties.Clear();
            _currentState = null;
        }

        /// <summary>
        /// Each option filters only when it is not Any. A value other than Any and Visible keeps
        /// only rules with IsVisible false, and the enabled option works the same way. A rule that
        /// passes both filters must still be granted for the current state and principal.
        /// </summary>
        private bool IsDefined(RuleBase rule, VisibleOption visible, EnabledOption enabled) {
            if(visible != VisibleOption.Any && rule.IsVisible != (visible == VisibleOption.Visible))
                return false;
            if(enabled != EnabledOption.Any && rule.IsEnabled != (enabled == EnabledOption.Enabled))
                return false;
            return IsGranted(rule);
        }

        /// <summary>
        /// The rule belongs to the current state and the current principal holds its role: a
        /// ResolveRoleMembership handler may decide, else the role itself does.
        /// </summary>
        private bool IsGranted(RuleBase rule) {
            // Checked by reference before any membership test, so handlers and IsMember run only
            // for rules of the current state.
            if(rule.State != _currentState)
                return false;
            IPrincipal principal = CurrentPrincipal;
            // A handler that sets IsResolved overrides the role's own test in either direction.
            // Otherwise Role.IsMember decides, and the plain Role throws on a null principal.
            if(ResolveRoleMembership != null) {
                ResolveRoleMembershipEventArgs e = new ResolveRoleMembershipEventArgs(principal, rule.Role);
                ResolveRoleMembership(this, e);
                if(e.IsResolved)
                    return e.IsRoleMember;
            }
            return rule.Role.IsMember(principal);
        }

        /// <summary>
        /// Takes the rules that refer to a removed item along, and forgets a removed current state.
        /// </summary>
        private void RemoveReferences(object item) {
            // Removing a rule also reaches this method through the shared updater, and it stops
            // here because rules are not named objects.
            NamedObjectBase namedObject = item as NamedObjectBase;
            if(namedObject == null)
                return;
            RemoveRules(_actionRules, namedObject);
            RemoveRules(_propertyRules, namedObject);
            if(namedObject == _currentState)
                _currentState = null;
        }

        private static void RemoveRules(RuleCollectionBase rules, NamedObjectBase item) {
            // Walks backwards so that RemoveAt doesn't shift items not yet checked. For example,
            // with rules 0 to 3 where 1 and 2 match, removing 2 and then 1 leaves 0 and 3 in
            // place.
            for(int i = rules.Count - 1; i >= 0; i--) {
                if(((RuleBase)((IList)rules)[i]).RefersTo(item))
                    rules.RemoveAt(i);
            }
        }

        #region IXmlSerializable
        XmlSchema IXmlSerializable.GetSchema() {
            return null;
        }

        /// <summary>
        /// Reads the element the reader stands on: the policy itself, or an element around it.
        /// </summary>
        void IXmlSerializable.ReadXml(XmlReader reader) {
            // ReadNode consumes the whole current element, leaving the reader after it. If that
            // element is not the policy itself, a child policy element is searched for, and
            // SelectSingleNode yields null when there is none.
            XmlNode node = new XmlDocument().ReadNode(reader);
            if(node.LocalName != AuthorizationPolicyLoader.XmlElementNames.AuthorizationPolicy)
                node = node.SelectSingleNode(AuthorizationPolicyLoader.XmlElementNames.AuthorizationPolicy);
            if(node == null)
                throw new ArgumentException(ResHelper.GetString("Err_UnexpectedXmlElement", AuthorizationPolicyLoader.XmlElementNames.AuthorizationPolicy));

            // A complete separate policy is built first, so if the loader throws, this instance
            // has not been cleared yet.
            AuthorizationPolicy policy = AuthorizationPolicyLoader.LoadFromXml(node);
            // The loaded objects themselves move into this policy, and named objects are added
            // before rules. As a result, the rules and the current state refer to the same objects
            // that are listed here.
            Clear();
            // Id has no public setter. SetId replaces the empty id given by the private
            // constructor.
            SetId(policy.Id);
            Name = policy.Name;
            Description = policy.Description;
            foreach(State state in policy.States)
                _states.Add(state);
            foreach(Role role in policy.Roles)
                _roles.Add(role);
            foreach(Model.Action action in policy.Actions)
                _actions.Add(action);
            foreach(Property property in policy.Properties)
                _properties.Add(property);
            foreach(ActionRule rule in policy.ActionRules)
                _actionRules.Add(rule);
            foreach(PropertyRule rule in policy.PropertyRules)
                _propertyRules.Add(rule);
            _currentState = policy.CurrentState;
        }

        /// <summary>
        /// Writing through an XmlDocument sends only the root element to the writer, without any
        /// XML declaration from the loader's string.
        /// </summary>
        void IXmlSerializable.WriteXml(XmlWriter writer) {
            XmlDocument document = new XmlDocument();
            document.LoadXml(AuthorizationPolicyLoader.GetXml(this));
            document.DocumentElement.WriteTo(writer);
        }
        #endregion

        /// <summary>
        /// Lets every change through, and after a removal or a clear removes what referred to the
        /// items that went.
        /// </summary>
        [Serializable]
        private class PolicyCollectionUpdater : CollectionUpdaterBase {
            /// <summary>
            /// Null gives a detached updater, as used by the GetDefined results, and then removals
            /// clean up nothing.
            /// </summary>
            private AuthorizationPolicy _policy;

            public PolicyCollectionUpdater(AuthorizationPolicy policy) : base(true, true, true, true) {
                _policy = policy;
            }

            public override void OnRemoveComplete(CollectionBase collection, int index, object value) {
                base.OnRemoveComplete(collection, index, value);
                if(_policy != null)
                    _policy.RemoveReferences(value);
            }

            /// <summary>
            /// RemoveReferences is called for each item the collection still enumerates when
            /// OnClear runs.
            /// </summary>
            public override void OnClear(CollectionBase collection) {
                base.OnClear(collection);
                if(_policy != null) {
                    foreach(object item in collection)
                        _policy.RemoveReferences(item);
                }
            }
        }
    }
}
