using System;

namespace QuabeTro.ComponentModel
{
	/// <summary>
	/// 描述局部改变的事件参数的基类。
	/// </summary>
	[Serializable]
	public abstract class ChangeEventArgs : EventArgs
	{
		/// <summary>
		/// Defaults to false. CreateChangeUndoManager lets each kind of change pick its own undo
		/// manager, so callers need no switch on the event type.
		/// </summary>
		private bool _ignoreNestedChanges;

		/// <summary>
		/// 获取或设置一个布尔值，该值表示在重做局部改变时是否忽略发生在内部的其他改变。
		/// 忽略内部的改变便可在重做时保持改变后的状态。
		/// </summary>
		/// <value>
		/// 当若要忽略内部的其他改变，设置为 <see langword="true"/> ；否则，设置为 <see langword="false"/>，默认为 <see langword="false"/>。
		/// </value>
		public bool IgnoreNestedChanges
		{
			get { return _ignoreNestedChanges; }
			set { _ignoreNestedChanges = value; }
		}

		/// <summary>
		/// 创建一个与该局部改变相匹配的撤消/重做管理器 <see cref="ChangeUndoManager"/> 的新实例。
		/// </summary>
		/// <returns>
		/// 该局部改变相匹配的撤消/重做管理器。
		/// </returns>
		public abstract ChangeUndoManager CreateChangeUndoManager ();
	}
}
