namespace OrmLib
{
	/// <summary>
	/// Specifies how WHERE clause should compare with object value
	/// </summary>
	/// <remarks>
	/// Changes apply to all searches, unless override used for specific search
	/// </remarks>
	#region enum CompareType
	public enum CompareType
	{
		/// <summary>
		/// Values number from 0 in declaration order, so inserting a member shifts every later
		/// value.
		/// </summary>
		Exact,
		StartsWith,
		EndsWith,
		Contains,
		NotContain,
		Greater,
		Lesser,
		GreaterOrEqual,
		LesserOrEqual,
		Not,
		Equal = Exact, EqualTo = Exact
	}
	#endregion 

	/// <summary>
	/// Used in search query functions, specifies how the 
	/// value passed should match the table values
	/// </summary>
	public enum MatchType
	{
		Exact,
		Not,
		Partial,
		StartsWith,
		EndsWith,
		Greater,
		Lesser,
		/// <summary>
		/// GetOperator has no case for IsNull or IsNotNull and returns "=". GetNotStatement gives
		/// NOT for IsNotNull.
		/// </summary>
		IsNull,
		IsNotNull,
		In,
		GreaterOrEqual,
		LesserOrEqual,
		Like,
		NotIn,
		NotLike
	}

	//used in the rendering of the search header to determine the sort order
	public enum SortDirection 
	{
		Ascending,
		Descending,
		Ascend = Ascending, Descend = Descending
	}

}
