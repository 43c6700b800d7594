/*
 * An empty sealed class with no members; its private constructor blocks creation from outside.
 */
using System.Runtime.CompilerServices;

namespace QuabeTro.Constable.Principal {
    internal sealed class NamespaceDoc {
        private NamespaceDoc () {
        }
    }
}
