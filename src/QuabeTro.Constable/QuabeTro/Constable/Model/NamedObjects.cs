namespace QuabeTro.Constable.Model {
    using System;
    using System.Security.Principal;

    /// <summary>
    /// An object of a policy known by its id. Name and description are never null; ToString gives
    /// the id, so list controls show and find the objects by it.
    /// </summary>
    [Serializable]
    public abstract class NamedObjectBase {
        private string _id;
        private string _name = "";
        private string _description = "";

        protected NamedObjectBase(string id) {
            if(id == null)
                throw ExceptionHelper.GetArgumentNullException("id");
            _id = id;
        }

        public string Id {
            get { return _id; }
        }

        public string Name {
            get { return _name; }
            set { _name = (value == null) ? "" : value; }
        }

        public string Description {
            get { return _description; }
            set { _description = (value == null) ? "" : value; }
        }

        internal void SetId(string id) {
            _id = id;
        }

        public override string ToString() {
            return _id;
        }
    }

    [Serializable]
    public class State : NamedObjectBase {
        public State(string id) : base(id) {
        }
    }

    [Serializable]
    public class Action : NamedObjectBase {
        public Action(string id) : base(id) {
        }
    }

    [Serializable]
    public class Property : NamedObjectBase {
        public Property(string id) : base(id) {
        }
    }

    /// <summary>
    /// A plain role: the principal's own IsInRole decides membership.
    /// </summary>
    [Serializable]
    public class Role : NamedObjectBase {
        public Role(string id) : base(id) {
        }

        public virtual bool IsMember(IPrincipal principal) {
            if(principal == null)
                throw ExceptionHelper.GetArgumentNullException("principal");
            return principal.IsInRole(Id);
        }
    }

    /// <summary>
    /// A role of the operating system account ("windows" in policy files).
    /// </summary>
    [Serializable]
    public class WindowsRole : Role {
        public WindowsRole(string id) : base(id) {
        }
    }

    /// <summary>
    /// A COM+ role ("comPlus" in policy files).
    /// </summary>
    [Serializable]
    public class ComPlusRole : Role {
        public ComPlusRole(string id) : base(id) {
        }
    }
}
