/*
 * Turns an in-memory DataSet into T-SQL scripts for SQL Server and runs them through
 * sp_executesql. For reads, CreateSql fills one table variable with the root table's keys filtered
 * by QueryCriteria. It then walks each fetch path to collect related keys, and ends with one
 * ordered SELECT per table in OrderedTables; FillDataSet maps those result sets back to table
 * names and merges them into the shared DataSet. For writes, CommitDataSet builds one script of
 * inserts, updates and deletes, runs it in a transaction and writes the returned identity values
 * back into the inserted rows. OrderedTables, _uniqueTableNames and the two string builders are
 * shared instance state, so a script must be built and run before the next one starts.
 */
using System;
using System.Collections;
using System.Globalization;
using System.Data;
using System.Text;
using System.Text.RegularExpressions;
using System.Data.SqlClient;
using System.ComponentModel;

namespace OrmLib
{
	/// <summary>
	/// Holds the working DataSet and the means of reaching the database: an outer transaction, a
	/// connection or a connection string. Each constructor turns EnforceConstraints off, so rows
	/// can be merged or added in any order without parent-first checks failing.
	/// </summary>
	[Serializable] public class DataManagerBase
	{
		/// <summary>
		/// Dsn stays null here, so Dsn, Connection or Transaction must be set before any command is
		/// created.
		/// </summary>
		public DataManagerBase() 
		{
			_dsn = null;
			// Both builders start with 4096 characters of capacity. DataSetToSql replaces them
			// with fresh builders on each commit, so nothing carries over between scripts.
			_sqlBuilder = new StringBuilder(4096);
			_postSql = new StringBuilder(4096);
			Constraints = new ArrayList();
			_dataSet = new DataSet();
			_dataSet.Locale = CultureInfo.CurrentCulture; 
			_dataSet.EnforceConstraints = false;
		}

		/// <summary>
		/// With only a connection string, GetSqlCommand builds a new connection for each command,
		/// and ReleaseSqlCommand closes it again. A null dataSet is replaced with an empty one.
		/// </summary>
		public DataManagerBase(string dsn, DataSet dataSet) 
		{
			_dsn = dsn;
			_sqlBuilder = new StringBuilder(4096);
			_postSql = new StringBuilder(4096);
			Constraints = new ArrayList();
			_dataSet = dataSet;
			if (_dataSet == null) 
				_dataSet = new DataSet();
			_dataSet.Locale = CultureInfo.CurrentCulture; 
			_dataSet.EnforceConstraints = false;
		}

		/// <summary>
		/// The given connection is reused for every command. If it is already open,
		/// ReleaseSqlCommand leaves it open; otherwise each command opens and closes it.
		/// </summary>
		public DataManagerBase(SqlConnection connection, DataSet dataSet) 
		{
			_sqlConnection = connection;
			_sqlBuilder = new StringBuilder(4096);
			_postSql = new StringBuilder(4096);
			Constraints = new ArrayList();
			_dataSet = dataSet;
			if (_dataSet == null) 
				_dataSet = new DataSet();
			_dataSet.Locale = CultureInfo.CurrentCulture; 
			_dataSet.EnforceConstraints = false;
		}

		/// <summary>
		/// With an outer transaction, every command joins it, and ReleaseSqlCommand neither commits
		/// nor rolls it back, so the caller decides the outcome.
		/// </summary>
		public DataManagerBase(SqlTransaction transaction, DataSet dataSet) 
		{
			_sqlTransaction = transaction;
			_sqlBuilder = new StringBuilder(4096);
			_postSql = new StringBuilder(4096);
			Constraints = new ArrayList();
			_dataSet = dataSet;
			if (_dataSet == null) 
				_dataSet = new DataSet();
			_dataSet.Locale = CultureInfo.CurrentCulture; 
			_dataSet.EnforceConstraints = false;
		}

		#region " Public properties "
		public string Dsn 
		{
			set { _dsn = value; }
			get { return _dsn; }
		}

		/// <summary>
		/// Defaults to 30 seconds. GetSqlCommand copies it onto every command it creates;
		/// ExecuteSql can override it for one call.
		/// </summary>
		public int CommandTimeout 
		{
			set { _commandTimeout = value; }
			get { return _commandTimeout; }
		}
		public System.Data.SqlClient.SqlConnection Connection 
		{
			set { _sqlConnection = value; }
			get { return _sqlConnection; }
		}

		public System.Data.SqlClient.SqlTransaction Transaction 
		{
			set { _sqlTransaction = value; }
			get { return _sqlTransaction; }
		}

		/// <summary>
		/// Its rendered text becomes the WHERE clause of the root key query in CreateSqlForRoot,
		/// and of the tagging UPDATE in CreateBatchUpdateSQL.
		/// </summary>
		public CriteriaGroup QueryCriteria
		{
			get { return _queryCriteria; }
			set	{ _queryCriteria = value;}
		}

		/// <summary>
		/// Set by CreateSql to the full script it built, so the last generated query can be
		/// inspected after a fetch.
		/// </summary>
		public string LastQueryText 
		{
			get { return _lastQueryText; }
		}

		/// <summary>
		/// Set by CommitAll and CommitAllDebug. It is null when a Committing handler cancelled the
		/// commit.
		/// </summary>
		public string LastCommitText
		{
			get{ return _lastCommitText;}
		}

		/// <summary>
		/// Setting this replaces the working set without changing its Locale or EnforceConstraints,
		/// unlike the constructors.
		/// </summary>
		public DataSet DataSet
		{
			get { return _dataSet; }
			set { _dataSet = value;}
		}
		#endregion


		#region " Public Methods "

		/// <summary>
		/// No table list is passed, so the result sets keep the adapter's default names "Table",
		/// "Table1" and so on. CommitDataSet relies on this to read back the identity SELECTs of
		/// its script without any mapping.
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never)] 
		public DataSet FillDataSet(string sql, bool transaction) 
		{
			DataSet ds = new DataSet();
			FillDataSet(sql, "", ds, transaction);
			return ds;
		}


		/// <summary>
		/// Maps result sets to the names in OrderedTables, fills the caller's set and merges it
		/// into the working DataSet. With preserveChanges false, incoming values overwrite current
		/// ones, and missing tables or columns are added. OrderedTables is then cleared, so the
		/// next CreateSql starts from an empty list.
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never)] 
		public void FillDataSet(string sql, DataSet dataSet, bool transaction) 
		{
			// For example, OrderedTables holding Order then Line gives "Order,Line". The order
			// must match the order of the SELECTs that CreateSQLForSelectAndCleanup emitted.
			string tables = string.Join(",",(string[])OrderedTables.ToArray(typeof(string)));
			FillDataSet(sql, tables, dataSet, transaction);
			
			_dataSet.Merge(dataSet, false, MissingSchemaAction.Add);
			OrderedTables.Clear();
		}

		[EditorBrowsable( EditorBrowsableState.Never)] 
		protected internal void FillDataSet(string sql, string tables, DataSet dataSet, bool transaction) 
		{
			// Only the trimmed copy is tested. Whitespace-only text returns before any connection
			// is opened, while the untrimmed text is what gets sent.
			string sqlHelper = sql;
			sqlHelper = sqlHelper.Trim(new char[]{'\n','\r','\t',' '});
			if (sqlHelper.Length == 0)
				return;
			SqlCommand cmd = this.GetSqlCommand(transaction);
			try 
			{
				// The whole script goes to the server as the @stmt argument of sp_executesql. It
				// runs as a single batch, so its DECLAREd table variables and key variables stay
				// in scope across all of its statements.
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.CommandText = "sp_executesql";
				           
				SqlParameter param = cmd.Parameters.Add("@stmt", System.Data.SqlDbType.NText);
				param.Direction = ParameterDirection.Input;
				param.Value = sql;
				   
				SqlDataAdapter da = new SqlDataAdapter(cmd);
				
				//if tables is a comma delimited list, set the mapping accordingly
				if (tables.Length > 0) 
				{
					// Result set 0 is mapped from "Table" and result set i from "Table" + i. With
					// "Order,Line", Table maps to Order and Table1 maps to Line.
					string[] splitTables = tables.Split(new char[]{','});
					for(int i=0; i<splitTables.Length; i++)
					{
						string tableMap = "Table";
						if (i != 0) tableMap += i.ToString();
						da.TableMappings.Add(tableMap, splitTables[i]);
					}
				}

				dataSet.Locale = CultureInfo.CurrentCulture;
				dataSet.EnforceConstraints = false;
				// Fill adds or refreshes rows in the target set; with EnforceConstraints off,
				// child rows may arrive before their parents.
				da.Fill(dataSet);
				// On success, this commits a transaction begun by GetSqlCommand and closes a
				// connection it opened. The catch path rolls back instead and rethrows the
				// original exception.
				this.ReleaseSqlCommand(cmd, true);
			} 
			catch(Exception) 
			{
				this.ReleaseSqlCommand(cmd, false);
				throw;
			}
		}

		/// <summary>
		/// Commits every pending change in the working DataSet and keeps the generated script in
		/// LastCommitText.
		/// </summary>
		public string CommitAll() 
		{
			_lastCommitText = CommitDataSet(false, _dataSet);
			return _lastCommitText;
		}

		/// <summary>
		/// Builds the same script but does not run it. Changes stay pending so a later CommitAll
		/// can still send them, although Committed is still raised.
		/// </summary>
		public string CommitAllDebug() 
		{
			_lastCommitText = CommitDataSet(true, _dataSet);
			return _lastCommitText;
		}

		/// <summary>
		/// Raises Committing, builds the script with DataSetToSql, runs it unless printOnly is set,
		/// copies new identity values into the rows, accepts changes and raises Committed. It
		/// returns the script text, or null when cancelled.
		/// </summary>
		public string CommitDataSet(bool printOnly, DataSet dataSet) 
		{
			CancelEventArgs cancelArgs = new CancelEventArgs();
			// A handler that sets Cancel stops the commit before any SQL is built. The method then
			// returns null without raising Committed.
			OnCommiting(cancelArgs);
			if(!cancelArgs.Cancel)
			{
				DataSet ds = null;
				string sql = DataSetToSql(dataSet);

				if (!printOnly)
				{
					// Runs in a transaction. Each result set comes from the one-row, one-column
					// SELECT that AppendInsertStatement emits for an inserted row with an
					// auto-increment key.
					ds = FillDataSet(sql, true);
				}
				if (ds != null)
				{
					string columnName, tableName, primaryKey;
					object id;
					bool tempReadOnly;
					foreach (DataTable dt in ds.Tables)
					{
						//get the column name and extract the original table name and id
						columnName = dt.Columns[0].ColumnName;
						// Column aliases have the form Table_HashCode. For example,
						// "Order_Item_58225482" splits at the last underscore into table
						// "Order_Item" and key text "58225482", so underscores inside a table name
						// survive.
						tableName = columnName.Substring(0, columnName.LastIndexOf("_"));
						primaryKey = columnName.Substring(columnName.LastIndexOf("_") + 1);

						//get the id
						id = dt.Rows[0][0];

						//look for the record in the dataset
						tempReadOnly = dataSet.Tables[tableName].PrimaryKey[0].ReadOnly;
						if(tempReadOnly) dataSet.Tables[tableName].PrimaryKey[0].ReadOnly = false;
						foreach (DataRow dr in dataSet.Tables[tableName].Rows)
						{
							// The hash code embedded in the alias was taken from this same DataRow
							// object while the script was built. The match therefore needs the
							// committed rows still to be the objects that were scripted.
							int hashCode = dr.GetHashCode();
							if (hashCode.ToString() == primaryKey)
							{
								// Replaces the temporary client-side key with the identity value
								// that SCOPE_IDENTITY produced.
								dr[dataSet.Tables[tableName].PrimaryKey[0]] = id;
							}
						}
						if(tempReadOnly) dataSet.Tables[tableName].PrimaryKey[0].ReadOnly = true;
					}
				}
				// AcceptChanges runs only after a real execution. Before it, the identity
				// write-back leaves those rows Added, and after it all rows become Unchanged.
				if (!printOnly)
					dataSet.AcceptChanges();  
				OnCommited();
				return sql;
			}
			else
			{
				return null;
			}
		}

		/// <summary>
		/// Returns every pending insert, edit and delete in the working DataSet to its last
		/// accepted state.
		/// </summary>
		public void DiscardChanges() 
		{
			_dataSet.RejectChanges();  
		}

		/// <summary>
		/// Works on a copy, so renaming never touches the caller's set. Names are applied by
		/// position: the first name goes to Tables[0], and so on. More names than tables makes the
		/// table indexer throw. The merge keeps local changes and ignores tables or columns that
		/// are not in the working schema.
		/// </summary>
		public void PopulateObjectsFromDataSet(DataSet ds, params string[] orderedTableList)
		{
			DataSet dsLocal = ds.Copy();
			//map the incoming table names to the dataset table names
			for(int ix=0; ix<orderedTableList.Length; ix++)
			{
				dsLocal.Tables[ix].TableName = orderedTableList[ix];
			}
			this._dataSet.Merge(dsLocal, true, MissingSchemaAction.Ignore);
		}

		/// <summary>
		/// Builds a root query plus a single fetch path. Unlike CreateSql, it does not clear
		/// _uniqueTableNames or set LastQueryText, and it does not validate that the path starts at
		/// table.
		/// </summary>
		[EditorBrowsableAttribute(EditorBrowsableState.Never)] 
		public string CreateSqlForLookup(string table, FetchPathRelation relation)
		{
			string sql = "";
			sql += this.CreateSqlForRoot(table);
			sql += this.CreateSQLForRelatives(table, new Hashtable(), relation);
			sql += this.CreateSQLForSelectAndCleanup();
			return sql;
		}

		/// <summary>
		/// Builds the full retrieval script: root keys, then each fetch path's related keys, then
		/// the ordered SELECTs. It also records the script in LastQueryText.
		/// </summary>
		[EditorBrowsableAttribute(EditorBrowsableState.Never)] 
		protected internal string CreateSql(string table, FetchPathRelation[] relations) 
		{
			// Clearing ensures that variable names chosen for an earlier script do not leak into
			// this one; GetValidTableName fills the map again.
			_uniqueTableNames.Clear();
			_lastQueryText = ""; 
			// Batch mode gets the root keys by tagging rows with a fresh "PROCCESSING: <guid>"
			// value through CreateBatchUpdateSQL. That path does not clear OrderedTables;
			// CreateSqlForRoot does.
			if(this.BatchRetrievalMode)
				_lastQueryText += this.CreateBatchUpdateSQL("PROCCESSING: " + Guid.NewGuid().ToString(), this.BatchRetrievalRows);
			else
				_lastQueryText += this.CreateSqlForRoot(table);

			// One map is shared by all paths, so a relation walked in the same direction by two
			// fetch paths emits its SQL only once.
			Hashtable relationsRetrieved = new Hashtable();
			// Throws before any path SQL is generated if a fetch path does not begin at the root
			// table.
			ValidateFetchPathRelations(table, relations);
			foreach(FetchPathRelation fpr in relations)
			{
				_lastQueryText += this.CreateSQLForRelatives(table, relationsRetrieved, fpr);
			}
			_lastQueryText += CreateSQLForSelectAndCleanup();
			return _lastQueryText;
		}

		/// <summary>
		/// Reads every row of a table or view into a fresh DataSet and returns a view over its
		/// first table. No transaction is begun, so the release in finally only closes a connection
		/// that GetSqlCommand opened.
		/// </summary>
		public DataView GetDataView(string viewOrTableName)
		{
			SqlCommand comm = this.GetSqlCommand(false);
			DataSet ds;
			try 
			{
				// SqlClient has no TableDirect, so the table is read by a SELECT.
				comm.CommandText = "SELECT * FROM [" + viewOrTableName.Replace("]", "]]") + "]";
				comm.CommandType = CommandType.Text;
				SqlDataAdapter adapter = new SqlDataAdapter(comm);
				ds = new DataSet();
				ds.Locale = CultureInfo.CurrentCulture;
				adapter.Fill(ds);
			}
			finally 
			{
				this.ReleaseSqlCommand(comm, true);
			}
			return ds.DefaultViewManager.CreateDataView(ds.Tables[0]);
		}
		#endregion

		#region " Sql Creation "
		//locals
		private const string CHECKERROR =
			"\nIF @@ERROR <> 0 BEGIN\n" + 
			"\tRETURN\n" + 
			"END\n";

		/// <summary>
		/// Takes the key values of the first row in ds's table and finds the row with the same key
		/// in the working DataSet. It returns null when ds's table has no rows or when no working
		/// row matches.
		/// </summary>
		[EditorBrowsableAttribute(EditorBrowsableState.Never)] 
		protected DataRow GetRow(DataSet ds, string table) 
		{
			if (ds.Tables[table].Rows.Count == 0) 
				return null;
             
			DataColumn[] dcs = ds.Tables[table].PrimaryKey;
            
			ArrayList al = new ArrayList();

			foreach(DataColumn dcol in dcs) 
			{
				// Values are collected in PrimaryKey order, which is the order Rows.Find expects.
				al.Add(ds.Tables[table].Rows[0][dcol]);
			}

			return _dataSet.Tables[table].Rows.Find((object[])al.ToArray(typeof(object)));
		}

		/// <summary>
		/// Builds a set of key strings from ds's rows, then returns the working rows whose key
		/// string is in that set, in the working table's row order. Two ds rows with the same key
		/// string make Hashtable.Add throw.
		/// </summary>
		[EditorBrowsableAttribute(EditorBrowsableState.Never)] 
		protected DataRow[] GetRows(DataSet ds, string table) 
		{
			Hashtable primaryKeyHash = new Hashtable();
			ArrayList al = new ArrayList();
			foreach (DataRow row in ds.Tables[table].Rows)
			{
				primaryKeyHash.Add(this.GetUniqueRowPrimaryKey(row), "");
			}

			foreach (DataRow row in _dataSet.Tables[table].Rows)
			{
				if(primaryKeyHash.ContainsKey(this.GetUniqueRowPrimaryKey(row)))
					al.Add(row);
			}
			return (DataRow[])al.ToArray(typeof(DataRow));
		}

		/// <summary>
		/// Builds a whole commit script: inserts in parent-first order, then updates, then deletes
		/// in child-first order. It then appends the deferred foreign-key updates collected in
		/// _postSql.
		/// </summary>
		internal string DataSetToSql(DataSet ds) 
		{
			_uniqueTableNames.Clear();
			_sqlBuilder = new StringBuilder();
			_postSql = new StringBuilder();
			Hashtable completedTables = new Hashtable();
			Hashtable deletedTables = new Hashtable();

			//inserts, parent tables first
			while (completedTables.Count < ds.Tables.Count) 
			{
				foreach (DataTable dt in ds.Tables) 
				{
					if (IsParentsCompleted(dt, completedTables) && !completedTables.ContainsKey(dt.TableName)) 
					{
						completedTables.Add(dt.TableName, dt.TableName);
						foreach (DataRow dr in dt.Rows) 
						{
							try 
							{
								// Closes any pending edit so RowState reflects it. An edit that
								// fails is swallowed, and the row is then judged by its state as
								// it stands.
								dr.EndEdit();
							}
							catch (Exception) 
							{
							}
							if (dr.RowState == DataRowState.Added) 
							{
								AppendInsertStatement(dr, dt.ParentRelations);
							}
						}
					}
				}
			}

			//updates
			foreach (DataTable dt in ds.Tables) 
			{
				foreach (DataRow dr in dt.Rows) 
				{
					// Only Modified rows are scripted. AppendUpdateStatement removes its own
					// header again when no writable column actually differs.
					if (dr.RowState == DataRowState.Modified) 
					{
						AppendUpdateStatement(dr);
					}
				}
			}

			//deletes, child tables first
			bool hasDeletedRows;
			// First collects every table that has at least one Deleted row.
			foreach (DataTable dt in ds.Tables) 
			{
				hasDeletedRows = false;
				foreach (DataRow dr in dt.Rows) 
				{
					if (dr.RowState == DataRowState.Deleted) 
					{
						hasDeletedRows = true;
					}
				}
				if (hasDeletedRows) 
				{
					deletedTables.Add(dt.TableName, dt.TableName);
				}
			}
			// A table's deletes are emitted only once none of its constrained child tables, other
			// than itself, are still pending. For example, with deletes in both Order and Line,
			// Line is emitted before Order.
			while (deletedTables.Count > 0) 
			{
				foreach (DataTable dt in ds.Tables) 
				{
					if (IsChildrenDeleted(dt, deletedTables)) 
					{
						deletedTables.Remove(dt.TableName);
						foreach (DataRow dr in dt.Rows) 
						{
							if (dr.RowState == DataRowState.Deleted) 
							{
								// A deleted row has no current version, so the key is read from
								// the Original version.
								AppendDeleteStatement(dr, dr[dr.Table.PrimaryKey[0], DataRowVersion.Original]);
							}
						}
					}
				}
			}

			// Deferred UPDATEs go last, so every row they point at has been inserted by then.
			_sqlBuilder.Append(_postSql.ToString());
			return _sqlBuilder.ToString();
		}

		/// <summary>
		/// Joins key values with ':'. For example, keys 5 and "A" give "5:A". A table without a
		/// primary key uses every column value instead.
		/// </summary>
		private string GetUniqueRowPrimaryKey(DataRow dr) 
		{
			string id = "";
			foreach(DataColumn dc in dr.Table.PrimaryKey) 
			{
				id += dr[dc].ToString() + ":";
			}
			if (id.Length == 0) 
			{
				foreach(DataColumn dc in dr.Table.Columns) 
				{
					id += dr[dc].ToString() + ":";
				}
			}
			return id.TrimEnd(':');

		}

		/// <summary>
		/// Resets OrderedTables to the root table. It declares the root's table variable and emits
		/// an INSERT of distinct root keys, taken from the criteria's joined tables and filtered by
		/// the rendered criteria.
		/// </summary>
		private string CreateSqlForRoot(string ParentTable) 
		{
			ArrayList tables = new ArrayList();
			tables.Add(ParentTable);
			OrderedTables.Clear();
			OrderedTables.Add(ParentTable);

			// The identity column orm_InsertOrder numbers keys in insert order; the final SELECTs
			// sort by it.
			string declareTempVar = "\nDECLARE @temp{0} TABLE ([{1}] {2}, orm_InsertOrder int identity(1,1))\n";
			string insertTempVar = "\n\tINSERT\t@temp{0}\n\tSELECT\tDISTINCT\n\t\t[{2}].[{1}]\n";

			string declarSelect = "\tFROM\t{0}\n";
			string whereClause = "\tWHERE\t{0}\n";

			DataColumn dc = _dataSet.Tables[ParentTable].PrimaryKey[0];
			string declarStmt = string.Format(declareTempVar, this.GetValidTableName(ParentTable), dc.ColumnName, TypeHelper.GetSqlTypeString(dc.DataType));
			string MainStatement = string.Format(insertTempVar, this.GetValidTableName(ParentTable), dc.ColumnName, ParentTable);	
			string FromClause = "";
			string WhereClause = "";
			string SortClause = "";
			string primaryWhere = this._queryCriteria.ToString();
			// An empty CriteriaGroup renders as "()", which is two characters. A length of two or
			// less therefore means no criteria and no WHERE clause.
			if (primaryWhere.Length > 2)
				WhereClause = string.Format(whereClause, primaryWhere);
			bool firstPass = false;
			ArrayList listofTables = new ArrayList();
			foreach(Criteria c in _queryCriteria.GetCriteria())
			{
				foreach (Relation r in (Relation[])c.JoinPath.RelationList.ToArray(typeof(Relation)))
				{
					// The first relation of the first criterion decides which alias the root key
					// is selected from. It also puts the root table into FROM under that alias.
					if (!firstPass)
					{
						MainStatement = string.Format(insertTempVar, this.GetValidTableName(ParentTable), _dataSet.Tables[ParentTable].PrimaryKey[0].ColumnName, r.ParentAlias);
						string temp = "[" + ParentTable + "] [" + r.ParentAlias + "]";
						if (!listofTables.Contains(temp))
							listofTables.Add(temp);
						firstPass = true;
					}
					// Relations that name a child table or column are joins. Their tables go into
					// FROM with aliases, which ChildIsParent swaps, while the join conditions
					// themselves come from Criteria.ToString inside the WHERE text.
					if(r.ChildTable.Length > 0 || r.ChildColumn.Length > 0)
					{
						//best effort to create joins
						if(!tables.Contains(r.ChildTable))
							tables.Add(r.ChildTable);
						if(!tables.Contains(r.ParentTable))
							tables.Add(r.ParentTable);
						string parentName, childName;
						if (!r.ChildIsParent)
						{
							parentName = "[" + r.ParentTable + "] [" + r.ParentAlias + "]";
							childName = "[" + r.ChildTable + "] [" + r.ChildAlias + "]";
						}
						else
						{
							parentName = "[" + r.ParentTable + "] [" + r.ChildAlias + "]";
							childName = "[" + r.ChildTable + "] [" + r.ParentAlias + "]";
						}
						if (!listofTables.Contains(parentName)) listofTables.Add(parentName);
						if (!listofTables.Contains(childName)) listofTables.Add(childName);			
					}
				}
			}
			// With no criteria relations at all, FROM holds only the bare root table, as in
			// "FROM\t[Order]".
			if (listofTables.Count == 0)
			{
				foreach(string table in tables)
				{
					listofTables.Add("[" + table + "]");
				}
			}
			FromClause = string.Format(declarSelect, string.Join(",",(string[])listofTables.ToArray(typeof(string))));
			return declarStmt + MainStatement + FromClause + WhereClause + SortClause;
		}


		/// <summary>
		/// Walks one fetch path and decides, for each relation, whether it is followed from parent
		/// to child or from child to parent. It emits SQL for each relation and direction pair not
		/// yet recorded in relationsRetrieved.
		/// </summary>
		private string CreateSQLForRelatives(string tableName, Hashtable relationsRetrieved, FetchPathRelation relation) 
		{
			string sql = "";


			//loop through the fetchpath and get the table relations
			RelationDirection relationDirection;
			Relation previousRelation = null;
			foreach (Relation r in (Relation[])relation.RelationList.ToArray(typeof(Relation)))
			{
				//figure out the parent table and child table
				if (previousRelation == null)
				{
					// The first relation runs ParentToChild when its parent table is the starting
					// table, and ChildToParent otherwise.
					if(r.ParentTable == tableName) 
					{
						relationDirection = RelationDirection.ParentToChild;
					}
					else
					{
						relationDirection = RelationDirection.ChildToParent;
					} 
					previousRelation = r;
				}
				else
				{
					// Later relations chain on the previous one. If the previous child is this
					// relation's parent, the walk continues downward. If the previous parent is
					// this relation's child, it continues upward.
					if (previousRelation.ChildTable == r.ParentTable)
					{
						relationDirection = RelationDirection.ParentToChild;
						previousRelation = r;
					}
					else if (previousRelation.ParentTable == r.ChildTable)
					{
						relationDirection = RelationDirection.ChildToParent;
						previousRelation = r;
					}
					else if (previousRelation.ParentTable == r.ParentTable && previousRelation.ChildTable == r.ChildTable)
					{
						bool flipTables = false;
						DataTable dsTable = this._dataSet.Tables[r.ParentTable];
						if (!r.ChildIsParent)
						{
							foreach(DataRelation child in dsTable.ChildRelations)
							{
								if (child.ChildTable.TableName == r.ChildTable && child.ChildColumns[0].ColumnName == r.ChildColumn)
								{
									flipTables = true;
								}
							}
						}
						else
						{
							foreach(DataRelation parent in dsTable.ParentRelations)
							{
								if (parent.ParentTable.TableName == r.ChildTable && parent.ParentColumns[0].ColumnName == r.ChildColumn)
								{
									flipTables = true;
								}
							}
						}

						if(flipTables)
							relationDirection = RelationDirection.ParentToChild;
						else
							relationDirection = RelationDirection.ChildToParent;
					}
					else if (previousRelation.ParentTable == r.ParentTable)
					{
						relationDirection = RelationDirection.ParentToChild;
					}
					else if (previousRelation.ChildTable == r.ChildTable)
					{
						relationDirection = RelationDirection.ChildToParent;
					}
					else
					{
						throw new Exception("Could not determine the relation direction.");
					}
					previousRelation = r;
				}

				// The key includes aliases, columns and direction, so the same relation walked the
				// other way still emits its own SQL.
				RelationInfo ri = new RelationInfo(r.ParentTable, r.ParentColumn, r.ChildTable, r.ChildColumn, relationDirection, r.ParentAlias, r.ChildAlias, r.ChildIsParent);
				if (!relationsRetrieved.ContainsKey(ri.UniqueNameWithDirection))
				{
					relationsRetrieved.Add(ri.UniqueNameWithDirection, ri);
					sql += this.CreateSQLForRelative(ri, relationsRetrieved, relationDirection);
				}
			}
			return sql;

		}

		/// <summary>
		/// Emits one INSERT…SELECT that fills the target table variable with distinct keys of rows
		/// joined to keys already held in the source variable. The "aChild" names always mean the
		/// source side, whose variable is filled, and the "aParent" names the target side.
		/// </summary>
		private string CreateSQLForRelative(RelationInfo r, Hashtable relationsRetrieved, RelationDirection rd)
		{
			//we only want direct relations, where the parent table inserts it's id into the child table.
			string sql = "";

			//figure out parent and child relations based on direction
			string aChildTable, aParentTable, aChildColumn, aParentColumn, aParentName, aChildName;
			// ChildToParent keeps the relation's roles. ParentToChild swaps tables and columns, so
			// the source and target meaning of the "a" names holds in both directions.
			if(rd == RelationDirection.ChildToParent)
			{
				aChildTable = r.ChildTable;
				aParentTable = r.ParentTable;
				aChildColumn = r.ChildColumn;
				aParentColumn = r.ParentColumn;
				if (!r.ChildIsParent)
				{
					aChildName = r.ChildAlias;
					aParentName = r.ParentAlias;
				}
				else
				{
					aChildName = r.ParentAlias;
					aParentName = r.ChildAlias;
				}
			}
			else //RelationDirection.ParentToChild
			{
				aChildTable = r.ParentTable;
				aParentTable = r.ChildTable;
				aChildColumn = r.ParentColumn;
				aParentColumn = r.ChildColumn;
				if (!r.ChildIsParent)
				{
					aChildName = r.ParentAlias;
					aParentName = r.ChildAlias;
				}
				else
				{
					aChildName = r.ChildAlias;
					aParentName = r.ParentAlias;
				}
				
			}

			// For Order.Id to Line.OrderId walked ParentToChild, the source is @tempOrder and the
			// target is @tempLine. The result is: INSERT @tempLine([LineId]) SELECT DISTINCT
			// [Line].[LineId] FROM [Line] [Line], @tempOrder tmp, [Order] [Order] WHERE
			// [Line].[OrderId] = [Order].[Id] AND tmp.[Id] = [Order].[Id].
			string parentVariableTableName = "@temp" + GetValidTableName(aChildTable);
			string childVariableTableName = "@temp" + GetValidTableName(aParentTable);
			

			string declareTempVarString = "";
			// OrderedTables doubles as the record of declared variables, so each table variable is
			// declared once per script. The root's variable was already declared by
			// CreateSqlForRoot.
			if (!OrderedTables.Contains(aParentTable))
			{
				//we only need this if the relation is not already in the output list.
				declareTempVarString = string.Format("\nDECLARE {0} TABLE ([{1}] {2}, orm_InsertOrder int identity(1,1))\n", 
					childVariableTableName,
					this._dataSet.Tables[aParentTable].PrimaryKey[0].ColumnName,
					TypeHelper.GetSqlTypeString(this._dataSet.Tables[aParentTable].PrimaryKey[0].DataType));
				OrderedTables.Add(aParentTable);
			}
			// Makes sure the source table also gets a final SELECT, and fixes its place in the
			// output order.
			if (!OrderedTables.Contains(aChildTable))
			{
				OrderedTables.Add(aChildTable);
			}

			string insertTempVarString = 
				"\n\tINSERT\t{0}([{1}]) ";

			string selectString = 
				"\n" +
				"\tSELECT\tDISTINCT\n" +
				"\t\t[{0}].[{1}]\n";

			string fromString = 
				"\tFROM\t[{0}] [{1}], {2} tmp, [{3}] [{4}]\n";

			string whereString = 
				"\tWHERE\t[{0}].[{1}] = [{2}].[{3}]\n" + 
				"\tAND\ttmp.[{4}] = [{5}].[{4}]\n";

			//build the main sql string
			sql += declareTempVarString;
			sql += string.Format(insertTempVarString, 
				childVariableTableName, 
				this._dataSet.Tables[aParentTable].PrimaryKey[0].ColumnName);
			sql += string.Format(selectString, 
				r.ChildAlias,
				this._dataSet.Tables[aParentTable].PrimaryKey[0].ColumnName);
			sql += string.Format(fromString, 
				aParentTable,
				r.ChildAlias,
				parentVariableTableName,
				aChildTable,
				r.ParentAlias);
			sql += string.Format(whereString, 
				aParentName,
				aParentColumn,
				aChildName,
				aChildColumn,
				this._dataSet.Tables[aChildTable].PrimaryKey[0].ColumnName,
				r.ParentAlias);
			
			return sql;
		}

		/// <summary>
		/// Emits one SELECT per table in OrderedTables, joining full rows to the keys in that
		/// table's variable. The result sets therefore come back in the same order FillDataSet uses
		/// to name them.
		/// </summary>
		private string CreateSQLForSelectAndCleanup()
		{
			//need to return a result set in the correct order
			//so each outputed variable table is joined to the actual table
			//this is necessary for the dataset relationship integrity
			string sortString = 
				"SELECT\t[{0}].*\t" +
				"FROM [{0}], (SELECT [{1}], Min(orm_InsertOrder) as orm_DisplayOrder FROM {2} GROUP BY [{1}]) alias " +
				"WHERE [{0}].[{1}] = alias.[{1}] " +
				"ORDER BY alias.orm_DisplayOrder\n";
			string result = "\n";
			foreach(string s in OrderedTables)
			{
				string tempTableName = "@temp" + GetValidTableName(s);
				result += string.Format(sortString, s, this._dataSet.Tables[s].PrimaryKey[0].ColumnName, tempTableName);
			}
			return result;
		}


		/// <summary>
		/// Tags up to rowCount rows that match the criteria by writing uniqueString into the batch
		/// column. It then loads the keys of exactly those tagged rows into a table variable. SET
		/// ROWCOUNT 0 afterwards lifts the row limit again for the rest of the script.
		/// </summary>
		private string CreateBatchUpdateSQL(string uniqueString, int rowCount)
		{
			string updateBatchRowsStatement = "SET ROWCOUNT {0} UPDATE [{1}] SET [{2}] = '{3}' WHERE {4}\n";
			string batchRowsVariableTable = "DECLARE @temp{0} TABLE ([{1}] {2}, orm_InsertOrder int identity(1,1))\n";
			string batchRowsInsertSelectStatement = "INSERT\t@temp{0} SELECT DISTINCT [{0}].[{1}] FROM {0} WHERE [{2}] = '{3}'\n";
			string updateBatchSql = "";

			//assume one criteria, the one using the JoinPathRelation
			JoinPathRelation jpr = this.BatchRetrievalColumn;
			// Only the last relation of BatchRetrievalColumn is used; it names the table and
			// column that receive the tag.
			Relation r = (Relation)jpr.RelationList[jpr.RelationList.Count-1];

			this.OrderedTables.Add(r.ParentTable);
			updateBatchSql += string.Format(updateBatchRowsStatement, rowCount, r.ParentTable, r.ParentColumn, uniqueString, this._queryCriteria.ToString());
			updateBatchSql += string.Format(batchRowsVariableTable, r.ParentTable, this._dataSet.Tables[r.ParentTable].PrimaryKey[0].ColumnName, TypeHelper.GetSqlTypeString(this._dataSet.Tables[r.ParentTable].PrimaryKey[0].DataType));
			updateBatchSql += string.Format(batchRowsInsertSelectStatement, r.ParentTable, this._dataSet.Tables[r.ParentTable].PrimaryKey[0].ColumnName, r.ParentColumn, uniqueString);
			updateBatchSql += "SET ROWCOUNT 0\n";
			return updateBatchSql;
		}


		/// <summary>
		/// Returns the chain of relations leading from parent down to child. The relation touching
		/// child comes first and the one leaving parent comes last. The chain is empty when child
		/// cannot be reached.
		/// </summary>
		private DataRelation[] ParentList(string parent, string child) 
		{
			ArrayList al = new ArrayList();
			ParentList(parent, child, ref al);
			return (DataRelation[])al.ToArray(typeof(DataRelation));
		}

		/// <summary>
		/// Depth-first search through child relations. Each level appends its own relation only
		/// after a deeper call succeeds, which produces the bottom-up order.
		/// </summary>
		private bool ParentList(string parent, string child, ref ArrayList List) 
		{
			foreach(DataRelation dr in _dataSet.Tables[parent].ChildRelations) 
			{
				if (dr.ChildTable.TableName == child) 
				{
					List.Add(dr);
					return true;
				}

				bool subtree = ParentList(dr.ChildTable.TableName, child, ref List);
				if (subtree) 
				{
					List.Add(dr);
					return subtree;
				}

			}
			return false;
		}

		/// <summary>
		/// Deletes by every primary key column's original value, so the delete targets the row as
		/// it was loaded, even if its key was edited.
		/// </summary>
		private void AppendDeleteStatement(DataRow r, object rId) 
		{
			_sqlBuilder.Append("DELETE FROM ");
			_sqlBuilder.Append("[" + r.Table.TableName +"]");
			_sqlBuilder.Append(" WHERE ");
			foreach(DataColumn dc in r.Table.PrimaryKey) 
			{
				object o = r[dc, DataRowVersion.Original];
				_sqlBuilder.Append("[" + dc.ColumnName + "] = ");
				_sqlBuilder.Append(TypeHelper.QuoteChar(o.GetType(), true));
				_sqlBuilder.Append(TypeHelper.CastTypeToString(o));
				_sqlBuilder.Append(TypeHelper.QuoteChar(o.GetType(), false));
				_sqlBuilder.Append("\nAND\t");
			}
			//remove last and
			_sqlBuilder.Length -= 5;
			_sqlBuilder.Append("\n\n");
			// Every statement is followed by CHECKERROR, so the script returns right after any
			// statement that sets @@ERROR.
			_sqlBuilder.Append(CHECKERROR);
		}

		/// <summary>
		/// Emits SET entries only for writable columns whose text differs between the Original and
		/// Current versions. A foreign key to a parent inserted in the same script is set to that
		/// parent's key variable.
		/// </summary>
		private void AppendUpdateStatement(DataRow r) 
		{
			_sqlBuilder.Append("UPDATE\t");
			_sqlBuilder.Append("[" + r.Table.TableName + "]");
			_sqlBuilder.Append("\nSET\t");

			//find out which columns are foriegn keys		
			Hashtable fKeyHash = new Hashtable();
			DataRelationCollection relations = r.Table.ParentRelations;
			foreach(DataRelation relation in relations)
			{
				for(int ix=0; ix<relation.ChildColumns.Length; ix++)
				{
					fKeyHash.Add(relation.ChildColumns[ix].ColumnName, relation.ParentColumns[ix].Table.TableName);
				}
			}

			//find out if we need to update
			bool updateData = false;

			foreach (DataColumn dc in r.Table.Columns) 
			{
				// Auto-increment and read-only columns are never written.
				if(dc.AutoIncrement || dc.ReadOnly) continue;
				if (TypeHelper.CastTypeToString(r[dc, DataRowVersion.Original]) 
					!= TypeHelper.CastTypeToString(r[dc, DataRowVersion.Current]))
				{
					updateData = true;
					_sqlBuilder.Append("["+dc.ColumnName+"] = ");
					// A parent inserted in this same script has its real key only in a SQL
					// variable, so the variable name is written. Otherwise the literal value is
					// used.
					if (fKeyHash.Contains(dc.ColumnName) && (this.ParentJustAdded(r, dc)))
					{
						string fKeyTable = this.GetFKeyVariable(r, dc);
						if (fKeyTable != null)
						{
							_sqlBuilder.Append(fKeyTable);
						}
						else
						{
							object dv = r[dc.Ordinal];
							_sqlBuilder.AppendFormat("{0}{1}{2}", TypeHelper.QuoteChar(dv.GetType(), true), TypeHelper.CastTypeToString(dv), TypeHelper.QuoteChar(dv.GetType(), false));
						}
					}
					else if (r.IsNull(dc))
					{
						_sqlBuilder.Append("NULL");
					}
					else
					{
						object dv = r[dc.Ordinal];
						_sqlBuilder.AppendFormat("{0}{1}{2}", TypeHelper.QuoteChar(dv.GetType(), true), TypeHelper.CastTypeToString(dv), TypeHelper.QuoteChar(dv.GetType(), false));
					}
					_sqlBuilder.Append(" , ");
				}
			}
			if (!updateData)
			{
				// When no column changed, this removes the "UPDATE\t[name]\nSET\t" header. That
				// header is 7 + (name length + 2) + 5 characters, which is 14 plus the name
				// length.
				_sqlBuilder.Length -= (14 + r.Table.TableName.Length);
				return;
			}
			
			// Drops the trailing " , " left by the last SET entry.
			_sqlBuilder.Length -= 3;

			_sqlBuilder.Append("\n");
			_sqlBuilder.Append("WHERE\t");
			foreach(DataColumn dc in r.Table.PrimaryKey) 
			{
				object val = r[dc, DataRowVersion.Original]; 
				_sqlBuilder.AppendFormat("[{0}] = {1}{2}{3}\nAND\t", dc.ColumnName, TypeHelper.QuoteChar(val.GetType(), true), TypeHelper.CastTypeToString(val), TypeHelper.QuoteChar(val.GetType(), false));
			}

			_sqlBuilder.Length = _sqlBuilder.Length - 5;
			_sqlBuilder.Append("\n\n");
			_sqlBuilder.Append(CHECKERROR);
		}


		private string GetFKeyVariable(DataRow dr, DataColumn dc) 
		{
			string relationName = this.GetParentRelationName(dr.Table, dc);
			if (this.ParentJustAdded(dr, relationName))
			{
				DataRow drParent = dr.GetParentRow(relationName);
				if (drParent != null) 
				{
					if (drParent.Table.PrimaryKey[0].AutoIncrement) 
					{
						string id = Math.Abs(Convert.ToInt64(drParent[drParent.Table.PrimaryKey[0].ColumnName])).ToString();
						string idVar = string.Format("@{0}PKey{1}", GetValidTableName(drParent.Table.TableName), id, TypeHelper.GetSqlTypeString(drParent.Table.PrimaryKey[0].DataType));
						return idVar;
					} 
					else 
					{
						return GetFKeyVariable(drParent, drParent.Table.PrimaryKey[0]);
					}
				}
			}
			return null;
		}



		/// <summary>
		/// Climbs parent relations from this column, taking the parent's first key column at each
		/// step. It stops at the first parent whose key is auto-increment or read-only, and returns
		/// the last parent table reached, or "" when the column has no parent relation.
		/// </summary>
		private string GetParentPKeyTableName(DataTable dt, DataColumn dc) 
		{
			//recursively find parent pkey's and return
			//the first one that is not autoincremented
			//if all parent pke's are autoincremented, return ""
			string result = "";
			// The 20-step limit bounds the climb when relations form a loop, such as a
			// self-referencing table.
			int i = 20;
			DataTable cdt = dt;
			DataColumn cdc = dc;
			DataRelation dr = null;
			while (i > 0) 
			{
				i--;
				dr = cdt.ParentRelations[GetParentRelationName(cdt, cdc)];
				if (dr == null)
					break;
				result = dr.ParentTable.TableName;
				if (dr.ParentColumns[0].AutoIncrement || dr.ParentColumns[0].ReadOnly)
					break;
				cdt = dr.ParentTable;
				cdc = dr.ParentColumns[0];
			}
			return result;
		}



		/// <summary>
		/// Emits a row's INSERT. For an auto-increment key, it also declares a variable that
		/// captures the new identity and returns that value to CommitDataSet. Optional links to
		/// children are queued in _postSql so they can be set once every row exists.
		/// </summary>
		private void AppendInsertStatement(DataRow r, DataRelationCollection parents) 
		{
			//need to find out if the foriegn key is autoincremented 
			//and modify the parent insert to handle scoped ids.

			Hashtable autoFKeyHash = new Hashtable();
			Hashtable nonAutoFKeyHash = new Hashtable();
			string aColName = "";
			//build the declare statement
			if (r.Table.PrimaryKey[0].AutoIncrement) 
			{
				long tempPkeyid = Math.Abs(Convert.ToInt64(r[r.Table.PrimaryKey[0].ColumnName]));
				aColName = tempPkeyid.ToString();
				_sqlBuilder.AppendFormat("DECLARE @{0}PKey{1}\tAS {2}\n", GetValidTableName(r.Table.TableName), aColName, TypeHelper.GetSqlTypeString(r.Table.PrimaryKey[0].DataType));
			}
			_sqlBuilder.AppendFormat("INSERT\t[{0}] (", r.Table.TableName);

			// A required foreign key has a constraint, no SetNull rule and no nulls allowed; it
			// goes to autoFKeyHash with the table its value comes from. All other foreign keys go
			// to nonAutoFKeyHash, and their values are set later by queued UPDATEs.
			foreach(DataRelation relation in parents) 
			{
				if(relation.ChildKeyConstraint != null
					&& relation.ChildKeyConstraint.DeleteRule != Rule.SetNull
					&& relation.ChildColumns[0].AllowDBNull != true)
				{
					for(int ix=0; ix<relation.ChildColumns.Length; ix++)
					{
						autoFKeyHash.Add(relation.ChildColumns[ix].ColumnName, GetParentPKeyTableName(relation.ChildTable, relation.ChildColumns[ix]));
					}
				}
				else
				{
					for(int ix=0; ix<relation.ChildColumns.Length; ix++)
					{
						nonAutoFKeyHash.Add(relation.ChildColumns[ix].ColumnName, relation.ParentColumns[ix].Table.TableName);	
					}
				}
			}

			bool insertStatement = false;

			foreach (DataColumn dc in r.Table.Columns) 
			{
				if(dc.ReadOnly || dc.AutoIncrement) continue;
				insertStatement = true;
				_sqlBuilder.AppendFormat("[{0}], ", dc.ColumnName);
			}

			// A table whose columns are all read-only or auto-increment cannot be inserted this
			// way, so it throws.
			if (!insertStatement) 
			{
				throw new Exception("No column data to use in insert statement.(" + r.Table.TableName + ")");
			}

			// Drops the trailing ", " after the last column name.
			_sqlBuilder.Length -= 2;
			_sqlBuilder.Append(")\n" + "VALUES\t( ");
			foreach (DataColumn dc in r.Table.Columns) 
			{
				if(dc.ReadOnly || dc.AutoIncrement) continue;
				
				string parentRelationName = "";
				// Looks up the relation by column and the table recorded in autoFKeyHash. For a
				// column not in that map the name comes back empty, and dr is used only in the
				// required-key branch below.
				parentRelationName = this.GetParentRelationName(r, dc.ColumnName, (string)autoFKeyHash[dc.ColumnName]);
				DataRelation dr = r.Table.DataSet.Relations[parentRelationName];

				// A required key to a just-added parent gets that parent's identity variable.
				// Failing that, it gets the parent row's key as a literal.
				if (autoFKeyHash.Contains(dc.ColumnName) && (this.ParentJustAdded(r, dc)))
				{
					string fKeyColumn = this.GetFKeyVariable(r, dc);
					if (fKeyColumn != null)
					{
						_sqlBuilder.Append(fKeyColumn);
					}
					else
					{
						//assume that child rows are the autoincrement variable
						object dv = r.GetParentRow(dr)[r.GetParentRow(dr).Table.PrimaryKey[0]];
						_sqlBuilder.AppendFormat("{0}{1}{2}", TypeHelper.QuoteChar(dv.GetType(), true), TypeHelper.CastTypeToString(dv), TypeHelper.QuoteChar(dv.GetType(), false));
					}
				}
				else if (TypeHelper.CastTypeToString(r[dc]) != "NULL")
				{
					
					if(parentRelationName.Length == 0)
						parentRelationName = this.GetParentRelationName(r, dc.ColumnName, (string)nonAutoFKeyHash[dc.ColumnName]);

					//the relationship is the parent, make sure it was already added
					if (nonAutoFKeyHash.Contains(dc.ColumnName) && (this.ParentJustAdded(r, parentRelationName)))
					{
						_sqlBuilder.Append("default");
					}
					else
					{
						if (r.IsNull(dc))
						{
							_sqlBuilder.Append("default");
						}
						else
						{
							object dv = r[dc.Ordinal];
							_sqlBuilder.AppendFormat("{0}{1}{2}", TypeHelper.QuoteChar(dv.GetType(), true), TypeHelper.CastTypeToString(dv), TypeHelper.QuoteChar(dv.GetType(), false));
						}
					}
				}
				else
				{
					_sqlBuilder.Append("default");
				}
				_sqlBuilder.Append(", ");
			}
			_sqlBuilder.Length -= 2;
			_sqlBuilder.Append(")\n");
			_sqlBuilder.Append(CHECKERROR);

			// SCOPE_IDENTITY captures the identity generated by this INSERT into the variable
			// declared above.
			if (r.Table.PrimaryKey[0].AutoIncrement) 
			{
				_sqlBuilder.AppendFormat("SET\t@{0}PKey{1} = SCOPE_IDENTITY()\n\n", GetValidTableName(r.Table.TableName), aColName);
			}

			// For each optional child relation, one UPDATE per child row is queued to point it at
			// this new parent. Queuing to _postSql means it runs after every child row has been
			// inserted.
			foreach (DataRelation rel in r.Table.ChildRelations)
			{
				if(rel.ChildKeyConstraint == null
					|| rel.ChildKeyConstraint.DeleteRule == Rule.SetNull
					|| rel.ChildColumns[0].AllowDBNull == true)
				{
					object parentId = r[r.Table.PrimaryKey[0].ColumnName];
					foreach (DataRow dr in r.GetChildRows(rel)) 
					{
						_postSql.AppendFormat("UPDATE [{0}] SET [{1}] = ", rel.ChildTable.TableName, rel.ChildColumns[0].ColumnName);
						if(r.Table.PrimaryKey[0].AutoIncrement)
						{
							_postSql.AppendFormat("@{0}PKey{1}", GetValidTableName(r.Table.TableName), aColName);
						}
						else
						{
							string fKeyVariable = this.GetFKeyVariable(dr, rel.ChildColumns[0]);
							if(fKeyVariable != null)
							{
								_postSql.Append(fKeyVariable);
							}
							else
							{
								object objParentId = r[r.Table.PrimaryKey[0].ColumnName];
								_postSql.AppendFormat("{0}{1}{2}", TypeHelper.QuoteChar(objParentId.GetType(), true), TypeHelper.CastTypeToString(objParentId), TypeHelper.QuoteChar(objParentId.GetType(), false));
							}
						}
						_postSql.Append(" WHERE ");

						for(int ix=0; ix < rel.ChildTable.PrimaryKey.Length; ix++)
						{
							_postSql.Append("[" + rel.ChildTable.PrimaryKey[ix].ColumnName);
							_postSql.Append("] = ");
							// An added child with an auto-increment key is addressed by its
							// variable, "@<name>PKey" plus the absolute temporary key. An existing
							// row's key is written as its absolute value.
							if (dr.Table.PrimaryKey[ix].AutoIncrement)
							{	
								if (dr.RowState == DataRowState.Added) 
								{
									_postSql.AppendFormat("@{0}PKey", GetValidTableName(dr.Table.TableName));
								} 
								_postSql.Append(Math.Abs(Convert.ToInt32(dr[dr.Table.PrimaryKey[ix].ColumnName])).ToString());
							} 
							else 
							{
								object parentPkey = dr[dr.Table.PrimaryKey[ix].ColumnName];
								_postSql.AppendFormat("{0}{1}{2}", TypeHelper.QuoteChar(parentPkey.GetType(), true), TypeHelper.CastTypeToString(parentPkey), TypeHelper.QuoteChar(parentPkey.GetType(), false));
							}
							_postSql.Append(" AND \n");
						}
						// Drops the trailing " AND \n", which is six characters.
						_postSql.Length -= 6;
						_postSql.Append("\n\n");
						_postSql.Append(CHECKERROR);
					}
				}
			}
			if (r.Table.PrimaryKey[0].AutoIncrement) 
			{
				// Returns the new identity under the alias "<Table>_<row hash>". CommitDataSet
				// parses that alias to copy the value back into this row.
				_sqlBuilder.AppendFormat("SELECT @{0}PKey{1} '{2}_{3}'\n\n", GetValidTableName(r.Table.TableName), aColName, r.Table.TableName, r.GetHashCode());
			}
		}

		#region " Sql Creation Helpers "
		/// <summary>
		/// True only when the row's parent through this relation is Added, and the relation's first
		/// child column leads to some parent table under GetParentPKeyTableName.
		/// </summary>
		private bool ParentJustAdded(DataRow dr, string relation) 
		{
			DataRow parentRow = dr.GetParentRow(relation);
			if ((parentRow != null)
				&&(parentRow.RowState == DataRowState.Added)
				&& (this.GetParentPKeyTableName(dr.Table, dr.Table.ParentRelations[relation].ChildColumns[0]) != "")) 
			{
				return true;
			}
			return false;
		}
		private bool ParentJustAdded(DataRow dr, DataColumn dc) 
		{
			string aRelation = GetParentRelationName(dr.Table, dc);
			return ParentJustAdded(dr, aRelation);
		}

		/// <summary>
		/// Finds the first parent relation whose child columns include the named column and whose
		/// parent table has the given name. A null or unmatched table name gives "".
		/// </summary>
		private string GetParentRelationName(DataRow r, string childColumnName, string parentTableName) 
		{
			foreach(DataRelation dr in r.Table.ParentRelations) 
			{
				for(int ix=0; ix<dr.ChildColumns.Length; ix++)
				{
					if (dr.ChildColumns[ix].ColumnName == childColumnName && dr.ParentTable.TableName == parentTableName) 
					{
						return dr.RelationName;
					}
				}
			}
			return "";
		}
		/// <summary>
		/// Matches the column object itself. It returns null when no relation matches, where the
		/// overload above returns "".
		/// </summary>
		private string GetParentRelationName(DataTable childTable, DataColumn childColumn) 
		{
			foreach(DataRelation dr in childTable.ParentRelations) 
			{
				for (int ix=0; ix<dr.ChildColumns.Length; ix++)
				{
					if (dr.ChildColumns[ix] == childColumn) 
					{
						return dr.RelationName;
					}
				}
			}
			return null;
		}

		/* bool IsParentsCompleted(DataTable t, hash) 
		 * checks to see if the relations are completed and can
		 * be committed to disk.  tables with recursive relations
		 * may be flaged as complete, since they can alter commit
		 * in mid process.
		 * returns:  bool - table is COMPLETE!
		 */
		private bool IsParentsCompleted(DataTable t, Hashtable hash) 
		{
			// A table must wait only when a row references an Added parent through a required
			// relation whose parent table is not done yet. Self-relations never block.
			// GetParentRow throws on deleted rows, so they are skipped.
			foreach(DataRelation dr in t.ParentRelations) 
			{
				bool added = false;
				foreach(DataRow dataRow in t.Rows) 
				{
					try
					{
						DataRow parentRow = dataRow.GetParentRow(dr);
						if(parentRow != null && parentRow.RowState == DataRowState.Added)
						{
							added = true;
						}
					}
					catch	(DeletedRowInaccessibleException)
					{
					}
				}
				if (added) 
				{
					if (dr.ChildColumns[0].AllowDBNull != true
						&& dr.ChildKeyConstraint != null 
						&& dr.ChildKeyConstraint.DeleteRule != Rule.SetNull
						&& !hash.ContainsKey(dr.ParentTable.TableName)
						&& dr.ParentTable.TableName != t.TableName) 
					{
						return false;
					}
				}
			}
			return true;
		}

		/* bool IsChildrenDeleted(DataTable t, hash)
		 * checks to see if the relations are deleted and can
		 * be committed to disk.  tables with recursive relations
		 * may be flaged as complete, since they can alter commit
		 * in mid process.
		 * returns:  bool - table is COMPLETE!
		 */
		private bool IsChildrenDeleted(DataTable t, Hashtable hash) 
		{
			// GetChildRows returns an array, so any row whose lookup does not throw marks the
			// relation. The table then waits while a constrained, non-SetNull child table other
			// than itself is still pending.
			foreach(DataRelation dr in t.ChildRelations) 
			{
				bool deleted = false;
				foreach(DataRow dataRow in t.Rows) 
				{
					try
					{
						if(dataRow.RowState == DataRowState.Deleted)
						{
							if(dataRow.GetChildRows(dr, DataRowVersion.Original) != null)
							{
								deleted = true;
							}
						}
						else
						{
							if (dataRow.GetChildRows(dr) != null) 
							{
								deleted = true;
							}
						}
					}
					catch	(DeletedRowInaccessibleException)
					{
					}
				}
				if (deleted) 
				{
					if( dr.ChildKeyConstraint != null 
						&& dr.ChildKeyConstraint.DeleteRule != Rule.SetNull
						&& hash.ContainsKey(dr.ChildTable.TableName)
						&& dr.ChildTable.TableName != t.TableName) 
					{
						return false;
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Reduces a table name to its letters, digits and underscores, and caches the result per
		/// name. "Order Line" becomes "OrderLine", and a later "Order-Line" gets "OrderLine1". A
		/// name with no valid characters becomes "1", then "2", and so on.
		/// </summary>
		private string GetValidTableName(string tableName)
		{
			if(this._uniqueTableNames.ContainsKey(tableName))
			{
				return (string)this._uniqueTableNames[tableName];
			}
			else 
			{
				string validName = "";
				int suffix = 1;
				foreach (Match m in this._tableNameRegex.Matches(tableName))
				{
					validName += m.Value;
				}
				if(validName.Length == 0)
				{
					while(this._uniqueTableNames.ContainsValue(suffix.ToString()))
					{
						suffix++;
					}
					this._uniqueTableNames.Add(tableName, suffix.ToString());
					return suffix.ToString();
				}
				else if(this._uniqueTableNames.ContainsValue(validName))
				{
					while(this._uniqueTableNames.ContainsValue(validName + suffix.ToString()))
					{
						suffix++;
					}
					this._uniqueTableNames.Add(tableName, validName + suffix.ToString());
					return validName + suffix.ToString();
				}
				else
				{
					this._uniqueTableNames.Add(tableName, validName);
					return validName;
				}
			}
		}
		#endregion
		#endregion


		#region " DataSet Access "
		/// <summary>
		/// Runs a stored procedure in a new transaction unless an outer one exists, and returns all
		/// its result sets under the default table names. A failure rolls back and rethrows.
		/// </summary>
		public DataSet ExecuteProcedure(string procName, params SqlParameter[] paramList) 
		{
			SqlCommand comm = this.GetSqlCommand(true);
			try 
			{
				comm.CommandText = procName;
				comm.CommandType = CommandType.StoredProcedure;
				foreach(SqlParameter param in paramList) 
				{
					comm.Parameters.Add(param);
				}
				SqlDataAdapter adapter= new SqlDataAdapter(comm);
				DataSet ds = new DataSet();
				adapter.Fill(ds);
				this.ReleaseSqlCommand(comm, true);
				return ds;
			}
			catch(Exception) 
			{
				this.ReleaseSqlCommand(comm, false);
				throw;
			}
		}

		#region " internal routines "
		/// <summary>
		/// Passing -1 keeps the CommandTimeout that GetSqlCommand already applied.
		/// </summary>
		protected internal void ExecuteSql(string sql) 
		{
			this.ExecuteSql(sql, -1);
		}

		/// <summary>
		/// Runs a script through sp_executesql in a transaction. A timeout of zero or more
		/// overrides the default, and zero means no time limit for SqlCommand.
		/// </summary>
		protected internal void ExecuteSql(string sql, int timeout) 
		{
			SqlCommand comm = this.GetSqlCommand(true);
			try 
			{
				comm.CommandText = "sp_executesql";
				comm.CommandType = CommandType.StoredProcedure;

				SqlParameter sqlParam = comm.Parameters.Add("@stmt", System.Data.SqlDbType.NText);
				sqlParam.Direction = ParameterDirection.Input;
				sqlParam.Value = sql;
                if (timeout >= 0) comm.CommandTimeout = timeout;
				comm.ExecuteNonQuery();
				this.ReleaseSqlCommand(comm, true);
			}
			catch(Exception) 
			{
				this.ReleaseSqlCommand(comm, false);
				throw;
			}
		}
		#endregion
		#endregion


		#region " Helper Routines "
		private SqlConnection   _sqlConnection = null;
		private SqlTransaction  _sqlTransaction = null;
		/// <summary>
		/// Set by each GetSqlCommand call to whether that call opened the connection, so
		/// ReleaseSqlCommand closes only what it opened.
		/// </summary>
		private bool			_closeSqlConnection = true;

		private int				_commandTimeout = 30;

		/// <summary>
		/// The first relation's start table must equal table: ChildTable when ChildIsParent is set,
		/// ParentTable otherwise. Empty fetch paths pass.
		/// </summary>
		private void ValidateFetchPathRelations( string table, FetchPathRelation[] relations)  
		{
			foreach(FetchPathRelation fpr in relations)
			{
				if (fpr.RelationList.Count > 0) 
				{
					Relation relation = (fpr.RelationList[0] as Relation);
					if ((relation.ChildIsParent && relation.ChildTable != table)
						|| (!relation.ChildIsParent && relation.ParentTable != table)) 
					{
						throw (new ArgumentException("Invalid FetchPath. FetchPath must start at " + table + "."));
					}
				}
			}
		}

		/// <summary>
		/// Picks a connection in this order: the outer transaction's connection, then Connection,
		/// then a new one built from Dsn. A closed connection is opened, and the command joins the
		/// outer transaction or, when asked, a newly begun one.
		/// </summary>
		private SqlCommand GetSqlCommand(bool transaction) 
		{
			SqlConnection conn;
			if (_sqlTransaction != null)
			{
				conn = _sqlTransaction.Connection;
			}
			else if(_sqlConnection != null) 
			{
				conn = _sqlConnection;
			}
			else 
			{
				conn = new SqlConnection();
				conn.ConnectionString = this.Dsn;
			}
        
			if( conn.State != ConnectionState.Open) 
			{
				_closeSqlConnection = true;
				conn.Open();
			}
			else 
			{
				_closeSqlConnection = false;
			}
        
			SqlCommand cmd = conn.CreateCommand(); 
			if(_sqlTransaction != null)
			{
				cmd.Transaction = _sqlTransaction;
			}
			else if (transaction)
			{
				cmd.Transaction = conn.BeginTransaction();
			}
			cmd.CommandTimeout = _commandTimeout;
			return cmd;
		}

		/// <summary>
		/// Commits or rolls back only a transaction begun by GetSqlCommand, never an outer one. It
		/// then closes the connection if GetSqlCommand opened it.
		/// </summary>
		private void ReleaseSqlCommand(SqlCommand cmd, bool success) 
		{
			if (cmd != null) 
			{
				if(_sqlTransaction == null)
				{
					if (cmd.Transaction != null) 
					{
						if(success) 
						{
							cmd.Transaction.Commit();
						}
						else 
						{
							cmd.Transaction.Rollback();
						}
					}
				}

				if (_closeSqlConnection && cmd.Connection.State != ConnectionState.Closed) 
				{
					cmd.Connection.Close();
				}
			}
		}

		/// <summary>
		/// A snapshot of a Relation plus its walk direction. UniqueNameWithDirection keys
		/// relationsRetrieved, for example "Order_Id_Line_OrderId_ParentToChild".
		/// </summary>
		private class RelationInfo 
		{
			public string ParentTable;
			public string ParentColumn;
			public string ChildTable;
			public string ChildColumn;
			public RelationDirection RelationDirection;
			public string ChildAlias;
			public string ParentAlias;
			public bool ChildIsParent = false;

			public RelationInfo(string parentTable, string parentColumn, string childTable, string childColumn, RelationDirection rd, string parentAlias, string childAlias, bool childIsParent) 
			{
				ParentTable = parentTable;
				ParentColumn = parentColumn;
				ChildTable = childTable;
				ChildColumn = childColumn;
				ParentAlias = parentAlias;
				ChildAlias = childAlias;
				RelationDirection = rd;
				ChildIsParent = childIsParent;
			}

			public string UniqueName 
			{
				get 
				{
					return ParentAlias + "_" + ParentColumn + "_" + ChildAlias + "_" + ChildColumn;
				}
			}
			public string UniqueNameWithDirection 
			{
				get 
				{
					return this.UniqueName + "_" + RelationDirection.ToString();
				}
			}
		}
		#endregion


		#region " Events "

		/// <summary>
		/// Raised before any commit SQL is built; a handler that sets Cancel aborts the commit.
		/// </summary>
		public event CancelEventHandler Committing;

		/// <summary>
		/// Raised after a commit completes, or after a debug build of the script.
		/// </summary>
		public event EventHandler Committed;

		private void OnCommiting(CancelEventArgs e)
		{
			if(Committing != null)
			{
				Committing(this, e);
			}
		}

		private void OnCommited()
		{
			if(Committed != null)
			{
				Committed(this, EventArgs.Empty);
			}
		}

		#endregion


		#region " Local variables "
		private string _lastQueryText = "";
		private string _lastCommitText = "";
		/// <summary>
		/// When true, CreateSql tags rows with CreateBatchUpdateSQL instead of querying by criteria
		/// alone. BatchRetrievalRows caps the tagged rows through SET ROWCOUNT, and the last
		/// relation of BatchRetrievalColumn names the table and column to tag.
		/// </summary>
		[EditorBrowsableAttribute(EditorBrowsableState.Never)] 
		protected bool BatchRetrievalMode = false;

		[EditorBrowsableAttribute(EditorBrowsableState.Never)] 
		protected int BatchRetrievalRows = 1;

		[EditorBrowsableAttribute(EditorBrowsableState.Never)] 
		protected JoinPathRelation BatchRetrievalColumn = null;

		private DataSet _dataSet;
		private StringBuilder _sqlBuilder;
		private StringBuilder _postSql;

		/// <summary>
		/// Maps each table name to its variable-name part. It is cleared at the start of CreateSql
		/// and DataSetToSql.
		/// </summary>
		private Hashtable _uniqueTableNames = new Hashtable();
		/// <summary>
		/// Matches runs of ASCII letters, digits and underscores in any case. The runs are joined
		/// to form the name.
		/// </summary>
		private Regex _tableNameRegex = new Regex("[a-z0-9_]+", (RegexOptions.IgnoreCase | RegexOptions.Compiled | RegexOptions.Singleline));

		[EditorBrowsableAttribute(EditorBrowsableState.Never)] 
		public ArrayList OrderedTables = new ArrayList();

		private string _dsn;
		private CriteriaGroup _queryCriteria = new CriteriaGroup();

		#region  Not serialized "
		[EditorBrowsableAttribute(EditorBrowsableState.Never)] 
		internal ArrayList Constraints; 
		#endregion
		#endregion

		#region " Criteria Definitions "
		private enum RelationDirection{ParentToChild, ChildToParent};

		/// <summary>
		/// RelationList holds Relation objects. The first one starts at the root table, and each
		/// later one chains on the one before it.
		/// </summary>
		public class FetchPathRelation 
		{
			protected string OrmAlias;
			[EditorBrowsableAttribute( EditorBrowsableState.Never)] 
			public ArrayList RelationList = new ArrayList();

			public FetchPathRelation()
			{
			}
		}

		/// <summary>
		/// RelationList holds join relations that end with a column-only relation.
		/// CriteriaGroup.CheckJoinPath enforces that ending.
		/// </summary>
		public abstract class JoinPathRelation
		{
			protected string OrmAlias;
			[EditorBrowsableAttribute( EditorBrowsableState.Never)] 
			public ArrayList RelationList;
		}

		/// <summary>
		/// A relation with empty ChildTable and ChildColumn names a column to filter on,
		/// ParentAlias.ParentColumn. ChildIsParent swaps how aliases and columns pair when joins
		/// are rendered.
		/// </summary>
		public class Relation 
		{
			public string ParentAlias;
			public string ChildAlias;
			public string ParentTable=null, ParentColumn=null, ChildTable=null, ChildColumn=null;
			public bool ChildIsParent = false;

			public Relation(string parentTable, string parentColumn, string childTable, string childColumn, string parentAlias, string childAlias, bool childIsParent)
			{
				this.ParentTable = parentTable;
				this.ParentColumn = parentColumn;
				this.ChildTable = childTable;
				this.ChildColumn = childColumn;
				this.ParentAlias = parentAlias;
				this.ChildAlias = childAlias;
				this.ChildIsParent = childIsParent;
			}
			public Relation(string parentTable, string parentColumn, string childTable, string childColumn, string parentAlias, string childAlias)
			{
				this.ParentTable = parentTable;
				this.ParentColumn = parentColumn;
				this.ChildTable = childTable;
				this.ChildColumn = childColumn;
				this.ParentAlias = parentAlias;
				this.ChildAlias = childAlias;
			}
			/// <summary>
			/// The aliases default to the table names.
			/// </summary>
			public Relation(string parentTable, string parentColumn, string childTable, string childColumn)
			{
				this.ParentTable = parentTable;
				this.ParentColumn = parentColumn;
				this.ChildTable = childTable;
				this.ChildColumn = childColumn;
				this.ParentAlias = parentTable;
				this.ChildAlias = childTable;
			}
		}

		/// <summary>
		/// Pairs a join path with a value and a match type. ToString renders the column comparison
		/// followed by the join conditions the path needs.
		/// </summary>
		public class Criteria 
		{
			public JoinPathRelation JoinPath;
			public object data;
			public MatchType matchType;

			public Criteria(JoinPathRelation joinPath, object Data, MatchType Matchtype)
			{
				this.JoinPath = joinPath;
				this.data = Data;
				this.matchType = Matchtype;
			}
			public override string ToString() 
			{
				return this.ToString(new ArrayList());
			}
			/// <summary>
			/// The column relation yields the comparison. Each join relation yields " AND [a].[c] =
			/// [b].[d] ", which is skipped if already in joins, so joins shared by several criteria
			/// appear once.
			/// </summary>
			public string ToString(ArrayList joins) 
			{
				string selectMatch = " AND [{0}].[{1}] = [{2}].[{3}] ";
				string outWhere = "";
				string joinsString = "";
				Relation[] relations = (Relation[])JoinPath.RelationList.ToArray(typeof(Relation));
				foreach(Relation relation in relations)
				{
					if (relation.ChildTable.Length == 0 && relation.ChildColumn.Length == 0)
					{
						string outTableName, outColumnName;
						outTableName = relation.ParentAlias;
						outColumnName = relation.ParentColumn;
						// Null data, IsNull or IsNotNull produce an IS … NULL test whose middle
						// word comes from TypeHelper.GetNotStatement.
						if (data != null && matchType != MatchType.IsNull && matchType != MatchType.IsNotNull)
						{
							// In and NotIn wrap the comma list from CastArrayToString in
							// parentheses.
							if((matchType == MatchType.In) || (matchType == MatchType.NotIn))
							{
								outWhere = string.Format("[{0}].[{1}] {2} ({3})", outTableName, outColumnName, TypeHelper.GetOperator(matchType), this.CastArrayToString(data));
							}
							else
							{
								outWhere = string.Format("[{0}].[{1}] {2} {3}{4}{5}{6}{7}", outTableName, outColumnName, TypeHelper.GetOperator(matchType), TypeHelper.QuoteChar(data.GetType(), true), TypeHelper.GetStartWildCard(matchType), TypeHelper.CastTypeToString(data), TypeHelper.GetEndWildCard(matchType), TypeHelper.QuoteChar(data.GetType(), false));
							}
						}
						else
						{
							outWhere = string.Format("[{0}].[{1}] IS {2} NULL", outTableName, outColumnName, TypeHelper.GetNotStatement(matchType));
						}

					}
					else 
					{
						string j;
						if (!relation.ChildIsParent)
						{
							j = string.Format(selectMatch, relation.ChildAlias, relation.ChildColumn, relation.ParentAlias, relation.ParentColumn);
						}
						else
						{
							// When ChildIsParent is set, the aliases swap while the columns keep
							// their roles.
							j = string.Format(selectMatch, relation.ParentAlias, relation.ChildColumn, relation.ChildAlias, relation.ParentColumn);
						}
						if(!joins.Contains(j))
						{
							joins.Add(j);
							joinsString += j;
						}
					}
				}
				return outWhere + joinsString;
			}
			/// <summary>
			/// Quotes each element through TypeHelper and joins the results with commas. An empty
			/// array or collection, or data that is neither, gives "null", which renders as IN
			/// (null).
			/// </summary>
			public string CastArrayToString(object data)
			{
				string returnValue = "null";
				
				if (data is Array)
				{
					Array arrayData = data as Array;
					if(arrayData.Length == 0)
						return returnValue;

					string allValues = "";
					foreach(object item in arrayData)
					{
						allValues += string.Format("{0}{1}{2},", TypeHelper.QuoteChar(item.GetType(), true), TypeHelper.CastTypeToString(item), TypeHelper.QuoteChar(item.GetType(), false));
					}
					allValues = allValues.Substring(0, allValues.Length -1);
					return allValues;
				}
				else if (data is ICollection)
				{
					ICollection collectionData = data as ICollection;
					if(collectionData.Count == 0)
						return returnValue;

					string allValues = "";
					foreach(object item in collectionData)
					{
						allValues += string.Format("{0}{1}{2},", TypeHelper.QuoteChar(item.GetType(), true), TypeHelper.CastTypeToString(item), TypeHelper.QuoteChar(item.GetType(), false));
					}
					allValues = allValues.Substring(0, allValues.Length -1);
					return allValues;
				}
				else 
				{
					return returnValue;
				}


			}
		}
        
		/// <summary>
		/// AndCriteria and OrCriteria hold Criteria or nested groups. Both lists render inside one
		/// pair of parentheses, with AND items grouped first and OR items after them.
		/// </summary>
		public class CriteriaGroup 
		{
			private ArrayList AndCriteria;

			private ArrayList OrCriteria;

			public CriteriaGroup()
			{
				AndCriteria = new ArrayList();
				OrCriteria = new ArrayList();
			}


			/// <summary>
			/// Returns an empty, unattached group. It takes effect only once passed to And or Or.
			/// </summary>
			public CriteriaGroup NewGroup() 
			{
				CriteriaGroup criteriaGroup =  new CriteriaGroup();
				return criteriaGroup;
			}

			public void Clear()
			{
				AndCriteria.Clear();
				OrCriteria.Clear();
			}
		
			private void CheckDataMatch(MatchType matchType, object data)
			{
			}

			/// <summary>
			/// Requires a non-empty path whose last relation has an empty ChildTable or
			/// ChildColumn. The path must also start at the same table as the first And criterion
			/// and the first Or criterion already added.
			/// </summary>
			private void CheckJoinPath(JoinPathRelation joinPath)
			{
				if (joinPath.RelationList.Count == 0) 
				{
					throw (new ArgumentException("Invalid JoinPath. JoinPath must end at a column name."));
				}
				Relation r = (joinPath.RelationList[joinPath.RelationList.Count-1] as Relation);
				if (r.ChildColumn.Length != 0 && r. ChildTable.Length != 0) 
				{
					throw (new ArgumentException("Invalid JoinPath. JoinPath must end at a column name."));
				}

				string joinPathStart = null;
				string andStart = null;
				string orStart = null;
				
				if(this.AndCriteria.Count > 0
					&& ((Criteria)this.AndCriteria[0]).JoinPath.RelationList.Count > 0)
				{
					Relation r2 = (Relation)((Criteria)this.AndCriteria[0]).JoinPath.RelationList[0];
					if (r2.ChildIsParent)
					{
						andStart = r2.ChildTable;
					}
					else
					{
						andStart = r2.ParentTable;
					}
				}
				if(this.OrCriteria.Count > 0
					&& ((Criteria)this.OrCriteria[0]).JoinPath.RelationList.Count > 0)
				{
					Relation r2 = (Relation)((Criteria)this.OrCriteria[0]).JoinPath.RelationList[0];
					if (r2.ChildIsParent)
					{
						orStart = r2.ChildTable;
					}
					else
					{
						orStart = r2.ParentTable;
					}
				}
				// The start table is computed only when an earlier criterion gives a table to
				// compare against.
				if(andStart != null || orStart != null)
				{
					Relation r2 = (Relation)joinPath.RelationList[0];
					if (r2.ChildIsParent)
					{
						joinPathStart = r2.ChildTable;
					}
					else
					{
						joinPathStart = r2.ParentTable;
					}
				}
				foreach(Relation r2 in joinPath.RelationList)
				{
				}
				if(andStart != null && joinPathStart != andStart)
				{
					throw (new ArgumentException("Invalid JoinPath. JoinPath must start at " + andStart + ", not " + joinPathStart + "."));
				}
				if(orStart != null && joinPathStart != orStart)
				{
					throw (new ArgumentException("Invalid JoinPath. JoinPath must start at " + orStart + ", not " + joinPathStart + "."));
				}
			}

			public CriteriaGroup And(JoinPathRelation JoinPath, object data, MatchType matchType)
			{
				CheckJoinPath(JoinPath);
				CheckDataMatch(matchType, data);
				this.AndCriteria.Add(new Criteria(JoinPath, data, matchType));
				return this;
			}
			/// <summary>
			/// Exact is the match type used when none is given.
			/// </summary>
			public CriteriaGroup And(JoinPathRelation JoinPath, object data)
			{
				CheckJoinPath(JoinPath);
				CheckDataMatch(MatchType.Exact, data);
				return And(JoinPath, data, MatchType.Exact);
			}

			public CriteriaGroup Or(JoinPathRelation JoinPath, object data, MatchType matchType)
			{
				CheckJoinPath(JoinPath);
				CheckDataMatch(matchType, data);
				this.OrCriteria.Add(new Criteria(JoinPath, data, matchType));
				return this;
			}
			public CriteriaGroup Or(JoinPathRelation JoinPath, object data)
			{
				CheckJoinPath(JoinPath);
				CheckDataMatch(MatchType.Exact, data);
				return Or(JoinPath, data, MatchType.Exact);
			}
			/// <summary>
			/// Nested groups are added without CheckJoinPath, so their start tables are not
			/// compared with this group's.
			/// </summary>
			public CriteriaGroup And(CriteriaGroup cg)
			{
				this.AndCriteria.Add(cg);
				return this;
			}

			public CriteriaGroup Or(CriteriaGroup cg)
			{
				this.OrCriteria.Add(cg);
				return this;
			}


			/// <summary>
			/// Flattens the And criteria and then the Or criteria, depth-first through nested
			/// groups. CreateSqlForRoot uses the list to collect join tables.
			/// </summary>
			[EditorBrowsableAttribute(EditorBrowsableState.Never)] 
			public Criteria[] GetCriteria()
			{
				ArrayList tempList = new ArrayList();
				foreach (object o in this.AndCriteria)
				{
					if (o is Criteria)
					{
						tempList.Add(o);
					}
					if (o is CriteriaGroup)
					{
                        tempList.AddRange(((CriteriaGroup)o).GetCriteria());
					}
				}
				foreach (object o in this.OrCriteria)
				{
					if (o is Criteria)
					{
						tempList.Add(o);
					}
					if (o is CriteriaGroup)
					{
						tempList.AddRange(((CriteriaGroup)o).GetCriteria());
					}
				}
				return (Criteria[])tempList.ToArray(typeof(Criteria));
			}
			[EditorBrowsableAttribute(EditorBrowsableState.Never)] 
			public override string ToString() 
			{
				return ToString(new System.Collections.ArrayList());
			}
			[EditorBrowsableAttribute(EditorBrowsableState.Never)] 
			public string ToString(System.Collections.ArrayList joins)
			{
				string result = "";
				result += "(";
				if (this.AndCriteria.Count > 0)
				{
					result += "(";
					for(int ix=0; ix<this.AndCriteria.Count; ix++)
					{
						object o = this.AndCriteria[ix];
						if (o is CriteriaGroup)
						{
							result += ((CriteriaGroup)o).ToString(joins);
						}
						else if (o is Criteria)
						{
							result += ((Criteria)o).ToString(joins);
						}
						else 
						{
							result += o.ToString();
						}
						if(ix+1 < this.AndCriteria.Count)
						{
							result += "\n\tAND\t";
						}
					}
					result += ") ";
				}

				if (this.OrCriteria.Count > 0)
				{
					if (this.AndCriteria.Count > 0)
					{
						result += " OR ";
					}
					for(int ix=0; ix<this.OrCriteria.Count; ix++)
					{
						object o = this.OrCriteria[ix];
						// Each Or item gets its own parentheses. With And items a, b and Or item
						// c, the result is "((a\n\tAND\tb)  OR (c) )".
						result += "(" + o.ToString() + ") ";
						if(ix+1 < this.OrCriteria.Count)
						{
							result += "\n\tOR\t";
						}
					}
				}
				result += ")";
				return result;
			}
		}
		#endregion
	}
}
