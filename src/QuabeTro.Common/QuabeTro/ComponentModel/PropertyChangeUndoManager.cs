using System;
using System.Reflection;
using System.ComponentModel;

namespace QuabeTro.ComponentModel
{
	/// <summary>
	/// 针对类型的某个属性的改变，管理其撤消/重做操作。
	/// </summary>
	public class PropertyChangeUndoManager : ChangeUndoManager
	{
		#region Instance Fields
		private PropertyDescriptor _propertyDescriptor;
		#endregion

		/// <summary>
		/// 对该撤消/重做管理器初始化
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
			bool initialized = base.Initialize(sender, e, changeLabel);
			if (!initialized) 
				return false;

			ValidationHelper.ValidateRequiredArgumentType(typeof(PropertyChangeEventArgs), e.GetType());
			// Clears the cached descriptor, so a reinitialized manager looks up the property on
			// the new sender by the new name.
			this._propertyDescriptor = null;
			return true;
		}

		/// <summary>
		/// 返回表示当前 PropertyChangeUndoManager 对象的 String。
		/// </summary>
		/// <returns>
		/// String，表示当前 PropertyChangeUndoManager 对象。
		/// </returns>
		public override string ToString()
		{
			return IsInitialized ? 
				String.Format("{0}.{1}", Sender.GetType().Name, PropertyChangeEventArgs.PropertyName) : 
				base.ToString();
		}

		/// <summary>
		/// 撤消该属性改变
		/// </summary>
		public override void Undo()
		{
			AssertIsInitialized();
			// Writes through the property descriptor, so the property's own setter runs.
			PropertyDescriptor.SetValue(Sender, PropertyChangeEventArgs.OldValue);
		}

		/// <summary>
		/// 重做该属性改变
		/// </summary>
		public override void Redo()
		{
			AssertIsInitialized();
			PropertyDescriptor.SetValue(Sender, PropertyChangeEventArgs.NewValue);
		}

		/// <summary>
		/// 获取用于访问属性的元数据。
		/// </summary>
		protected PropertyDescriptor PropertyDescriptor
		{
			// The lookup is lazy, done on the first Undo or Redo, and ignores case. A missing
			// property throws InvalidOperationException at that point, not at Initialize.
			get 
			{
				// 适当的时机按名称获取属性
				if (this._propertyDescriptor == null) 
					this._propertyDescriptor = TypeDescriptor.GetProperties(Sender).Find(PropertyChangeEventArgs.PropertyName, true);

                // 按名称没能获取属性则引发异常
				if (this._propertyDescriptor == null)
					throw new InvalidOperationException(
                        ResHelper.GetString("Err.PropertyNotFound", 
                                            PropertyChangeEventArgs.PropertyName, 
                                            Sender.GetType().FullName));
				return this._propertyDescriptor;
			}
		}

		/// <summary>
		/// 获取属性改变的事件参数
		/// </summary>
		protected PropertyChangeEventArgs PropertyChangeEventArgs
		{
			get { return (PropertyChangeEventArgs)EventArgs; }
		}
	}
}
