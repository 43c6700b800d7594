using System;

namespace QuabeTro.ComponentModel
{
	/// <summary>
	/// 指示一个组件的项目的顺序相对于其他项目的值。该项目类型可以是属性、方法、事件等。
	/// </summary>
	[AttributeUsage(AttributeTargets.All & ~AttributeTargets.GenericParameter, Inherited=false, AllowMultiple=false), Serializable()]
	public class OrdinalAttribute : Attribute
	{
		private int _ordinal;

		/// <summary>
		/// 使用指定的顺序值初始化 <see cref="OrdinalAttribute"/> 类的新实例。
		/// </summary>
		/// <param name="ordinal">
		/// 顺序值
		/// </param>
		public OrdinalAttribute (int ordinal)
		{
			this._ordinal = ordinal;
		}

		/// <summary>
		/// 获取或设置一个整数该值表示顺序值
		/// </summary>
		public int Ordinal
		{
			get { return this._ordinal; }
			set { this._ordinal = value; }
		}

		/// <summary>
		/// 返回一个值，该值表明此实例是否等于指定对象。
		/// </summary>
		/// <param name="obj">
		/// 一个 <see cref="Object"/> ，要与当前“实例”进行比较。
		/// </param>
		/// <returns>
		/// <see langword="true"/> 如果 obj 与此实例的 <see cref="OrdinalAttribute.Ordinal"/> 值逐项匹配；否则为
		/// <see langword="false"/> 。
		/// </returns>
		public override bool Equals(object obj)
		{
			// Equality uses only the ordinal. Two attributes with the same number are equal
			// regardless of what they decorate.
			OrdinalAttribute oa = obj as OrdinalAttribute;
			if (oa == null)
				return false;
			else 
				return this._ordinal == oa._ordinal;
		}

		/// <summary>
		/// 返回此实例的散列代码。
		/// </summary>
		/// <returns>
		/// 32 位的带符号整数散列代码。
		/// </returns>
		public override int GetHashCode()
		{
			// Returns the ordinal itself. Equal ordinals give equal hash codes, consistent with
			// Equals.
			return this._ordinal;
		}
	}
}
