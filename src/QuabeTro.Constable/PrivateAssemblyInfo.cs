internal sealed class PrivateAssemblyInfo {
    public const string Configuration = "DEBUG";
    public const string Product = "QuabeTro Constable Authorization Engine™ (CAZE) Library";
    public const string Description = "Authorization Policy Services for Applications [DEBUG]";
    public const string StringResourcesBaseName = "Strings";
    public const string ImageResourcesBaseName = "Images";

    internal const string TraceCategory = "QuabeTro.Constable";
    internal const string TraceSwitchName = "QuabeTro.Constable";

    private PrivateAssemblyInfo () {
    }
}
