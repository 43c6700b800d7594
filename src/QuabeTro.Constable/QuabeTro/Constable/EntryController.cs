/*
 * Declares two serializable enums, each offering a state, its negation, or Any.
 */
using System;

namespace QuabeTro.Constable
{
	[Serializable]
	public enum EnabledOption
	{
		Enabled,
		NotEnabled,
		Any,
	}

	[Serializable]
	public enum VisibleOption
	{
		Visible,
		NotVisible,
		Any,
	}
}
