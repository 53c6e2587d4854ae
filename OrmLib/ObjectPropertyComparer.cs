/*
 * Orders objects by the value of a named property, read through reflection. A null value sorts
 * below any non-null value.
 */
namespace OrmLib
{
	using System;

	[System.ComponentModel.EditorBrowsableAttribute( System.ComponentModel.EditorBrowsableState.Never )]
	public class ObjectPropertyComparer : System.Collections.IComparer
	{
		string PropertyName;

		public ObjectPropertyComparer(string propertyName)
		{
			PropertyName = propertyName;
		}

		#region IComparer Members
		public int Compare(object x, object y)
		{
			// Each object's own type is searched, so x and y may be different classes if both have
			// the property.
			Type xType = x.GetType();
			Type yType = y.GetType();

			System.Reflection.PropertyInfo xProp = xType.GetProperty(PropertyName);
			System.Reflection.PropertyInfo yProp = yType.GetProperty(PropertyName);

			object xValue = xProp.GetValue(x, null);
			object yValue = yProp.GetValue(y, null);

			if (xValue!=null && yValue==null)
			{
				return 1;
			}
			if (xValue==null && yValue!=null)
			{
				return -1;
			}
			if (xValue==null && yValue==null)
			{
				return 0;
			}
			// Two non-null values are compared through IComparable on x's value. For example, 3
			// against 5 gives a negative result.
			return ((System.IComparable)xValue).CompareTo(yValue);
		}

		#endregion
	}
}
