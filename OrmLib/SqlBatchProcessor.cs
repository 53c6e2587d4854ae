using System;


using System.IO;
using System.Web;
using System.Data;
using System.Data.SqlClient;
using System.Threading;
using System.Globalization;
using System.ComponentModel;
using OrmLib;
              
namespace OrmLib
{
	/// <summary>
	/// Hands out rows claimed from TableName to several worker threads, queues their status updates
	/// in a file named after the table, and writes them to the database before the next batch is
	/// claimed.
	/// </summary>
	[EditorBrowsableAttribute(EditorBrowsableState.Never)]
	public class SqlBatchProcessor
	{
		/// <summary>
		/// GetNextRecord reloads only when more than this many seconds have passed since the last
		/// commit attempt.
		/// </summary>
		private const int MIN_SECONDS_BETWEEN_DB_CALLS = 8;
		private System.IO.FileInfo BatchUpdate;
		private Mutex FileProcessingLock = new Mutex();
		private DateTime LastDbRefresh;
		private DataTable dt;
		private string SqlSelect;
		int CurrentRowNum = 0;
		private string TableName;
		private string Dsn;
		private string BatchStatusColumnName;
		private int NumRowsToProcess;
		private int MaxMinutesToProcess;
		private int NumThreadsFinished = 0;


		public SqlBatchProcessor
			(
			string dsn,
			string tableName,
			string batchStatusColumnName,
			int numRowsToProcess,
			int maxMinutesToProcess
			)
		{
			Dsn = dsn;
			TableName = tableName;
			BatchStatusColumnName = batchStatusColumnName;
			NumRowsToProcess = numRowsToProcess;
			MaxMinutesToProcess = maxMinutesToProcess;
			// Queued updates from an earlier run are committed before new rows are claimed.
			// Otherwise finished rows would still read PROCESSING, and after MaxMinutesToProcess
			// they would be reset and claimed again.
			if (!CommitLastBatchToDb())
				throw new InvalidOperationException("The queued updates in " + BatchUpdate.FullName + " could not be committed.");

			dt = PopulateDataTable();
		}

		// commit all the update queries generated from the last batch to the Db
		private bool CommitLastBatchToDb()
		{
			bool success = true;
			// This is stamped even when no file exists or the commit fails, so the throttle counts
			// from the attempt.
			LastDbRefresh = DateTime.Now;
			BatchUpdate = new FileInfo(
				System.Configuration.ConfigurationSettings.AppSettings["SqlBatchesDir"] + @"\" + TableName + ".batch"
				);
			bool bProcessLockAcquired = false;

			try
			{
				BatchUpdate.Refresh();
				if ( BatchUpdate.Exists )
				{
					FileProcessingLock.WaitOne(10000,false);
					bProcessLockAcquired = true;

					FileStream f = BatchUpdate.OpenRead();
					StreamReader sr = new StreamReader(f);
					string sql = sr.ReadToEnd();
					sr.Close();
					f.Close();

					ExecuteSql(sql);

					// The file is deleted only after ExecuteSql succeeds. If the commit fails, the
					// file stays and is run again on the next commit.
					BatchUpdate.Delete();
				}
			}
			catch(Exception err )
			{
				string s = err.Message;
				success = false;
			}
			finally
			{
				if ( bProcessLockAcquired )
					FileProcessingLock.ReleaseMutex();
			}
			return success;
		}

		// execute sql query on the db
		private void ExecuteSql(string sql)
		{
			// Every queued update runs in one transaction.
			sql = "BEGIN TRANSACTION\r\n" + sql + "\r\nCOMMIT TRANSACTION\r\n";
			SqlConnection c = new SqlConnection();
			try
			{
				c.ConnectionString = Dsn;
				c.Open();
				SqlCommand m = new SqlCommand(sql,c);
				m.ExecuteNonQuery();
			}
			catch( Exception err )
			{
				if (c!=null)
					c.Close();
				throw err;
			}
			if (c!=null)
				c.Close();
		}

		//save an update into the queue
		private void AddToBatch(string sqlUpdate)
		{
			// put a lock around the file read/write operations so they can't step on each other
			FileProcessingLock.WaitOne(10000,false);
			try
			{
				StreamWriter bw = BatchUpdate.AppendText();
				bw.WriteLine(sqlUpdate);
				bw.Flush();
				bw.Close();
			}
			finally
			{
				FileProcessingLock.ReleaseMutex();
			}
		}

		private DataTable PopulateDataTable()
		{
			DataTable dt = new DataTable();
			dt.Locale = CultureInfo.CurrentCulture;
			SqlConnection c = new SqlConnection();
			try
			{
				SqlSelect = GenerateBatchSelect();
				c.ConnectionString = Dsn;
				SqlCommand m = new SqlCommand(SqlSelect,c);
				SqlDataAdapter  a = new SqlDataAdapter(m);

				// clear the table before having the adapter fill it, otherwise the
				// data will just be appended 
				dt = new DataTable();

				a.Fill(dt);
				CurrentRowNum=0;
				NumThreadsFinished = 0;
			}
			catch( Exception err )
			{
				if (c!=null)
					c.Close();
				throw err;
			}
			if (c!=null)
				c.Close();
			return dt;
		}

		private string GenerateBatchSelect ()
		{
			string sql="";
			sql +="BEGIN TRANSACTION\r\n\r\n";

			// reset any account processing that has been hung for too long
			sql +="UPDATE\t"+TableName+"\r\n";
			sql +="SET\t"+BatchStatusColumnName+" = NULL\r\n";
			// Rows left in a PROCESSING state for longer than MaxMinutesToProcess are set back to
			// NULL so they can be claimed again.
			sql +="WHERE\tdtStamp < dateadd( n, -" + this.MaxMinutesToProcess.ToString() + ", getDate()) AND\r\n";
			sql +=BatchStatusColumnName +"\tLIKE 'PROCESSING%' \r\n";

			// SET ROWCOUNT caps the claiming UPDATE and the SELECT at NumRowsToProcess rows. It is
			// reset to 0 afterwards so later statements on the connection are not capped.
			sql +="SET ROWCOUNT "+NumRowsToProcess.ToString()+"\r\n";
			sql +="UPDATE\t"+TableName+"\r\n";
			sql +="SET\t"+BatchStatusColumnName + " = '{0}'\r\n";
			sql +="WHERE\t"+BatchStatusColumnName + " IS NULL AND DateToProcess <= getDate()\r\n";

			sql +="SELECT\t*\r\n";
			sql +="FROM\t"+TableName+"\r\n";
			sql +="WHERE\t"+BatchStatusColumnName + " = '{0}'\r\n";
			sql +="SET ROWCOUNT 0\r\n";
			sql +="COMMIT TRANSACTION\r\n";

			// {0} becomes "PROCESSING " plus a 32-digit GUID that is new on every call, so the
			// SELECT returns only the rows this call claimed. The tag still matches the LIKE
			// 'PROCESSING%' reset.
			sql = String.Format( sql,"PROCESSING " + Guid.NewGuid().ToString("N") );

			return sql;
		}

		public void SetThreadFinished ()
		{
			lock (this)
			{
				this.NumThreadsFinished++;
			}
		}

		// records are stored in a batch, returns the next record from the batch (shared by multiple processing threads)
		public DataRow GetNextRecord()
		{
			DataRow x = null;

			//only refresh if all threads are finished, we're out of rows
			//and we haven't refreshed for a few seconds already
			lock(this)
			{
				// A reload needs every handed-out row to be reported finished and no rows left.
				// This call returns null even when it reloads, and the next call starts on the new
				// rows.
				if ( NumThreadsFinished >= dt.Rows.Count && CurrentRowNum >= dt.Rows.Count)
				{
					TimeSpan t = DateTime.Now-LastDbRefresh;
					if ( t.TotalSeconds>MIN_SECONDS_BETWEEN_DB_CALLS && CommitLastBatchToDb() )
						dt = PopulateDataTable();
					return null;		//we've looped through once and we didn't refresh, so we quit
				}

				// If rows are used up but threads are still working, x stays null.
				if ( dt.Rows.Count > this.CurrentRowNum ) 
				{
					x = dt.Rows[CurrentRowNum];
					CurrentRowNum++;
				}
			} //end lock

			return x;
		}
			
		public void UpdateRecord(DataRow r)
		{
			string sql = GenerateUpdateSql ( r );
			AddToBatch( sql );
		}

		private string GenerateUpdateSql (DataRow r)
		{
			string sql="";
			sql +="UPDATE\t"+ TableName+"\r\n";
			// The row must hold a string status, a DateTime DateProcessed and an int ID. A DBNull
			// in any of them fails the cast.
			sql+="SET\t"+BatchStatusColumnName+" = '"+((string)r[BatchStatusColumnName]).Replace("'", "''")+"',\r\n";
			sql+="\tDateProcessed = '"+FormatDateString((DateTime)r["DateProcessed"])+"'\r\n";
			sql+="WHERE\t ID= "+((int)r["ID"]).ToString()+"\r\n";
			return sql;
		}

		private string FormatDateString ( DateTime d )
		{
			// ISO 8601 text, read alike whatever the culture here or the server's date settings.
			return d.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture);
		}
	}
}
