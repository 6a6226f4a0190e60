using System;
using System.Text;
using System.Globalization;
using DBStructure.Exceptions;

namespace DBStructure
{
	/// <summary>
	/// Turns source values into SQL literals for the generated scripts. A value that does not fit
	/// the type throws InvalidValueException. Numbers and dates are read in the source culture and
	/// written in the invariant one.
	/// </summary>
	public static class SqlExpressions
	{
		/// <summary>
		/// A quoted string literal: 'it''s'.
		/// </summary>
		public static string ValidateNCharValue(string value)
		{
			if (value == null)
				throw new InvalidValueException(value, "NCHAR");

			StringBuilder sb = new StringBuilder();
			sb.Append('\'');
			sb.Append(value.Replace("'", "''"));
			sb.Append('\'');
			return sb.ToString();
		}

		/// <summary>
		/// A number as a plain literal: 1234.5. A string is parsed in cultureInfo, so "1.234,5"
		/// under de-DE gives 1234.5.
		/// </summary>
		public static string ValidateNumericValue(object value, CultureInfo cultureInfo)
		{
			if (cultureInfo == null)
				cultureInfo = CultureInfo.CurrentCulture;

			string text = value as string;
			if (text != null)
			{
				decimal dec;
				double dbl;
				if (Decimal.TryParse(text, NumberStyles.Number, cultureInfo, out dec))
					return dec.ToString(CultureInfo.InvariantCulture);
				if (Double.TryParse(text, NumberStyles.Float, cultureInfo, out dbl) && !Double.IsInfinity(dbl))
					return dbl.ToString("R", CultureInfo.InvariantCulture);
				throw new InvalidValueException(value, "numeric");
			}

			switch (Type.GetTypeCode(value == null ? null : value.GetType()))
			{
				case TypeCode.SByte:
				case TypeCode.Byte:
				case TypeCode.Int16:
				case TypeCode.UInt16:
				case TypeCode.Int32:
				case TypeCode.UInt32:
				case TypeCode.Int64:
				case TypeCode.UInt64:
				case TypeCode.Decimal:
					return ((IFormattable)value).ToString(null, CultureInfo.InvariantCulture);
				case TypeCode.Single:
				case TypeCode.Double:
					double d = System.Convert.ToDouble(value);
					if (Double.IsNaN(d) || Double.IsInfinity(d))
						break;
					return ((IFormattable)value).ToString("R", CultureInfo.InvariantCulture);
			}
			throw new InvalidValueException(value, "numeric");
		}

		/// <summary>
		/// A quoted date literal: '2024-05-01 13:45:00.000'. A string is parsed in cultureInfo.
		/// </summary>
		public static string ValidateDateTimeValue(object value, CultureInfo cultureInfo)
		{
			if (cultureInfo == null)
				cultureInfo = CultureInfo.CurrentCulture;

			DateTime date;
			if (value is DateTime)
				date = (DateTime)value;
			else if (!(value is string) || !DateTime.TryParse((string)value, cultureInfo, DateTimeStyles.None, out date))
				throw new InvalidValueException(value, "DATETIME");

			return "'" + date.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture) + "'";
		}

		/// <summary>
		/// A byte array as a hexadecimal literal: X'0AFF'.
		/// </summary>
		public static string ValidateBlobValue(object value)
		{
			byte[] bytes = value as byte[];
			if (bytes == null)
				throw new InvalidValueException(value, "binary");

			StringBuilder sb = new StringBuilder(bytes.Length * 2 + 3);
			sb.Append("X'");
			foreach (byte b in bytes)
				sb.Append(b.ToString("X2"));
			sb.Append('\'');
			return sb.ToString();
		}
	}
}
