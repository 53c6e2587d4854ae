namespace OrmLib
{
	using System;
    using System.Globalization;
	using System.Web;
	using System.Text;

	///<summary>The purpose of the formatter is to enforce consistency between web sites, components or the data access layer, and an application tier. It is best to put all consistent formatting options in one place.</summary>
	[System.ComponentModel.EditorBrowsableAttribute( System.ComponentModel.EditorBrowsableState.Never )]
	public class Formatter
	{
		///<summary>This class is completely static and should not be instantiated.</summary>
		private Formatter()
		{
		}

		///<summary>USD Currency Format</summary>
		public static string FormatCurrency(decimal amount)
		{
			NumberFormatInfo nfi= new NumberFormatInfo();
			nfi.CurrencySymbol = "$";

			    // GetFormat with its own type returns nfi itself. The format therefore comes from
			    // a new, culture-independent NumberFormatInfo with the dollar sign, not from the thread culture.
			    return amount.ToString("c", (IFormatProvider)nfi.GetFormat(nfi.GetType()));
		}

		///<summary>USD Currency Format trims off the leading $ </summary>
		public static string FormatCurrencyNoDollar(decimal amount)
		{
			// A negative amount is written as ($1.00), so the sign is not the first character.
			return FormatCurrency(amount).Replace("$", "");
		}

		///<summary>Converts a string date to one readable by the rest of the OrmLib</summary>
		///<param name="d">The DateTime instance to format </param>
		///<returns>The consistently formatted version of the date as MM/DD/YYYY</returns>
		public static string FormatShortDate(DateTime d)
		{
			// The date pattern comes from the current thread culture.
			return d.ToShortDateString();
		}

		///<summary>Converts a string date to one readable by the rest of the OrmLib</summary>
		///<param name="d">The DateTime instance to format </param>
		///<returns>The consistently formatted version of the date as MM/DD/YYYY HH-MM-SS</returns>
		public static string FormatShortDateTime(DateTime d)
		{
			return d.ToShortDateString() + " " + d.ToLongTimeString();
		}

		///<summary>Creates a string with the hex values of the passed in byte array</summary>
		public static  string ToHex(byte[] bytes)
		{
			StringBuilder s = new StringBuilder (bytes.Length * 2);
			foreach (byte b in bytes)
				s.Append(Uri.HexEscape((char)b).Substring(1, 2));
			return s.ToString();
		}
	}
}
