using System;
using System.Collections;
using System.Security.Principal;
using QuabeTro.ComponentModel;
using QuabeTro.Constable.Model;

namespace QuabeTro.Constable.Principal {
    [Serializable]
    public sealed class ExtendedPrincipal : IPrincipal {
        /// <summary>
        /// Defaults to the Windows account of the current thread with no roles.
        /// </summary>
        public ExtendedPrincipal ()
            : this (WindowsIdentity.GetCurrent (), null) {
        }

        public ExtendedPrincipal (IIdentity identity)
            : this (identity, null) {
        }

        private readonly RoleCollection _roles = new PrivateRoleCollection ();

        public ExtendedPrincipal (IIdentity identity, string[] roles) {
            if (identity == null) throw ExceptionHelper.GetArgumentNullException ("identity");

            _identity = identity;

            // Null roles leaves the principal with an empty role list.
            if (roles == null) return;

            foreach (String role in roles) Roles.AddNew (role);
        }

        public RoleCollection Roles {
            get { return _roles; }
        }

        public IIdentity Identity {
            get { return _identity; }
        }

        private class PrivateRoleCollectionUpdater : CollectionUpdaterBase {
            public PrivateRoleCollectionUpdater ()
                : base (true, true, true, true) {
            }
        }

        private class PrivateRoleCollection : RoleCollection {
            public PrivateRoleCollection ()
                : base (new PrivateRoleCollectionUpdater ()) {
            }

            public override Role AddNew (string id) {
                Role role = new Role (id);
                Add (role);
                return role;
            }
        }

        private readonly IIdentity _identity;
        private readonly ArrayList _rolesOnStack = new ArrayList ();

        public bool IsInRole (string role) {
            if (role == null) return false;

            // One check at a time: the list holds the roles of the running check's own thread.
            lock (_rolesOnStack) {
                // Reentry guard: a role's IsMember may call back into IsInRole on this principal;
                // a nested call for a role whose check is running answers true instead of recursing,
                // any other role is checked.
                if (_rolesOnStack.Contains (role)) return true;

                try {
                    _rolesOnStack.Add (role);

                    Role constableRole = (Role) Roles.LookupItemById (role, false);

                    // A role name not in the collection means no membership.
                    if (constableRole == null) return false;

                    IPrincipal princ = this;

                    // Windows roles are tested against a WindowsPrincipal built from the identity so
                    // the operating-system account decides membership.
                    if (constableRole is WindowsRole && Identity is WindowsIdentity) princ = new WindowsPrincipal ((WindowsIdentity) Identity);

                    return constableRole.IsMember (princ);
                } finally {
                    // Removed even when lookup or IsMember throws, otherwise every later IsInRole call
                    // for the role would return true.
                    _rolesOnStack.Remove (role);
                }
            }
        }
    }
}
