using System;
using System.Collections;
using System.ComponentModel;

namespace QuabeTro.ComponentModel
{
	/// <summary>
	/// 能够支持撤消/重做的强类型集合基类。
	/// </summary>
	[Serializable()]
	public abstract class ChangeableCollectionBase : CollectionBase, IChangeableCollection
	{
		#region Instance Fields
		/// <summary>
		/// Never null: both constructors and the setter reject null, so the hooks below call the
		/// updater without checks.
		/// </summary>
		private ICollectionUpdater _updater;
		#endregion

		/// <summary>
		/// 构造函数
		/// </summary>
		protected ChangeableCollectionBase ()
		{
			//以一个可以调用所有方法的集合更新器初始化
			this._updater = new FullControlCollectionUpdater();
		}

		/// <summary>
		/// 构造函数
		/// </summary>
		/// <param name="updater">集合更新器</param>
		protected ChangeableCollectionBase (ICollectionUpdater updater)
		{
			// Passing the updater in replaces the default full-control updater. Its flags then
			// decide which operations throw.
			if (updater == null)
				throw new ArgumentNullException("updater");
			else
				this._updater = updater;
		}

		/// <summary>
		/// 获取或设置集合更新器
		/// </summary>
		protected virtual ICollectionUpdater Updater
		{
			get { return this._updater; }
			set 
			{
				if (value == null)
					throw new ArgumentNullException("value");
				else
					this._updater = value;
			}
		}
		#region IChangeableCollection

		/// <summary>
		/// Browsable(false) keeps these flags out of property grids. They only mirror the current
		/// updater.
		/// </summary>
		[Browsable(false)]
		public virtual bool IsInsertAllowed
		{
			// Read through the virtual Updater property, so swapping the updater changes these
			// answers at once.
			get { return this.Updater.IsInsertAllowed; }
		}

		[Browsable(false)]
		public virtual bool IsRemoveAllowed
		{
			get { return this.Updater.IsRemoveAllowed; }
		}

		[Browsable(false)]
		public virtual bool IsClearAllowed
		{
			get { return this.Updater.IsClearAllowed; }
		}

		[Browsable(false)]
		public virtual bool IsSetAllowed
		{
			get { return this.Updater.IsSetAllowed; }
		}
		#endregion
		#region CollectionBase

		/// <summary>
		/// 从 Collection 实例移除所有对象时执行附加清除内容。
		/// </summary>
		protected override void OnClear()
		{
			// CollectionBase calls this before clearing. An updater that throws here leaves the
			// items in place.
			this.Updater.OnClear(this);
		}
		
		/// <summary>
		/// 以集合形式从 Collection 实例的其余部分移除所有对象后执行附加清除内容。
		/// </summary>
		protected override void OnClearComplete()
		{
			this.Updater.OnClearComplete(this);
		}
		
		/// <summary>
		/// 将某元素插至 Collection 实例的指定索引处。
		/// </summary>
		/// <param name="index">从零开始的索引，应在该位置插入 value。</param>
		/// <param name="value">new 元素。</param>
		protected override void OnInsert(int index, object value)
		{
			this.Updater.OnInsert(this, index, value);
		}
		
		/// <summary>
		/// 以集合形式将某元素插至 Collection 实例中的指定索引处后执行附加内容。
		/// </summary>
		/// <param name="index">从零开始的索引，应在该位置插入 value。</param>
		/// <param name="value">new 元素。</param>
		protected override void OnInsertComplete(int index, object value)
		{
			this.Updater.OnInsertComplete(this, index, value);
		}

		/// <summary>
		/// 从 Collection 实例移除某元素时执行附加内容。
		/// </summary>
		/// <param name="index">从零开始的索引，应在该位置插入 value。</param>
		/// <param name="value">要移除的元素。</param>
		protected override void OnRemove(int index, object value)
		{
			this.Updater.OnRemove(this, index, value);
		}
		
		/// <summary>
		/// 从 Collection 实例以集合形式移除某元素后执行附加内容
		/// </summary>
		/// <param name="index">从零开始的索引，应在该位置插入 value。</param>
		/// <param name="value">要移除的元素。</param>
		protected override void OnRemoveComplete(int index, object value)
		{
			this.Updater.OnRemoveComplete(this, index, value);
		}
		
		/// <summary>
		/// 将指定索引处的值设置为指定的值之前执行附加内容。
		/// </summary>
		/// <param name="index">从零开始的索引，应在该位置插入 value。</param>
		/// <param name="oldValue">在该索引处要替换的值。</param>
		/// <param name="newValue">该索引的新值。</param>
		protected override void OnSet(int index, object oldValue, object newValue)
		{
			this.Updater.OnSet(this, index, oldValue, newValue);
		}
		
		/// <summary>
		/// 将指定索引处的值作为集合设置为指定值之后执行附加内容。
		/// </summary>
		/// <param name="index">从零开始的索引，应在该位置插入 value。</param>
		/// <param name="oldValue">在该索引处要替换的值。</param>
		/// <param name="newValue">该索引的新值。</param>
		protected override void OnSetComplete(int index, object oldValue, object newValue)
		{
			this.Updater.OnSetComplete(this, index, oldValue, newValue);
		}
		
		/// <summary>
		/// 指定某值是否为有效 Collection 值的方法。
		/// </summary>
		/// <param name="value">要验证的对象。</param>
		protected override void OnValidate(object value)
		{
			// CollectionBase calls OnValidate from Add, Insert, Remove and the indexer setter, so
			// the updater's null check covers all of them.
			this.Updater.OnValidate(this, value);
		}
		#endregion

		#region Private Classes
		/// <summary>
		/// Allows every operation. Null items are still rejected by the inherited OnValidate.
		/// </summary>
		private class FullControlCollectionUpdater : CollectionUpdaterBase
		{
			public FullControlCollectionUpdater ()
				: base(true, true, true, true)
			{
			}
		}
		#endregion
	}
}
