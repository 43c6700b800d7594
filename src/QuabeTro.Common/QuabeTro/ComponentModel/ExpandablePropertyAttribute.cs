using System;

namespace QuabeTro.ComponentModel
{
	/// <summary>
	/// 提供有关该属性能否在属性浏览器 <see cref="System.ComponentModel.PropertyGrid"/> 中展开的信息
	/// </summary>
	[AttributeUsage(AttributeTargets.Property, Inherited=true, AllowMultiple=false), Serializable()]
	public class ExpandablePropertyAttribute : System.Attribute
	{
		#region Instance Fields
		private bool _expandable;
		private int _ordinal;
		#endregion

		#region Constructors
		/// <summary>
		/// 构造函数
		/// </summary>
		public ExpandablePropertyAttribute ()
			: this(true)
		{}

		/// <summary>
		/// 构造函数
		/// </summary>
		/// <param name="expandable">
		/// 一个布尔值，该值表示该属性是否允许在属性浏览器 <see cref="System.ComponentModel.PropertyGrid"/> 中展开。默认为 <see langword="true"/> ，即允许展开。
		/// </param>
		public ExpandablePropertyAttribute (bool expandable)
			: this(expandable, 0)
		{}

		/// <summary>
		/// 构造函数
		/// </summary>
		/// <param name="expandable">
		/// 一个布尔值，该值表示该属性是否允许在属性浏览器 <see cref="System.ComponentModel.PropertyGrid"/> 中展开。
		/// </param>
		/// <param name="ordinal">
		/// 该属性的排序序号。
		/// </param>
		public ExpandablePropertyAttribute (bool expandable, int ordinal)
		{
			// The parameterless constructor gives expandable true and ordinal 0. The one-argument
			// constructor also leaves ordinal at 0.
			this._expandable = expandable;
			this._ordinal = ordinal;
		}
		#endregion

		/// <summary>
		/// 获取或设置一个布尔值，该值表示该属性是否允许在属性浏览器 <see cref="System.ComponentModel.PropertyGrid"/> 中展开。
		/// </summary>
		public bool IsExpandable
		{
			get { return this._expandable; }
			set { this._expandable = value; }
		}

		/// <summary>
		/// 获取或设置一个整数，该值表示该属性的排序序号。
		/// </summary>
		public int Ordinal
		{
			// There is no range check. Negative and duplicate ordinals are kept as given.
			get { return this._ordinal; }
			set { this._ordinal = value; }
		}
	}
}
