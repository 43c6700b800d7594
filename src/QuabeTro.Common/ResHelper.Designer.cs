internal sealed class ResHelper {
    
    private static global::System.Resources.ResourceManager resourceMan;

    private ResHelper()
    {
    }

    public static string GetString(string id, params object[] args)
    {
        ResHelper.ValidateId(ref id);
        string resString = ResHelper.GetResString(id);
        return string.Format(resString, args);
    }
    public static string GetString(string id)
    {
        ResHelper.ValidateId(ref id);
        return GetResString(id);
    }

    public static string GetString(string id, object arg1) 
    {
        ResHelper.ValidateId(ref id);
        return string.Format(GetResString(id), arg1);
    }

    public static string GetString(string id, object arg1, object arg2)
    { 
        ResHelper.ValidateId(ref id);
        return string.Format(GetResString(id), arg1, arg2);
    }

    private static string GetResString(string id)
    { 
        ResHelper.EnsureResMgr();
        string r = ResHelper.resourceMan.GetString(id);
        if (r == null) { 
            return id;
        }
        return r;
    }

    private static void ValidateId(ref string id)
    {
        if (id == null) {
            id = "";  // "normalize" it
        }
    }

    private static void EnsureResMgr()
    {
        if (resourceMan != null)
            return;

        lock (typeof(ResHelper))
        {
            if (resourceMan != null)
                return;

            resourceMan = new global::System.Resources.ResourceManager("Strings", typeof(ResHelper).Assembly);
        }
    }
}
