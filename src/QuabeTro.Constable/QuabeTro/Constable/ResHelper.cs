/*
 * Looks up strings in the assembly's embedded "QuabeTro.Constable.strings" resources through one
 * lazily created shared ResourceManager, then fills in any supplied format arguments.
 */
using System;
using System.Resources;
using System.Reflection;

namespace QuabeTro.Constable
{
	internal class ResHelper
	{
		private static ResourceManager _resMgr;

		public static string GetString( string id, params object[] args )
		{
			if (id == null)
			{
				return "";
			}
			EnsureResMgr();
			string resString = _resMgr.GetString( id );
			if (resString == null)
			{
				TraceHelper.TraceError(@"Resource id '{0}' not found.", id);
				// A missing id is logged as an error and the id itself is returned, so callers
				// still get visible text.
				return id;
			}
			if (args.Length == 0)
			{
				return resString;
			}
			return String.Format( resString, args );
		}

		private static void EnsureResMgr()
		{
			if (_resMgr != null)
			{
				return;
			}
			lock(typeof(ResHelper))
			{
				if (_resMgr != null)
				{
					return;
				}
				_resMgr = new ResourceManager( "QuabeTro.Constable.strings", typeof(ResHelper).Assembly );
			}
		}

		private ResHelper() {}
	}
}
