/*
 * Defines two contracts: a read-only context describing a type to instantiate (base type, type and
 * assembly names, constructor argument types and values, property values, and an exception), and a
 * resolver that builds either a normal instance or a fallback instance from such a context.
 */
using System;
using System.Collections;

namespace QuabeTro.Constable.Design
{
    public interface IPolicyLoaderContext 
    {
        Type BaseType { get; }
        string TypeName { get; }
        string AssemblyName { get; }
        string AssemblyQualifiedTypeName { get; }
        Type[] ConstructorArgumentTypes { get; }
        object[] ConstructorArgumentValues { get; }
        Hashtable PropertyValues { get; }

        Exception Exception { get; }

    }

    public interface IPolicyLoaderTypeResolver 
    {
        object CreateInstance(IPolicyLoaderContext context);
        object CreateFallbackInstance(IPolicyLoaderContext context);
    }
}
