using System;
using System.Globalization;

namespace QuabeTro.ComponentModel
{
	/// <summary>
	/// 指示一个组件所包含的类型信息的类型。
	/// </summary>
	[AttributeUsage(AttributeTargets.Property, Inherited=true, AllowMultiple=false)]
	public sealed class TypeInfoAttribute : Attribute
	{
		#region Instance Fields
		private string _typeInfoTypeName;
		#endregion

		/// <summary>
		/// 使用指定的类型名初始化 <see cref="TypeInfoAttribute"/> 类的新实例。
		/// </summary>
		/// <param name="typeInfoTypeName">一个类型名称，该类型为某组件的类型信息。</param>
		/// <exception cref="ArgumentNullException">类型名 <paramref name="typeInfoTypeName"/> 为空引用（Visual Basic 中为 <see langword="Nothing"/> ）。
		/// </exception>
		public TypeInfoAttribute (string typeInfoTypeName)
		{
			// Only null is rejected. The name is not checked to resolve to a real type.
			ValidationHelper.ValidateNotNullArgument(typeInfoTypeName, "typeInfoTypeName");
			this._typeInfoTypeName = typeInfoTypeName;
		}

		/// <summary>
		/// 使用指定的类型初始化 <see cref="TypeInfoAttribute"/> 类的新实例。
		/// </summary>
		/// <param name="typeInfoType">一个类型，该类型为某组件的类型信息。</param>
		/// <exception cref="ArgumentNullException">类型 <paramref name="typeInfoType"/> 为空引用（Visual Basic 中为 <see langword="Nothing"/> ）。
		/// </exception>
		public TypeInfoAttribute (Type typeInfoType)
		{
			ValidationHelper.ValidateNotNullArgument(typeInfoType, "typeInfoType");
			// The Type overload stores the assembly-qualified name. It therefore compares unequal
			// to an attribute built from a shorter name string for the same type.
			this._typeInfoTypeName = typeInfoType.AssemblyQualifiedName;
		}

		/// <summary>
		/// 获取类型名称，该类型用于指示一个组件所包含的类型信息。
		/// </summary>
		public string TypeInfoTypeName
		{
			get { return this._typeInfoTypeName; }
		}

		/// <summary>
		/// 返回一个值，该值表明此实例是否等于指定对象。
		/// </summary>
		/// <param name="obj">
		/// 一个 <see cref="Object"/> ，要与当前“实例”进行比较。
		/// </param>
		/// <returns>
		/// <see langword="true"/> 如果 obj 与此实例的 <see cref="TypeInfoAttribute.TypeInfoTypeName"/> 值逐项匹配；否则为 <see langword="false"/> 。
		/// </returns>
		public override bool Equals(object obj)
		{
			TypeInfoAttribute typeInfo = obj as TypeInfoAttribute;
			if (typeInfo == null)
				return false;
			// Compares the stored names ignoring case, using the invariant culture.
			return String.Compare(this._typeInfoTypeName, typeInfo._typeInfoTypeName, true, CultureInfo.InvariantCulture) == 0;
		}

		/// <summary>
		/// 返回此实例的散列代码。
		/// </summary>
		/// <returns>
		/// 32 位的带符号整数散列代码。
		/// </returns>
		public override int GetHashCode()
		{
			// Upper-cased like Equals compares, so names equal but for case hash alike.
			return this._typeInfoTypeName.ToUpper(CultureInfo.InvariantCulture).GetHashCode();	
		}
	}
}
