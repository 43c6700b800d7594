/*
 * Holds insert, remove, clear and set permissions and enforces them from the CollectionBase hooks
 * that ChangeableCollectionBase forwards here. Every hook first rejects a null collection. The
 * before-change hooks OnInsert, OnRemove, OnClear and OnSet then throw when their permission is
 * off, while the Complete hooks only check the collection. CollectionBase calls the before-hooks
 * ahead of changing its list, so a throw there leaves the collection unchanged. Subclasses can
 * switch permissions at runtime through the protected setters or override the virtual properties.
 */
using System;
using System.Collections;
using System.Security;

namespace QuabeTro.ComponentModel
{
	/// <summary>
	/// 集合更新器的基类
	/// </summary>
	[Serializable()]
	public abstract class CollectionUpdaterBase : ICollectionUpdater, IChangeableCollection
	{
		#region Instance Fields
		private bool _isInsertAllowed;
		private bool _isRemoveAllowed;
		private bool _isClearAllowed;
		private bool _isSetAllowed;
		#endregion

		/// <summary>
		/// 构造函数
		/// </summary>
		/// <param name="isInsertAllowed"></param>
		/// <param name="isRemoveAllowed"></param>
		/// <param name="isClearAllowed"></param>
		/// <param name="isSetAllowed"></param>
		protected CollectionUpdaterBase (bool isInsertAllowed, bool isRemoveAllowed, bool isClearAllowed, bool isSetAllowed)
		{
			// Initialize fields
			this._isInsertAllowed = isInsertAllowed;
			this._isRemoveAllowed = isRemoveAllowed;
			this._isClearAllowed = isClearAllowed;
			this._isSetAllowed = isSetAllowed;
		}

		#region ICollectionUpdater
		public virtual void OnInsert (CollectionBase collection, int index, object value)
		{
			OnValidateCollection(collection);
			// Reads the virtual property rather than the field, so a subclass that overrides
			// IsInsertAllowed changes what is enforced here. The same holds for the other three
			// checks.
			if (!IsInsertAllowed)
				ThrowMethodNotAllowedException();
		}

		public virtual void OnInsertComplete (CollectionBase collection, int index, object value)
		{
			OnValidateCollection(collection);
		}

		public virtual void OnRemove (CollectionBase collection, int index, object value)
		{
			OnValidateCollection(collection);
			if (!IsRemoveAllowed)
				ThrowMethodNotAllowedException();
		}

		public virtual void OnRemoveComplete (CollectionBase collection, int index, object value)
		{
			OnValidateCollection(collection);
		}

		public virtual void OnClear (CollectionBase collection)
		{
			OnValidateCollection(collection);
			if (!IsClearAllowed)
				ThrowMethodNotAllowedException();
		}

		public virtual void OnClearComplete (CollectionBase collection)
		{
			OnValidateCollection(collection);
		}

		public virtual void OnSet (CollectionBase collection, int index, object oldValue, object newValue)
		{
			OnValidateCollection(collection);
			if (!IsSetAllowed)
				ThrowMethodNotAllowedException();
		}

		public virtual void OnSetComplete (CollectionBase collection, int index, object oldValue, object newValue)
		{
			OnValidateCollection(collection);
		}

		public virtual void OnValidate (CollectionBase collection, object value)
		{
			OnValidateCollection(collection);
			// Null items are rejected for every collection using this updater, whatever the four
			// permissions say. CollectionBase runs OnValidate before insert, remove and set.
			if (value == null)
				throw new ArgumentNullException("value");
		}
		#endregion

		/// <summary>
		/// 获取一个值表示对集合是否允许插入。
		/// </summary>
		public virtual bool IsInsertAllowed
		{
			get { return this._isInsertAllowed; }
		}

		/// <summary>
		/// 获取一个值表示对集合是否允许移除。
		/// </summary>
		public virtual bool IsRemoveAllowed
		{
			get { return this._isRemoveAllowed; }
		}

		/// <summary>
		/// 获取一个值表示对集合是否允许清空。
		/// </summary>
		public virtual bool IsClearAllowed
		{
			get { return this._isClearAllowed; }
		}

		/// <summary>
		/// 获取一个值表示对集合是否允许重新设置。
		/// </summary>
		public virtual bool IsSetAllowed
		{
			get { return this._isSetAllowed; }
		}

		/// <summary>
		/// 当集合的动态方法基本实现之前，对集合调用此方法以检查是否满足特定的条件。
		/// </summary>
		/// <param name="collection">被调用的集合</param>
		protected virtual void OnValidateCollection (CollectionBase collection)
		{
			// The hooks receive the collection as a parameter and the updater keeps no reference
			// to it, so one instance can serve several collections. Checks added in an override
			// apply to all nine hooks.
			if (collection == null)
				throw new ArgumentNullException("collection");
		}

		/// <summary>
		/// 设置集合是否允许插入子项。
		/// </summary>
		/// <param name="allowed">
		/// <see langword="true"/> 表明允许插入子项，<see langword="false"/> 表明不允许插入子项
		/// </param>
		protected void SetInsertAllowed (bool allowed)
		{
			// The flag is read on each hook call, so toggling it changes the outcome of the next
			// operation. For example, turning insert off makes the next Add throw in OnInsert.
			this._isInsertAllowed = allowed;
		}

		/// <summary>
		/// 设置集合是否允许从其中移除子项。
		/// </summary>
		/// <param name="allowed"><see langword="true"/> 表明允许移除子项，<see langword="false"/> 表明不允许移除子项
		/// </param>
		protected void SetRemoveAllowed (bool allowed)
		{
			this._isRemoveAllowed = allowed;
		}

		/// <summary>
		/// 设置集合是否允许清空子项。
		/// </summary>
		/// <param name="allowed"><see langword="true"/> 表明允许清空子项，<see langword="false"/> 表明不允许清空子项
		/// </param>
		protected void SetClearAllowed (bool allowed)
		{
			this._isClearAllowed = allowed;
		}

		/// <summary>
		/// 设置集合是否允许重新设置子项。
		/// </summary>
		/// <param name="allowed"><see langword="true"/> 表明允许重新设置子项，<see langword="false"/> 表明不允许重新设置子项
		/// </param>
		protected void SetSetAllowed (bool allowed)
		{
			this._isSetAllowed = allowed;
		}

		/// <summary>
		/// 当不允许对集合作操作时，引发异常。
		/// </summary>
		protected void ThrowMethodNotAllowedException ()
		{
			ThrowMethodNotAllowedException(ResHelper.GetString("Err_CollectionReadOnly"));
		}

		/// <summary>
		/// 当不允许对集合作操作时引发异常。
		/// </summary>
		/// <param name="message">
		/// 一个字符串表示异常消息
		/// </param>
		protected virtual void ThrowMethodNotAllowedException (string message)
		{
			// Virtual so a subclass can raise a different exception type. If an override returns
			// without throwing, the before-hook continues and the change goes through.
			throw new SecurityException(message);
		}

	}
}
