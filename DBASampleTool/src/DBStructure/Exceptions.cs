using System;

namespace DBStructure.Exceptions
{
	/// <summary>
	/// Thrown by SqlExpressions when a value does not fit the column type it is written as.
	/// </summary>
	public class InvalidValueException : Exception
	{
		public InvalidValueException(object value, string typeName)
			: base(String.Format("The value '{0}' is not a valid {1} value", value, typeName))
		{
		}
	}
}
