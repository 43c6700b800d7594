namespace QuabeTro.Constable
{
	/// <summary>
    /// Contains the key constructs and the EntryController component of the QuabeTro Constable Authorization Service.
	/// </summary>
	// This class represents the namespace of the QuabeTro Constable Runtime.  
	// It should remain empty (besides this comment) except for namespace documentation.
	internal sealed class NamespaceDoc {}
}
