using System;

namespace QuabeTro.ComponentModel
{
	/// <summary>
	/// 向属性改变事件处理程序提供数据。
	/// </summary>
	[Serializable]
	public class PropertyChangeEventArgs : ChangeEventArgs
	{
		#region Instance Fields
		private string _propertyName;
		private object _oldValue;
		private object _newValue;
		#endregion

		/// <summary>
		/// 使用指定的属性名称初始化 <see cref="PropertyChangeEventArgs"/> 类的新实例。
		/// </summary>
		/// <param name="propertyName">
		/// 改变值的属性名称。
		/// </param>
		public PropertyChangeEventArgs (string propertyName)
			: this(propertyName, null, null)
		{}

		/// <summary>
		/// 使用指定的属性名称、属性原始值、属性新值初始化 <see cref="PropertyChangeEventArgs"/> 类的新实例。
		/// </summary>
		/// <param name="propertyName">
		/// 改变值的属性名称。
		/// </param>
		/// <param name="oldValue">
		/// 属性的原始值。
		/// </param>
		/// <param name="newValue">
		/// 属性改变后的新值。
		/// </param>
		public PropertyChangeEventArgs (string propertyName, object oldValue, object newValue)
		{
			// Only the name is required. The one-argument constructor leaves both values null, so
			// undo and redo would then assign null to the property.
			ValidationHelper.ValidateNotNullArgument(propertyName, "propertyName");

			this._propertyName = propertyName;
			this._oldValue = oldValue;
			this._newValue = newValue;
		}

		/// <summary>
		/// 获取改变值的属性名称。
		/// </summary>
		public string PropertyName
		{
			get { return this._propertyName; }
		}

		/// <summary>
		/// 获取属性的原始值。
		/// </summary>
		public object OldValue
		{
			get { return this._oldValue; }
		}

		/// <summary>
		/// 获取属性改变后的新值。
		/// </summary>
		public object NewValue
		{
			get { return this._newValue; }
		}

		/// <summary>
		/// 返回表示当前 <see cref="PropertyChangeEventArgs"/> 对象的 <see cref="String"/>。
		/// </summary>
		/// <returns>
		/// <see cref="String"/>，表示当前 <see cref="PropertyChangeEventArgs"/> 对象。
		/// </returns>
		public override string ToString()
		{
			// For example, "QuabeTro.ComponentModel.PropertyChangeEventArgs.Text" for a property
			// named Text.
			return GetType().FullName + "." + this.PropertyName;
		}

		/// <summary>
		/// 创建并返回一个与该参数改变相匹配的撤消/重做管理器的新实例。
		/// </summary>
		/// <returns>
		/// 该参数改变相匹配的撤消/重做管理器的实例。
		/// </returns>
		public override ChangeUndoManager CreateChangeUndoManager()
		{
			// Each call returns a new manager. It must be initialized with this args before use.
			return new PropertyChangeUndoManager();
		}
	}
}
