namespace QuabeTro.Data
{
    /// <summary>Provides classes and interfaces for adonet extensions.</summary>
    internal sealed class NamespaceDoc
    {
    }
}
