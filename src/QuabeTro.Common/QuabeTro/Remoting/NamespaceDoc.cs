namespace QuabeTro.Remoting
{
    /// <summary>Provides classes and interfaces for remoting extensions.</summary>
    internal sealed class NamespaceDoc
    {
    }
}
