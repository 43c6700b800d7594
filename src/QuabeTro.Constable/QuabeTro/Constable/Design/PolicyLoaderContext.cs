/*
 * Gives the policy loader two things. One is an attribute that marks whether a property is read
 * and written as an XML attribute. The other is a context describing an object the loader is about
 * to create: the expected base type, the type and assembly names, constructor argument types and
 * values, property values, and any exception so far. All context values are fixed by the
 * constructor except the exception, which SetException can replace or set to null.
 */
namespace QuabeTro.Constable.Design {
    using System;
    using System.Collections;

    /// <summary>
    /// Marks whether the policy loader reads and writes a property as an XML attribute, whatever
    /// its type.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class SerializablePropertyAttribute : Attribute {
        private bool _serializable;

        public SerializablePropertyAttribute(bool serializable) {
            _serializable = serializable;
        }

        public bool Serializable {
            get { return _serializable; }
        }
    }

    /// <summary>
    /// What the loader is about to create, handed to a type resolver.
    /// </summary>
    internal sealed class PolicyLoaderContext : IPolicyLoaderContext {
        private Type _baseType;
        private string _assemblyName;
        private string _typeName;
        private Type[] _ctorArgTypes;
        private object[] _ctorArgValues;
        private Hashtable _properties;
        private Exception _exception;

        public PolicyLoaderContext(Type baseType, string assemblyName, string typeName, Type[] ctorArgTypes, object[] ctorArgValues, Hashtable properties, Exception exception) {
            _baseType = baseType;
            _assemblyName = assemblyName;
            _typeName = typeName;
            _ctorArgTypes = ctorArgTypes;
            _ctorArgValues = ctorArgValues;
            _properties = properties;
            _exception = exception;
        }

        public Type BaseType {
            get { return _baseType; }
        }

        public string TypeName {
            get { return _typeName; }
        }

        public string AssemblyName {
            get { return _assemblyName; }
        }

        /// <summary>
        /// Joins the names in the usual "type, assembly" form, and an empty assembly name gives the
        /// bare type name. For example, "My.Role" with "MyRoles" becomes "My.Role, MyRoles", while
        /// with "" it stays "My.Role".
        /// </summary>
        public string AssemblyQualifiedTypeName {
            get { return (_assemblyName.Length > 0) ? _typeName + ", " + _assemblyName : _typeName; }
        }

        public Type[] ConstructorArgumentTypes {
            get { return _ctorArgTypes; }
        }

        public object[] ConstructorArgumentValues {
            get { return _ctorArgValues; }
        }

        public Hashtable PropertyValues {
            get { return _properties; }
        }

        public Exception Exception {
            get { return _exception; }
        }

        /// <summary>
        /// The only mutable member, so a type resolver can record or replace the failure reported
        /// for this creation.
        /// </summary>
        public void SetException(Exception exception) {
            _exception = exception;
        }
    }
}
