/// <summary>
/// Provides visibility to configuration related information about the
/// library.
/// </summary>
internal sealed class PrivateAssemblyInfo
{
	/// <summary>
	/// The build configuration string.
	/// </summary>
	public const string Configuration = "RETAIL";

	/// <summary>
	/// The product string.
	/// </summary>
	public const string Product = "QuabeTro Common Services Library";
	/// <summary>
	/// The description string.
	/// </summary>
	public const string Description = "QuabeTro's Common types and services. [RETAIL] build.";

	/// <summary>
	/// The assembly's string localization resources base name.
	/// </summary>
	public const string StringResourcesBaseName = "Strings";

	/// <summary>
	/// The assembly's image localization resources base name.
	/// </summary>
	public const string ImageResourcesBaseName = "Images";

	/// <summary>
	/// The name of the debugger trace category this assembly logs to.
	/// </summary>
	internal const string TraceCategory = "QuabeTro.Common";

	/// <summary>
	/// The name of the trace switch for this assembly.
	/// </summary>
	internal const string TraceSwitchName = "QuabeTro.Common";

	private PrivateAssemblyInfo()
	{}
}
