/*
 * Provides the base for typed collections of items, with Match as the shared test that compares an
 * item's value with a search value. Match first turns SqlTypes and DBNull into plain values or
 * null. It then tests text without regard to case, or orders other values through IComparable. The
 * attribute records the element type of such a collection.
 */
namespace OrmLib
{
	using System;
	using System.Collections;
	using System.Data.SqlTypes;

	///<summary>Names the element type of a typed collection.</summary>
	[AttributeUsage(AttributeTargets.Class)]
	public class TypedCollectionAttribute : Attribute
	{
		public Type Type;
		public TypedCollectionAttribute(Type type) { Type = type; }
	}

	///<summary>Base of the typed collections; Match serves their FindBy and FilterBy.</summary>
	[Serializable]
	public abstract class CollectionTemplate : CollectionBase
	{
		public object Parent;
		public DataManagerBase DataManager;

		protected CollectionTemplate(Type itemType) { }

		///<summary>Compares the item's value with the search value; SqlTypes compare by their Value, text without case.</summary>
		protected bool Match(CompareType compare, object value, object search)
		{
			value = Plain(value);
			search = Plain(search);
			// When either side is null, only Exact (both null) and Not (exactly one null) can
			// succeed; every other comparison gives false.
			if (value == null || search == null)
				return compare == CompareType.Not ? value != search : compare == CompareType.Exact && value == search;
			string text = value.ToString(), find = search.ToString();
			switch (compare)
			{
				case CompareType.StartsWith: return text.StartsWith(find, StringComparison.OrdinalIgnoreCase);
				case CompareType.EndsWith: return text.EndsWith(find, StringComparison.OrdinalIgnoreCase);
				case CompareType.Contains: return text.IndexOf(find, StringComparison.OrdinalIgnoreCase) >= 0;
				case CompareType.NotContain: return text.IndexOf(find, StringComparison.OrdinalIgnoreCase) < 0;
			}
			// A non-string item is ordered against the search value converted to the item's
			// runtime type. For an int 10 and the search "9", ChangeType gives 9 and CompareTo is
			// positive, so Greater holds, whereas comparing as text would put "10" first. An item
			// that is not IComparable, or a search value that cannot be converted, throws.
			int order = value is string ? string.Compare(text, find, StringComparison.OrdinalIgnoreCase)
				: ((IComparable)value).CompareTo(Convert.ChangeType(search, value.GetType()));
			switch (compare)
			{
				case CompareType.Greater: return order > 0;
				case CompareType.Lesser: return order < 0;
				case CompareType.GreaterOrEqual: return order >= 0;
				case CompareType.LesserOrEqual: return order <= 0;
				case CompareType.Not: return order != 0;
				// Exact, and any value not named above, tests for equality.
				default: return order == 0;
			}
		}

		static object Plain(object value)
		{
			// The Value property is read by reflection, so a SqlInt32 of 5 becomes the int 5 and
			// compares like one, while a null SqlType becomes null.
			if (value is INullable)
				return ((INullable)value).IsNull ? null : value.GetType().GetProperty("Value").GetValue(value, null);
			return value is DBNull ? null : value;
		}
	}
}
