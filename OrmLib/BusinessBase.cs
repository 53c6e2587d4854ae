namespace OrmLib
{
	using System;
	using System.Data;

	///<summary>Base of the business objects: the DataRow behind the object.</summary>
	[Serializable]
	public abstract class BusinessBase
	{
		protected DataRow dataRow;
	}
}
