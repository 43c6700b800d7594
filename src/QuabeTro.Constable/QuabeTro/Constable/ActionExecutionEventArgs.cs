/*
 * Event data that wraps one ActionRule; the constructor throws on a null rule, so the ActionRule
 * property never returns null.
 */
using System;
using QuabeTro.Constable.Model;

namespace QuabeTro.Constable {
    [Serializable]
    public class ActionExecutionEventArgs : EventArgs {
        private readonly ActionRule _rule;

        public ActionExecutionEventArgs (ActionRule rule) {
            if (rule == null) throw ExceptionHelper.GetArgumentNullException ("rule");
            _rule = rule;
        }

        public ActionRule ActionRule {
            get { return _rule; }
        }
    }
}
