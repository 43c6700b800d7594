/*
 * Drives UndoEngine with Changeable, a test object that raises InstanceChanging before and
 * InstanceChanged after each property set, list edit or touch, passing the same args to both. The
 * tests check single-step undo and redo, and that a new change after a redo leaves nothing to
 * redo. They also check that an undo group gathers its changes into one labelled step or drops
 * them on rollback, and that a limit drops the oldest steps.
 */
using System;
using System.Collections;
using QuabeTro.ComponentModel;
using Xunit;

namespace QuabeTro.Common.Tests
{
	/// <summary>
	/// An object that reports its property and list changes as the library expects.
	/// </summary>
	class Changeable : IChangeEventSource
	{
		public event ChangeEventHandler InstanceChanging;
		public event ChangeEventHandler InstanceChanged;
		private string _value = "";
		public readonly ArrayList Items = new ArrayList();

		public string Value
		{
			get { return _value; }
			set
			{
				ChangeEventArgs e = new PropertyChangeEventArgs("Value", _value, value);
				// Both events are raised without a null check, so a handler must be attached
				// first; each test builds the UndoEngine on the object before changing it.
				InstanceChanging(this, e);
				_value = value;
				InstanceChanged(this, e);
			}
		}

		public void Change(CollectionChangeType type, int index, object item)
		{
			ChangeEventArgs e = new CollectionChangeEventArgs(type, index, item);
			InstanceChanging(Items, e);
			if (type == CollectionChangeType.Add) Items.Insert(index, item);
			else if (type == CollectionChangeType.Remove) Items.RemoveAt(index);
			else Items.Clear();
			InstanceChanged(Items, e);
		}

		public void Touch()
		{
			ChangeEventArgs e = new UnrecordedChangeEventArgs();
			InstanceChanging(this, e);
			InstanceChanged(this, e);
		}
	}

	/// <summary>
	/// A change whose undo manager declines to record it.
	/// </summary>
	class UnrecordedChangeEventArgs : ChangeEventArgs
	{
		public override ChangeUndoManager CreateChangeUndoManager() { return new DecliningUndoManager(); }
	}

	class DecliningUndoManager : ChangeUndoManager
	{
		public override bool Initialize(object sender, ChangeEventArgs e, string changeLabel) { return false; }
		public override void Undo() {}
		public override void Redo() {}
	}

	public class UndoEngineTests
	{
		[Fact]
		public void PropertyChangeUndoesAndRedoes()
		{
			Changeable c = new Changeable();
			UndoEngine engine = new UndoEngine(c);
			c.Value = "a";
			c.Value = "b";
			engine.Undo();
			Assert.Equal("a", c.Value);
			// The two undos go from "b" back past "a" to the initial empty string, leaving nothing
			// to undo.
			engine.Undo();
			Assert.Equal("", c.Value);
			Assert.False(engine.CanUndo);
			engine.Redo();
			Assert.Equal("a", c.Value);
			// A new change made after a redo is expected to clear the remaining redo step.
			c.Value = "z";
			Assert.False(engine.CanRedo);
		}

		[Fact]
		public void CollectionAddRemoveAndClearUndo()
		{
			Changeable c = new Changeable();
			UndoEngine engine = new UndoEngine(c);
			c.Change(CollectionChangeType.Add, 0, "x");
			c.Change(CollectionChangeType.Add, 1, "y");
			c.Change(CollectionChangeType.Remove, 0, "x");
			c.Change(CollectionChangeType.Clear, -1, null);
			Assert.Empty(c.Items);
			// Traced from the empty list: undoing Clear gives [y], undoing Remove x gives [x, y],
			// and undoing Add y gives [x]. The two redos then re-add y and remove x, giving [y].
			engine.Undo();
			Assert.Equal(new object[] { "y" }, c.Items.ToArray());
			engine.Undo();
			Assert.Equal(new object[] { "x", "y" }, c.Items.ToArray());
			engine.Undo();
			Assert.Equal(new object[] { "x" }, c.Items.ToArray());
			engine.Redo();
			engine.Redo();
			Assert.Equal(new object[] { "y" }, c.Items.ToArray());
		}

		[Fact]
		public void UndoGroupCommitsAsOneStepAndRollsBack()
		{
			Changeable c = new Changeable();
			UndoEngine engine = new UndoEngine(c);
			engine.RecordingExpirationInterval = TimeSpan.FromMilliseconds(1);
			UndoEngine.UndoGroup group = engine.BeginUndoGroup("edit");
			c.Value = "a";
			// The sleep outlasts the 1 ms expiration interval, yet the group is expected to hold
			// the changes on both sides of it as one step.
			System.Threading.Thread.Sleep(10);
			c.Change(CollectionChangeType.Add, 0, "x");
			c.Value = "b";
			c.Change(CollectionChangeType.Add, 1, "y");
			c.Change(CollectionChangeType.Remove, 0, "x");
			// Undo is refused while the group is still open.
			Assert.Throws<UndoException>(() => engine.Undo());
			group.Commit();
			Assert.Equal(1, engine.UndoItems.Count);
			Assert.Equal("edit", engine.UndoLabel);
			engine.Undo();
			Assert.Equal("", c.Value);
			Assert.Empty(c.Items);
			engine.Redo();
			Assert.Equal("b", c.Value);
			Assert.Equal(new object[] { "y" }, c.Items.ToArray());
			// This undo returns to an empty value and list before the second group starts.
			engine.Undo();

			group = engine.BeginUndoGroup();
			c.Touch();
			Assert.True(engine.IsRecording);
			c.Value = "lost";
			// Rollback reports true and leaves no undo item and no open group, so the later commit
			// has nothing to commit.
			Assert.True(group.Rollback());
			Assert.Equal(0, engine.UndoItems.Count);
			Assert.False(engine.IsRecording);
			UndoException ex = Assert.Throws<UndoException>(() => engine.CommitUndoGroup());
			Assert.Equal("No undo group is being recorded.", ex.Message);
		}

		[Fact]
		public void LimitDropsOldestAndNothingToUndoHasItsMessage()
		{
			Changeable c = new Changeable();
			UndoEngine engine = new UndoEngine(c, 2);
			c.Value = "a";
			c.Value = "b";
			c.Value = "c";
			// With a limit of 2, the third change pushes out the oldest step ("" to "a"), so undo
			// stops at "a".
			Assert.Equal(2, engine.UndoItems.Count);
			engine.Undo();
			engine.Undo();
			Assert.Equal("a", c.Value);
			UndoException ex = Assert.Throws<UndoException>(() => engine.Undo());
			Assert.Equal("There is nothing to undo.", ex.Message);
			Assert.Throws<ArgumentException>(() => engine.Limit = -1);
		}
	}
}
