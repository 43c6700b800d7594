/*
 * Undoes and redoes one add, remove or clear on a list-like sender by dispatching on the change
 * type stored in a CollectionChangeEventArgs. The constructor builds one executor per supported
 * change type and keeps it for the manager's lifetime. Initialize, Undo and Redo each look the
 * executor up again from the current event arguments, so re-initializing with another change type
 * switches which executor runs. Executors read the sender and event data through their owner
 * rather than keeping copies. Initialize must come before Undo and Redo, which throw otherwise.
 */
using System;
using System.Collections;

namespace QuabeTro.ComponentModel
{
	/// <summary>
	/// 针对集合的局部改变，管理其撤消/重做操作
	/// </summary>
	public class CollectionChangeUndoManager : ChangeUndoManager
	{
		#region Instance Fields
		/// <summary>
		/// Keyed by change type. A type with no entry makes GetExecutor return null, so Initialize
		/// returns false and Undo/Redo throw UndoException.
		/// </summary>
		private Hashtable _executors = new Hashtable();
		#endregion

		#region ChangeExecutors

		/// <summary>
		/// [抽象类]集合改变执行器的基类。
		/// </summary>
		private abstract class ChangeExecutor
		{
			#region Instance Fields
			public readonly CollectionChangeUndoManager Owner;
			#endregion

			#region Constructor
			public ChangeExecutor (CollectionChangeUndoManager owner)
			{
				this.Owner = owner;
			}
			#endregion

			#region Methods
			/// <summary>
			/// 撤消改变
			/// </summary>
			public abstract void Undo ();

			/// <summary>
			/// 重做改变
			/// </summary>
			public abstract void Redo ();

			/// <summary>
			/// 初始化
			/// </summary>
			public virtual void Initialize ()
			{
			}

			/// <summary>
			/// 获取所发生改变的对象，以 IList 返回。
			/// </summary>
			protected IList List
			{
				get 
				{
					// The sender is only known as object. A sender that is not an IList cannot be
					// changed, so this throws UndoException rather than returning null.
					IList ret = Owner.Sender as IList;
					if (ret == null)
						throw new UndoException(ResHelper.GetString("Err.CannotUndo"));
					else
						return ret;
				}
			}

			/// <summary>
			/// 如果改变发生时有确切的位置记录，那么按照记录进行改变；否则直接添加子项。
			/// </summary>
			protected void SafeApplyInsert ()
			{
				IList list = List;
				CollectionChangeEventArgs args = Owner.CollectionChangeEventArgs;
				// The upper bound Count is allowed because inserting at Count appends. An index of
				// -1, as the single-argument CollectionChangeEventArgs constructor stores, or one
				// past the end, say 5 when Count is 3, falls back to Add at the end.
				if (args.ItemIndex >= 0 && args.ItemIndex <= list.Count)
					list.Insert(args.ItemIndex, args.Item);
				else
					list.Add(args.Item);
			}

			/// <summary>
			/// 移除某子项，若该子项不在集合中，则什么都不作。
			/// </summary>
			protected void SafeApplyRemove ()
			{
				// Removes by value, not by the recorded index. The Contains check makes this a
				// no-op when the item is already gone, for example on a second Undo of the same
				// add.
				if (List.Contains(Owner.CollectionChangeEventArgs.Item)) 
					List.Remove(Owner.CollectionChangeEventArgs.Item);
			}
			#endregion
		}

		/// <summary>
		/// 加入子项的执行器。
		/// </summary>
		private class AddExecutor : ChangeExecutor
		{
			public AddExecutor (CollectionChangeUndoManager owner)
				: base(owner)
			{}

			public override void Undo ()
			{
				SafeApplyRemove();
			}

			public override void Redo ()
			{
				SafeApplyInsert();
			}
		}

		/// <summary>
		/// 删除子项的执行器。
		/// </summary>
		private class RemoveExecutor : ChangeExecutor
		{
			public RemoveExecutor (CollectionChangeUndoManager owner)
				: base(owner)
			{}

			public override void Undo ()
			{
				SafeApplyInsert();
			}

			public override void Redo ()
			{
				SafeApplyRemove();
			}
		}

		/// <summary>
		/// 清空集合的执行器。
		/// </summary>
		private class ClearExecutor : ChangeExecutor
		{
			private object[] _originalItems;

			public ClearExecutor (CollectionChangeUndoManager owner)
				: base(owner)
			{}

			public override void Initialize ()
			{
				//前提是 Owner.Sender 为 IList
				_originalItems = new object[List.Count];
				// The snapshot holds whatever the list contains when Initialize runs, so for a
				// clear the manager must be initialized before the list is emptied. Each
				// re-Initialize replaces the previous snapshot.
				List.CopyTo(_originalItems, 0);
			}

			public override void Undo ()
			{
				IList list = List;
				foreach (object item in _originalItems) 
				{
					//按原有顺序逐个添加，子项的位置得以恢复
					list.Add(item);
				}
			}

			public override void Redo ()
			{
				List.Clear();
			}
		}
        #endregion

		/// <summary>
		/// 构造函数
		/// </summary>
		public CollectionChangeUndoManager ()
		{
			this._executors.Add(CollectionChangeType.Add, new AddExecutor(this));
			this._executors.Add(CollectionChangeType.Remove, new RemoveExecutor(this));
			this._executors.Add(CollectionChangeType.Clear, new ClearExecutor(this));
		}

		/// <summary>
		/// 返回表示当前 CollectionChangeUndoManager 对象的 String。
		/// </summary>
		/// <returns>
		/// String，表示当前 CollectionChangeUndoManager 对象。
		/// </returns>
		public override string ToString()
		{
			// For an ArrayList sender and an Add change this gives "ArrayList.Add". Before
			// Initialize it falls back to the default object text.
			return IsInitialized ? 
				String.Format("{0}.{1:G}", Sender.GetType().Name, CollectionChangeEventArgs.ChangeType) : 
				base.ToString();
		}

		/// <summary>
		/// 对该撤消/重做管理器初始化。在进行提交之前，可以多次调用方法 <see cref="Initialize(object, ChangeEventArgs)"/>
		/// 进行重置。
		/// </summary>
		/// <param name="sender">
		/// 事件的源。这是引发事件的对象。
		/// </param>
		/// <param name="e">
		/// 不含任何事件数据。
		/// </param>
		/// <param name="changeLabel">
		/// 这是改变的标签。
		/// </param>
		/// <returns>
		/// <see cref="Initialize(object, ChangeEventArgs, string)"/> 返回 <see langword="true"/> 表明该撤消/重做管理器已准备好进行撤消和重做。返回 <see langword="false"/> 表示该撤消/重做管理器没有初始化，如果试图执行撤消和重做将导致错误。在这种情况下应当移除该撤消/重做管理器。
		/// </returns>
		public override bool Initialize(object sender, ChangeEventArgs e, string changeLabel)
		{
			bool initialized = base.Initialize (sender, e, changeLabel);
			if (!initialized)
				return false;

			// Runs after the base call, so sender and e have already been checked for null.
			// GetExecutor below casts EventArgs to CollectionChangeEventArgs and relies on this
			// check.
			ValidationHelper.ValidateRequiredArgumentType(typeof(CollectionChangeEventArgs), e.GetType());

			ChangeExecutor executor = GetExecutor();
			if (executor != null)
			{
				executor.Initialize();
				return true;
			}

			return false;
		}

		public override void Undo()
		{
			// Must come first, because on an uninitialized manager GetExecutor would read
			// ChangeType through a null EventArgs.
			AssertIsInitialized();
			ChangeExecutor e = GetExecutor();
			if (e != null) 
				e.Undo();
			else
				throw new UndoException(ResHelper.GetString("Err.CannotUndo"));
		}

		public override void Redo()
		{
			AssertIsInitialized();
			ChangeExecutor e = GetExecutor();
			if (e != null) 
				e.Redo();
			else
				throw new UndoException(ResHelper.GetString("Err.CannotUndo"));
		}

		/// <summary>
		/// 获取集合改变事件的数据。
		/// </summary>
		protected CollectionChangeEventArgs CollectionChangeEventArgs
		{
			get 
			{
				return (CollectionChangeEventArgs)EventArgs;
			}
		}

		/// <summary>
		/// 获取改变执行器。
		/// </summary>
		/// <returns>改变执行器</returns>
		private ChangeExecutor GetExecutor ()
		{
			return (ChangeExecutor)this._executors[this.CollectionChangeEventArgs.ChangeType];
		}
	}
}
