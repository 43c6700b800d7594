using System;

namespace QuabeTro.ComponentModel
{
	/// <summary>
	/// 向集合改变事件处理程序提供数据。
	/// </summary>
	[Serializable]
	public class CollectionChangeEventArgs : ChangeEventArgs
	{
		private CollectionChangeType _changeType;
		private object _item;
		private int _itemIndex;

		/// <summary>
		/// 初始化 <see cref="CollectionChangeEventArgs"/> 类的新实例。
		/// </summary>
		/// <param name="changeType">
		/// 一个 <see cref="CollectionChangeType"/> 值，它指明集合如何改变。
		/// </param>
		public CollectionChangeEventArgs (CollectionChangeType changeType)
			: this(changeType, -1, null)
		{}

		/// <summary>
		/// 使用指定的集合改变对象初始化 <see cref="CollectionChangeEventArgs"/> 类的新实例。
		/// </summary>
		/// <param name="changeType">
		/// 一个 <see cref="CollectionChangeType"/> 值，它指明集合如何改变。
		/// </param>
		/// <param name="itemIndex">
		/// 引起集合改变的子项的索引。
		/// </param>
		/// <param name="item">
		/// 引起集合改变的子项。
		/// </param>
		public CollectionChangeEventArgs (CollectionChangeType changeType, int itemIndex, object item)
		{
			// An index of -1 means the position is unknown. CollectionChangeUndoManager then
			// appends the item instead of inserting it at a fixed place.
			this._changeType = changeType;
			this._itemIndex = itemIndex;
			this._item = item;
		}

		/// <summary>
		/// 获取一个 <see cref="CollectionChangeType"/> 值，它指明集合如何改变。
		/// </summary>
		public CollectionChangeType ChangeType
		{
			get { return _changeType; }
		}

		/// <summary>
		/// 获取引起集合改变的子项。
		/// </summary>
		public object Item
		{
			get { return _item; }
		}

		/// <summary>
		/// 获取引起集合改变的子项的索引。
		/// </summary>
		public int ItemIndex
		{
			get { return _itemIndex; }
		}

		/// <summary>
		/// 返回表示当前 <see cref="CollectionChangeEventArgs"/> 对象的 <see cref="String"/>。
		/// </summary>
		/// <returns>
		/// <see cref="String"/>，表示当前 <see cref="CollectionChangeEventArgs"/> 对象。
		/// </returns>
		public override string ToString ()
		{
			// The G format prints the enum member name, for example
			// "QuabeTro.ComponentModel.CollectionChangeEventArgs.Add".
			return String.Format("{0}.{1:G}", GetType().FullName, ChangeType);
		}

		/// <summary>
		/// 创建并返回一个与该集合改变相匹配的撤消/重做管理器 <see cref="CollectionChangeUndoManager"/> 的新实例。
		/// </summary>
		/// <returns>
		/// 该集合改变相匹配的撤消/重做管理器 <see cref="CollectionChangeUndoManager"/>。
		/// </returns>
		public override ChangeUndoManager CreateChangeUndoManager()
		{
			// Each call returns a new, uninitialized manager. It must be initialized with this
			// args before Undo or Redo.
			return new CollectionChangeUndoManager();
		}
	}
}
