/*
 * Static argument checks that throw on null or type-incompatible input, plus helpers that turn
 * null strings into empty ones and build NotSupportedException objects.
 */
using System;

internal sealed class ValidationHelper
{
    public static void ValidateNotNullArgument(object arg, string argName)
    {
        // argName is checked first, so a missing name is reported as "argName" instead of being
        // passed on as a null parameter name.
        if (argName == null)
        {
            throw new ArgumentNullException("argName");
        }

        if (arg == null)
        {
            throw new ArgumentNullException(argName);
        }
    }

    public static void ValidateRequiredArgumentType(System.Type requiredType, System.Type currentType)
    {
        // IsAssignableFrom accepts the same type, subclasses and interface implementations; for
        // example, requiredType Stream with currentType MemoryStream passes.
        if (!requiredType.IsAssignableFrom(currentType))
        {
            throw new ArgumentException(requiredType.FullName + " compatibility required.");
        }
    }

    public static void ValidateRequiredArgumentType(object o, System.Type t)
    {
        // o must be non-null, since o.GetType() is called on it.
        if (!t.IsAssignableFrom(o.GetType()))
        {
            throw new ArgumentException(t.FullName + " compatibility required.");
        }
    }

    public static string EnsureNonNullString(string value)
    {
        return value ?? string.Empty;
    }

    /// <summary>
    /// These return the exception without throwing it, so the caller must throw it.
    /// </summary>
    public static NotSupportedException GetNotSupportedException()
    {
        return GetNotSupportedException(null);
    }

    public static NotSupportedException GetNotSupportedException(string message)
    {
        return new NotSupportedException(message);
    }

    /// <summary>
    /// The private constructor prevents instances; every member is static.
    /// </summary>
    private ValidationHelper()
    {
    }
}
