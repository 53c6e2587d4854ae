namespace OrmLib
{
	using System;

	///<summary>A job that can be done at any given time.</summary>
	[System.ComponentModel.EditorBrowsableAttribute( System.ComponentModel.EditorBrowsableState.Never )]
	public abstract class Job
	{
		///<summary>Identifier of the Job</summary>
		public Guid JobId = Guid.NewGuid();

		///<summary>DoJob is the entry point of the job, it will typically be called by a scheduled executor.</summary>
		public abstract bool DoJob();
	}
}
