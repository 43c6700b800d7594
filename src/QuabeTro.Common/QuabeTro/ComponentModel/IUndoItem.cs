/*
 * Contract for a reversible step, with Undo, Redo and a text Label.
 */
namespace QuabeTro.ComponentModel 
{
	public interface IUndoItem 
	{
		void Undo();
		void Redo();
		string Label {get;}
	}
}
