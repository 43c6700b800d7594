using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace QuabeTro.ComponentModel
{
	/// <summary>
	/// Represents an exception that is thrown that an undo/redo operation or snapshot
	/// fails to complete properly. See the listed base members for more details.
	/// </summary>
	[Serializable]
	public class UndoException : Exception
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="UndoException"/> class.
		/// </summary>
		public UndoException()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="UndoException"/> class with a
		/// specified error message.
		/// </summary>
		/// <param name="message">The message that describes the error.</param>
		public UndoException(string message)
			: base(message)
		{ }

		/// <summary>
		/// Initializes a new instance of the <see cref="UndoException"/> class with a
		/// specifed error message and a reference to the inner exception that is the
		/// cause of this exception.
		/// </summary>
		/// <param name="message">The message that describes the error.</param>
		/// <param name="innerException">The exception that is the cause of the current exception. If innerException is not a null reference, the current exception is raised in a catch block that handles the inner exception.</param>
		public UndoException(string message, Exception innerException)
			: base(message, innerException)
		{ }

		/// <summary>
		/// Initializes a new instance of the <see cref="UndoException"/> class with
		/// serialized data.
		/// </summary>
		protected UndoException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}
}
