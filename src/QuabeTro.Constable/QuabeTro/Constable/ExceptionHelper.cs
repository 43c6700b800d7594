/*
 * Centralizes construction of the library's exceptions. Each static factory builds and returns an
 * exception rather than throwing it, so callers write `throw ExceptionHelper.GetX(...)`, as
 * RoleResolver does. Most messages are looked up through ResHelper by resource key and formatted
 * with the given arguments.
 */
using System;
using System.Diagnostics;

namespace QuabeTro.Constable
{
	#region Class: ExceptionHelper
	internal sealed class ExceptionHelper
	{
		/// <summary>
		/// A private constructor blocks instantiation, since every member is static.
		/// </summary>
		private ExceptionHelper() {}

		public static ConstableException GetXmlAttributeRequiredException(string attrName, string element)
		{
			return new ConstableException(ResHelper.GetString("Err_XmlAttributeRequired", attrName, element));
		}

		/// <summary>
		/// Returns the specific NonDeterministicModelException, typed only as Exception.
		/// </summary>
		public static Exception GetNondeterministicExecutionException()
		{
            return new NonDeterministicModelException(ResHelper.GetString("Err_NonDeterministicModel"));
		}
	
		public static Exception GetPermissionDeniedException(string message) 
		{
			return new PermissionDeniedException(message);
		}

		/// <summary>
		/// Delegates to the message overload, using the localized default text.
		/// </summary>
		public static Exception GetPermissionDeniedException()
		{
			return GetPermissionDeniedException(ResHelper.GetString("Err_PermissionDenied"));
		}

		/// <summary>
		/// Carries no message, unlike the other factories.
		/// </summary>
		public static Exception GetNotSupportedException()
		{
			return new NotSupportedException();
		}

		public static Exception GetObjectOwnershipMismatchException() 
		{
			return new ConstableException(ResHelper.GetString("Err_OwnershipMismatch"));
		}

		public static Exception GetPolicyOwnershipMismatchException()
		{
			return new ConstableException(ResHelper.GetString("Err_PolicyOwnershipMismatch"));
		}

		public static Exception GetObjectNotOwnedException()
		{
			return new ConstableException(ResHelper.GetString("Err_ObjectNotOwned"));
		}

		public static Exception GetInternalProcessingException(string message) 
		{
			return new ConstableException(ResHelper.GetString("Err_Internal", message));
		}

		/// <summary>
		/// The format arguments go in as stateId, roleId, protectedObjectId, the reverse of the
		/// parameter order, so placeholder {0} receives the state. The asserts run only in debug
		/// builds; in release a null is formatted as empty text.
		/// </summary>
		public static Exception GetDuplicateAuthorizationRuleException(string protectedObjectId, string roleId, string stateId)
		{
			Debug.Assert(stateId != null);
			Debug.Assert(roleId != null);
			Debug.Assert(protectedObjectId != null);

			return new DuplicateAuthorizationRuleException(ResHelper.GetString("Err_DuplicateAuthorizationRule", stateId, roleId, protectedObjectId));
		}

		/// <summary>
		/// The message lists the actual type's full name first, then the expected one.
		/// </summary>
		public static Exception GetInvalidCastException(Type expectedType, Type actualType)
		{
			Debug.Assert(expectedType != null);
			Debug.Assert(actualType != null);

			string message = ResHelper.GetString("Err_InvalidCast", actualType.FullName, expectedType.FullName);			

			return new InvalidCastException(message);
		}

		/// <summary>
		/// Duplicates are reported as InvalidOperationException, not as ConstableException.
		/// </summary>
		public static Exception GetDuplicateObjectException()
		{
			return new InvalidOperationException(ResHelper.GetString("Err_DuplicateObject"));
		}

		public static Exception GetDuplicateIDException(string id)
		{
			Debug.Assert(id != null);

			return new InvalidOperationException(ResHelper.GetString("Err_DuplicateID", id));
		}

		/// <summary>
		/// An object that cannot be modified is reported as a permission failure.
		/// </summary>
		public static Exception GetObjectNotModifiableException()
		{
			return new PermissionDeniedException(ResHelper.GetString("Err_ObjectNotModifiable"));
		}

		public static Exception GetArgumentNullException(string argumentName) 
		{
			return new ArgumentNullException(argumentName);
		}
	}
	#endregion
}
