using System;

namespace QuabeTro.Data
{
	/// <summary>
	/// Provides utility services for data objects, especially those related to the
	/// transfer of data between a database and a data container.
	/// </summary>
	public sealed class DataHelper
	{
		/// <summary>
		/// Converts and casts the DBNull.Value to an integer value or a default one.
		/// </summary>
		/// <param name="i">The object to read.</param>
		/// <param name="defaultValue">The value to supply in case <i>i</i> was DBNull.Value.</param>
		/// <returns>The converted value.</returns>
		/// <remarks>
		/// <c>DBNull.Value</c> is often used in data objects to indicate an unset value instead of a null
		/// reference. It is usually more dependable to use this function instead of a try-catch block.
		/// Also, since this function operates in-line it will limit the amount of code a number property needs.
		/// </remarks>
		public static int IntFromDB(object i, int defaultValue)
		{
			// Only DBNull.Value gets the default. The cast unboxes, so the value must be a boxed
			// int exactly; a boxed long or short throws InvalidCastException.
			if (i == DBNull.Value)
			{
				return defaultValue;
			}
			else
			{
				return (int)i;
			}
		}

		/// <summary>
		/// Converts and casts the DBNull.Value to an integer value or a default 0.
		/// </summary>
		/// <param name="i">The object to read.</param>
		/// <returns>The converted value.</returns>
		/// <seealso cref="QuabeTro.Data.DataHelper.IntFromDB(object, int)"/>
		public static int IntFromDB(object i)
		{
			return IntFromDB(i, 0);
		}

		/// <summary>
		/// Converts and casts the DBNull.Value to a string value or a default one.
		/// </summary>
		/// <param name="str">The object to read.</param>
		/// <param name="defaultValue">The value to supply in case <i>str</i> was DBNull.Value or null.</param>
		/// <returns>The converted value.</returns>
		/// <seealso cref="QuabeTro.Data.DataHelper.IntFromDB(object, int)"/>
		public static string StringFromDB(object str, string defaultValue)
		{
			// Both null and DBNull.Value give the default. Any other object goes through ToString,
			// so a boxed 5 becomes "5".
			if (str == null || str == DBNull.Value)
			{
				return defaultValue;
			}
			else
			{
				return str.ToString();
			}
		}

		/// <summary>
		/// Converts and casts the DBNull.Value to a string value or default "".
		/// </summary>
		/// <param name="str">The object to read.</param>
		/// <returns>The converted value.</returns>
		/// <seealso cref="QuabeTro.Data.DataHelper.IntFromDB(object)"/>
		public static string StringFromDB(object str)
		{
			// An empty string is the default, never null, so callers can use the result without a
			// null check.
			return StringFromDB(str, "");
		}

		/// <summary>
		/// Converts a null reference to DBNull.Value.
		/// </summary>
		/// <param name="str">The object to use.</param>
		/// <returns>The converted value.</returns>
		/// <remarks>
		/// This function is the exact opposite of StringFromDB(). It also comes in handy for any case
		/// where a value is to be stored in a bundling array and must be assigned a value regardless of
		/// whether it is null or not.
		/// </remarks>
		public static object StringToDB(object str)
		{
			// Only null is mapped. An empty string or an existing DBNull.Value passes through
			// unchanged.
			if (str == null)
			{
				return DBNull.Value;
			}

			return str;
		}

		#region Suppressed Constructor

		/// <summary>
		/// All members are static, and the private constructor keeps the class from being
		/// instantiated.
		/// </summary>
		private DataHelper()
		{}

		#endregion
	}
}
