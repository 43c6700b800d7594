/*
 * Names three kinds of collection change, with fixed values Add 0, Remove 1 and Clear 2.
 */
namespace QuabeTro.ComponentModel 
{
	public enum CollectionChangeType
	{
		Add = 0,
		Remove = 1,
		Clear = 2
	}
}
