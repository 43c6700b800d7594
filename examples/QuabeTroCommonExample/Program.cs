/*
 * A Note raises InstanceChanging before and InstanceChanged after each title set or tag add,
 * passing one shared args object to both events. Main attaches an UndoEngine to the note, makes
 * three changes, then undoes two and redoes two, printing the note after each step.
 */
using System;
using System.Collections;
using QuabeTro.ComponentModel;

namespace QuabeTroCommonExample
{
	/// <summary>
	/// A small note whose title and tags report their changes to an UndoEngine.
	/// </summary>
	class Note : IChangeEventSource
	{
		public event ChangeEventHandler InstanceChanging;
		public event ChangeEventHandler InstanceChanged;

		private string _title = "";
		private ArrayList _tags = new ArrayList();

		public string Title
		{
			get { return _title; }
			set
			{
				// The args carry the old and new title, so the second set reports "Draft" then
				// "Final", and handlers see the same instance before and after the change.
				PropertyChangeEventArgs e = new PropertyChangeEventArgs("Title", _title, value);
				Raise(InstanceChanging, this, e);
				_title = value;
				Raise(InstanceChanged, this, e);
			}
		}

		public IList Tags
		{
			get { return _tags; }
		}

		public void AddTag(string tag)
		{
			// The index is the count before the add, which is the slot the tag will take: with no
			// tags, "work" gets index 0. The sender is the tag list itself, not the note.
			CollectionChangeEventArgs e = new CollectionChangeEventArgs(CollectionChangeType.Add, _tags.Count, tag);
			Raise(InstanceChanging, _tags, e);
			_tags.Add(tag);
			Raise(InstanceChanged, _tags, e);
		}

		private static void Raise(ChangeEventHandler handler, object sender, ChangeEventArgs e)
		{
			if (handler != null)
				handler(sender, e);
		}
	}

	class Program
	{
		static void Print(string step, Note note)
		{
			// The {0,-14} format left-aligns the step label in 14 characters so the printed
			// columns line up.
			Console.WriteLine("{0,-14} title='{1}' tags=[{2}]", step, note.Title,
				string.Join(", ", (string[])new ArrayList(note.Tags).ToArray(typeof(string))));
		}

		static void Main()
		{
			Note note = new Note();
			UndoEngine engine = new UndoEngine(note);

			note.Title = "Draft";
			note.Title = "Final";
			note.AddTag("work");
			Print("changed:", note);

			engine.Undo();
			Print("undo tag:", note);
			engine.Undo();
			Print("undo title:", note);
			engine.Redo();
			Print("redo title:", note);
			engine.Redo();
			Print("redo tag:", note);
			Console.WriteLine("can undo: {0}, undo steps: {1}", engine.CanUndo, engine.UndoItems.Count);
		}
	}
}
