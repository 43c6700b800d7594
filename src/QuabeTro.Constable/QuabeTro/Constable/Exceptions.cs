namespace QuabeTro.Constable {
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// The base of the errors the policy engine reports.
    /// </summary>
    [Serializable]
    public class ConstableException : ApplicationException {
        public ConstableException(string message) : base(message) {
        }

        protected ConstableException(SerializationInfo info, StreamingContext context) : base(info, context) {
        }
    }

    /// <summary>
    /// No rule lets the current principal do what was asked.
    /// </summary>
    [Serializable]
    public class PermissionDeniedException : ConstableException {
        public PermissionDeniedException(string message) : base(message) {
        }

        protected PermissionDeniedException(SerializationInfo info, StreamingContext context) : base(info, context) {
        }
    }

    /// <summary>
    /// Rules that apply at once lead to different states.
    /// </summary>
    [Serializable]
    public class NonDeterministicModelException : ConstableException {
        public NonDeterministicModelException(string message) : base(message) {
        }

        protected NonDeterministicModelException(SerializationInfo info, StreamingContext context) : base(info, context) {
        }
    }

    /// <summary>
    /// A second rule for the same object, role and state.
    /// </summary>
    [Serializable]
    public class DuplicateAuthorizationRuleException : ConstableException {
        public DuplicateAuthorizationRuleException(string message) : base(message) {
        }

        protected DuplicateAuthorizationRuleException(SerializationInfo info, StreamingContext context) : base(info, context) {
        }
    }
}
