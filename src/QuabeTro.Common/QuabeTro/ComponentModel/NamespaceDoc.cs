namespace QuabeTro.ComponentModel
{
    /// <summary>Provides classes and interfaces for events and change notifications, Undo/Redo engine.</summary>
    internal sealed class NamespaceDoc
    {
    }
}
