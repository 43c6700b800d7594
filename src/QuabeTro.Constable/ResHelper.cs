/*
 * Looks up localized strings from the assembly's "Strings" resources and optionally formats them
 * with arguments. One shared ResourceManager is created lazily on first lookup. A missing key
 * yields the key itself, and a null key is replaced with an empty string.
 */
using System.Diagnostics;
using System.Resources;

#region Class: ResHelper
internal sealed class ResHelper
{
	/// <summary>
	/// Created once by EnsureResMgr and reused for every lookup.
	/// </summary>
	private static ResourceManager _s_resMgr;

	public static string GetString(string id, params object[] args)
	{
		ValidateId(ref id);

		string res = GetResString(id);

		return string.Format(res, args);
	}

	public static string GetString(string id)
	{
		ValidateId(ref id);

		return GetResString(id);
	}

	public static string GetString(string id, object arg1)
	{
		ValidateId(ref id);

		return string.Format(GetResString(id), arg1);
	}

	public static string GetString(string id, object arg1, object arg2)
	{
		ValidateId(ref id);

		return string.Format(GetResString(id), arg1, arg2);
	}

	#region Private Methods
	private static string GetResString(string id)
	{
		EnsureResMgr();

		Debug.Assert(_s_resMgr != null);

		string res = _s_resMgr.GetString(id);

		// For example, GetString("Err_Internal", msg) with no matching entry returns
		// "Err_Internal" unchanged, because that text has no placeholders to fill.
		if (res == null)
		{
			// Simply fall back to the original ID.
			return id;
		}
		else
		{
			return res;
		}
	}

	/// <summary>
	/// The assert flags a null key only in debug builds; release builds continue with an empty key
	/// instead.
	/// </summary>
	private static void ValidateId(ref string id)
	{
		Debug.Assert(id != null);

		if (id == null)
		{
			id = "";
		}
	}

	private static void EnsureResMgr()
	{
		if(_s_resMgr != null) return;

		// Only lock if _resMgr is null, so we don’t hold locks more than necessary.
		lock(typeof (ResHelper))
		{
			// This second check inside the lock stops two threads that both saw null from each
			// creating a manager.
			if(_s_resMgr != null) return;

			_s_resMgr = new ResourceManager("Strings", typeof(ResHelper).Assembly);
		}
	}
	#endregion

	private ResHelper() {}
}
#endregion
