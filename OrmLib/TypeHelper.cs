/*
 * Static helpers that turn .NET values and types into pieces of SQL Server text: literal values,
 * column type names, quote marks, comparison operators, NOT keywords and LIKE wildcards chosen
 * from a MatchType. The private constructor leaves only the static members usable.
 * CastTypeToString and QuoteChar first replace a System.Data.SqlTypes wrapper with its Value
 * property's type, so SqlInt32 and Int32 are handled alike, while GetSqlTypeString maps the
 * wrappers by their own full names.
 */
using System;

using System.Data;
using System.Data.SqlTypes;
using System.IO;
using System.Reflection;
using System.Globalization;

namespace OrmLib
{
	public class TypeHelper
	{
		private TypeHelper()
		{
			// no instantiating this class
		}

		//constructs an object that has a no parameter constructor
		public static object ConstructNoParams(Type t)
		{
			// Throws when t has no public parameterless constructor, because GetConstructor then
			// returns null.
			return t.GetConstructor(new Type[0]).Invoke((new object[0]));
		}

		internal static object EscapeQuotes(object data)
		{
			// Doubling each single quote lets the text sit inside a '...' literal, so O'Brien
			// becomes O''Brien; values that are not strings are returned unchanged.
			if(data is string)
				return ((string) data).Replace("'", "''");
			else
				return data;
		}

		internal static string CastTypeToString(object val)
		{
			if (val == null)
				return "NULL";
			Type type = val.GetType();

			// The INullable test turns SqlTypes nulls such as SqlInt32.Null into NULL, just as
			// DBNull is.
			if(type.GetInterface("INullable") != null && ((INullable)val).IsNull || (val == null || val == System.DBNull.Value || type == typeof(System.DBNull)))
				return "NULL";
			// For example, a SqlDecimal holding 1.5 becomes the decimal 1.5 and is then written by
			// the Decimal case.
			if (type.Namespace == "System.Data.SqlTypes" && type.GetProperty("Value") != null)
			{
				val = type.GetProperty("Value").GetValue(val, null);
				type = type.GetProperty("Value").PropertyType;
			}
			switch (type.Name)
			{
				case "Boolean":
					// Booleans are written as 1 or 0 for bit columns.
					return ((bool)val ? "1" : "0");
				case "Byte":
					return ((byte)val).ToString();
				case "Byte[]":
					// Binary data becomes a hex literal prefixed with 0x.
					return "0x"+Formatter.ToHex(((byte[]) val));
				// Invariant culture keeps the decimal point a dot, so 1.5 is written as 1.5 even
				// where the current culture would write 1,5.
				case "Decimal":
					return ((decimal)val).ToString(CultureInfo.InvariantCulture.NumberFormat);
				case "Double":
					return ((double)val).ToString(CultureInfo.InvariantCulture.NumberFormat);
				case "Single":
					return ((float)val).ToString(CultureInfo.InvariantCulture.NumberFormat);
				case "DateTime":
					// Written through CONVERT with style 121 and an invariant-culture pattern, so
					// the text does not depend on the local culture.
					return string.Format(CultureInfo.InvariantCulture, "CONVERT(DATETIME,'{0:yyyy-MM-dd HH:mm:ss:fff}',121)", (DateTime) val);
				default:
					// Every other type, such as integers, Guid or string, uses ToString with its
					// quotes doubled; no surrounding quotes are added here.
					return val.ToString().Replace("'", "''");
			}
		}

		internal string Quote(object input)
		{
			// The input is placed inside an N'...' Unicode literal without doubling any quotes it
			// holds.
			return string.Format("N'{0}'",input);
		}

		internal static string GetSqlTypeString(Type dataType)
		{
			// The match is on the full type name, so types not listed, such as Double or byte[],
			// fall through to sql_variant.
			switch (dataType.FullName)
			{
				case "System.Int32":
					return "int";
				case "System.Int64":
					return "bigint";
				case "System.Int16":
					return "smallint";
				case "System.Byte":
					return "tinyint";
				case "System.Boolean":
					return "bit";
				case "System.Decimal":
					return "decimal";
				case "System.DateTime":
					return "datetime";
				case "System.Guid":
					return "varchar(36)";
				case "System.String":
					return "varchar(7000)";
				case "System.Data.SqlTypes.SqlBinary":
					return "binary";
				case "System.Data.SqlTypes.SqlInt64":
					return "bigint";
				case "System.Data.SqlTypes.SqlString":
					return "varchar(7000)";
				case "System.Data.SqlTypes.SqlDateTime":
					return "datetime";
				case "System.Data.SqlTypes.SqlDecimal":
					return "decimal";
				case "System.Data.SqlTypes.SqlDouble":
					return "float";
				case "System.Data.SqlTypes.SqlInt32":
					return "int";
				case "System.Data.SqlTypes.SqlMoney":
					return "money";
				case "System.Data.SqlTypes.SqlSingle":
					return "real";
				case "System.Data.SqlTypes.SqlInt16":
					return "smallint";
				case "System.Data.SqlTypes.SqlByte":
					return "tinyint";
				case "System.Data.SqlTypes.SqlGuid":
					return "uniqueidentifier";
				default:
					return "sql_variant";
			}
		}

		#region Wildcard and query functions
		// returns where the wildcard should go if allowing wildcard searches
		internal static string GetStartWildCard(MatchType matchType)
		{
			// Partial gets % at both ends, EndsWith only at the start and StartsWith only at the
			// end, so StartsWith with ab gives ab%.
			switch (matchType)
			{
				case MatchType.Exact:
					return "";
				case MatchType.Partial:
					return "%";
				case MatchType.EndsWith:
					return "%";
				case MatchType.StartsWith:
					return "";
				default:
					return "";
			}
		}
		internal static string GetEndWildCard(MatchType matchType)
		{
			switch (matchType)
			{
				case MatchType.Exact:
					return "";
				case MatchType.Partial:
					return "%";
				case MatchType.EndsWith:
					return "";
				case MatchType.StartsWith:
					return "%";
				default:
					return "";
			}
		}

		internal static string GetNotStatement (MatchType matchType)
		{
			// Only IsNotNull, Not, NotIn and NotLike return NOT; every other match type gets an
			// empty string.
			switch(matchType)
			{
				case MatchType.IsNotNull:
					return "NOT";
				case MatchType.Not:
					return "NOT";
				case MatchType.NotIn:
					return "NOT";
				case MatchType.NotLike:
					return "NOT";
				default:
					return "";
			}
		}
		#endregion

		//returns the appropriate quote character for a column of the specified type
		internal static string QuoteChar(Type t, bool startPosition)
		{
			// if the type is a sqldata type, use the underlying value's type whilst quoting
			if (t.Namespace == "System.Data.SqlTypes" && t.GetProperty("Value") != null)
				t = t.GetProperty("Value").PropertyType;
			// Numbers, Booleans, binary data and DateTime are left unquoted; strings, Guids and
			// any other type open with N' and close with ', so ab becomes N'ab'.
			switch (t.Name)
			{
				case "Boolean":
					return "";
				case "Byte":
					return "";
				case "Byte[]":
					return "";
				case "Decimal":
					return "";
				case "Double":
					return "";
				case "Int16":
					return "";
				case "Int32":
					return "";
				case "Int64":
					return "";
				case "Single":
					return "";
				case "DateTime":
					return "";
				case "String":
					if (startPosition)
						return "N'";
					else
						return "'";
				case "Guid":
					if (startPosition)
						return "N'";
					else
						return "'";
				default:
					if (startPosition)
						return "N'";
					else
						return "'";
			}
		}

		public static string GetOperator(MatchType matchType)
		{
			// IsNull and IsNotNull are not listed, so they fall to the default "=".
			switch (matchType)
			{
				case MatchType.Exact:
					return "=";
				case MatchType.Not:
					return "<>";
				case MatchType.Partial:
					return "LIKE";
				case MatchType.StartsWith:
					return "LIKE";
				case MatchType.EndsWith:
					return "LIKE";
				case MatchType.Greater:
					return ">";
				case MatchType.Lesser:
					return "<";
				case MatchType.In:
					return "IN";
				case MatchType.LesserOrEqual:
					return "<=";
				case MatchType.GreaterOrEqual:
					return ">=";
				case MatchType.Like:
					return "LIKE";
				case MatchType.NotIn:
					return "NOT IN";
				case MatchType.NotLike:
					return "NOT LIKE";
				default:
					return "=";
			}
		}
	}
}
