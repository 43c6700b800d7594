/*
 * Contract of four read-only flags that report whether insert, remove, clear and set are
 * permitted.
 */
namespace QuabeTro.ComponentModel 
{
	public interface IChangeableCollection
	{
		bool IsInsertAllowed { get; }
		bool IsRemoveAllowed { get; }
		bool IsClearAllowed { get; }
		bool IsSetAllowed { get; }
	}
}
