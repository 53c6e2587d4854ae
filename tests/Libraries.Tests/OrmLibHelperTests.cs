/*
 * Checks the OrmLib helper classes against fixed inputs: the SQL text of a debug commit,
 * validation, formatting and parsing helpers, file and CSV reading, web control helpers and a
 * batch processor. Cases that depend on culture run under fi-FI through InFinnish, so output that
 * leaks the current culture, such as comma decimals or dotted times, fails. Private and internal
 * members are reached by reflection. Tests that write files use a fresh temp folder and delete it
 * in finally.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Web.UI;
using System.Web.UI.WebControls;
using OrmLib;
using Xunit;

namespace Libraries.Tests
{
	public class OrmLibHelperTests
	{
		// Finnish writes times as 14.25.10 and decimals as 2,5.
		static void InFinnish(Action action)
		{
			CultureInfo old = Thread.CurrentThread.CurrentCulture;
			// The old culture is restored in finally, so later tests on this thread are not left
			// in Finnish.
			Thread.CurrentThread.CurrentCulture = new CultureInfo("fi-FI");
			try { action(); }
			finally { Thread.CurrentThread.CurrentCulture = old; }
		}

		[Fact]
		public void TypeHelperWritesValuesAsSqlLiteralsInTheInsert()
		{
			DataSet ds = new DataSet();
			DataTable t = ds.Tables.Add("T");
			// The columns are C0 to C7, and the second string column is left null.
			foreach (Type type in new Type[] { typeof(int), typeof(bool), typeof(double), typeof(float), typeof(DateTime), typeof(byte[]), typeof(string), typeof(string) })
				t.Columns.Add("C" + t.Columns.Count, type);
			t.PrimaryKey = new DataColumn[] { t.Columns[0] };
			// Each value shows one literal form: true, doubles with fractions, a time with
			// milliseconds, the bytes 10 and 255, an apostrophe and a null.
			t.Rows.Add(7, true, 1.5, 2.5f, new DateTime(2004, 5, 23, 14, 25, 10, 487), new byte[] { 10, 255 }, "O'Brien", null);
			string sql = null;
			InFinnish(() => sql = new DataManagerBase("", ds).CommitAllDebug());
			// Traced: 7; true as 1; 1.5 and 2.5 with points despite fi-FI; the date in style 121
			// with its milliseconds after a colon; the bytes as 0x0AFF; the string N-prefixed with
			// its quote doubled; and null as default.
			Assert.Contains("VALUES\t( 7, 1, 1.5, 2.5, CONVERT(DATETIME,'2004-05-23 14:25:10:487',121), 0x0AFF, N'O''Brien', default)", sql);
			// The debug commit only prints: the row is still to be written.
			Assert.Equal(DataRowState.Added, t.Rows[0].RowState);
			Assert.Equal("NOT LIKE", TypeHelper.GetOperator(MatchType.NotLike));
			// CastTypeToString is private and static, so it is invoked by reflection; a null
			// argument gives the text NULL.
			Assert.Equal("NULL", typeof(TypeHelper).GetMethod("CastTypeToString", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { null }));
		}

		[Fact]
		public void CommitSetsTheNewParentKeyOnChildrenWithTwoColumnKeys()
		{
			DataSet ds = new DataSet();
			DataTable parent = ds.Tables.Add("P");
			parent.Columns.Add("Id", typeof(int)).AutoIncrement = true;
			parent.Columns.Add("Name", typeof(string));
			parent.PrimaryKey = new DataColumn[] { parent.Columns[0] };
			DataTable child = ds.Tables.Add("C");
			child.Columns.Add("A", typeof(int));
			child.Columns.Add("B", typeof(int));
			child.Columns.Add("PId", typeof(int));
			child.PrimaryKey = new DataColumn[] { child.Columns[0], child.Columns[1] };
			ds.Relations.Add("P_C", parent.Columns[0], child.Columns[2]);
			// The null in the AutoIncrement column lets the DataTable assign a key, and p[0]
			// copies that key into the child's PId.
			DataRow p = parent.Rows.Add(null, "x");
			child.Rows.Add(1, 2, p[0]);
			string sql = new DataManagerBase("", ds).CommitAllDebug();
			// Because the parent's key is assigned only when written, the commit must update the
			// child with the new key. Both child key columns appear in the WHERE, joined by AND
			// with line breaks.
			Assert.Contains("UPDATE [C] SET [PId] = @PPKey0 WHERE [A] = 1 AND \n[B] = 2\n", sql);
		}

		[Fact]
		public void ValidatorChecksCardsPasswordsNumbersDatesAndLetters()
		{
			// Spaces and dashes inside the 16 digits are accepted; 8 digits, surrounding text and
			// 20 digits are not.
			Assert.True(Validator.ValidateCreditCard("4111 1111-1111 1111"));
			Assert.False(Validator.ValidateCreditCard("4111 1111"));
			Assert.False(Validator.ValidateCreditCard("no 4111111111111 card"));
			Assert.False(Validator.ValidateCreditCard("41111111111111111111"));
			StringDictionary lang = new StringDictionary();
			lang["Error.InvalidPassword"] = "invalid";
			lang["Error.SelectPasswordsNotMatch"] = "differ";
			Assert.Empty(Validator.IsValidPassword("secret_1", "secret_1", lang));
			// Both messages come back in this order, looked up in lang under the two error keys.
			Assert.Equal(new object[] { "invalid", "differ" }, Validator.IsValidPassword("sec ret", "other1", lang).ToArray());
			Assert.True(Validator.IsNumeric("12.5"));
			Assert.False(Validator.IsNumeric("12a"));
			Assert.True(Validator.IsDate("2004-05-23"));
			Assert.False(Validator.IsDate("no date"));
			Assert.True(Validator.IsAlphaOnly("Karaoke"));
			Assert.False(Validator.IsAlphaOnly("Kara oke"));
		}

		[Fact]
		public void FormatterGivesDollarsAndHex()
		{
			Assert.Equal("$1,234.50", Formatter.FormatCurrency(1234.5m));
			Assert.Equal("1,234.50", Formatter.FormatCurrencyNoDollar(1234.5m));
			// A negative amount is put in parentheses instead of taking a minus sign.
			Assert.Equal("(1,234.50)", Formatter.FormatCurrencyNoDollar(-1234.5m));
			// Each byte gives two uppercase hex digits: 0 gives 00, 16 gives 10 and 127 gives 7F.
			Assert.Equal("00107F", Formatter.ToHex(new byte[] { 0, 16, 127 }));
		}

		[Fact]
		public void ParseHelperSplitsEmailsTagsAndQueryStrings()
		{
			Assert.Equal("example.com", ParseHelper.ParseEmail("joe@example.com").DomainPart);
			Assert.Equal("joe@example.com", ParseHelper.ToEmail("joe", "example.com"));
			Assert.Equal("x", ParseHelper.ExtractTextBetween("a<b>x</b>", "<b>", "</b>", false));
			Assert.Equal("<b>x</b>", ParseHelper.ExtractTextBetween("a<b>x</b>", "<b>", "</b>", true));
			// With no end marker, the text after the start marker is returned.
			Assert.Equal("x", ParseHelper.ExtractTextBetween("a<b>x", "<b>", "</b>", false));
			// StringDictionary keys ignore case, so A=2 adds no fourth key and a keeps 1; b= and a
			// bare c both give an empty string.
			StringDictionary parms = ParseHelper.ParseQueryString("a=1&b=&A=2&c");
			Assert.Equal("1", parms["a"]);
			Assert.Equal("", parms["b"]);
			Assert.Equal("", parms["c"]);
			Assert.Equal(3, parms.Count);
		}

		[Fact]
		public void EmailSplitsValidatesAndFormats()
		{
			Email email = new Email("joe@mail.example.com");
			// PathPart joins the domain labels in reverse with backslashes; ToWebFormat turns the
			// @ into a dot.
			Assert.Equal(@"com\example\mail", email.PathPart);
			Assert.Equal("joe.mail.example.com", email.ToWebFormat());
			Assert.True(Email.ValidateEmail("joe@example.com"));
			Assert.False(Email.ValidateEmail("joe@example"));
			Assert.Equal(new string[] { "a@b.com", "c@d.org" }, Email.ValidateMultipleEmails("a@b.com;c@d.org"));
			// One bad entry makes the whole list give null.
			Assert.Null(Email.ValidateMultipleEmails("a@b.com bad"));
			// Only invalid entries come back, and the empty string is not counted as one.
			Assert.Equal(new string[] { "bad" }, Email.ValidateArrayOfEmails(new string[] { "a@b.com", "", "bad" }));
		}

		/// <summary>
		/// CsvToArrayOfTypedStruct fills these fields from the columns in order, parsing Match as a
		/// MatchType.
		/// </summary>
		public class Row { public string Name; public MatchType Match; }

		[Fact]
		public void FileToolsReadsWritesConfigAndCsv()
		{
			string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
			Directory.CreateDirectory(dir);
			try
			{
				string file = Path.Combine(dir, "a.txt");
				// The line a=b=c splits at its first = only, giving b=c; the blank line and note,
				// which has no =, add no entry.
				FileTools.OverwriteFile(file, "a=b=c\r\n\r\nnote\r\nd=e\r\nlast=x");
				Hashtable map = FileTools.ToConfigMap(file);
				Assert.Equal("b=c", map["a"]);
				Assert.Equal("e", map["d"]);
				Assert.Equal(2, map.Count);
				// An existing file is left unchanged, as the next assert shows.
				FileTools.CreateFileNoOverWrite(file, "other");
				Assert.Equal("a=b=c\r\n\r\nnote\r\nd=e\r\nlast=x", FileTools.ToString(file));
				FileTools.OverwriteFile(file, new byte[] { 1, 2 });
				Assert.Equal(new byte[] { 1, 2 }, FileTools.ToByteArray(file));
				// The blank line gives no row; the lowercase startswith still parses, the empty
				// field of two gives Exact, and a lone \n ends a line.
				FileTools.OverwriteFile(file, "one,startswith\r\n\r\ntwo,\n");
				ArrayList rows = FileTools.CsvToArrayOfTypedStruct(file, ',', typeof(Row));
				Assert.Equal(2, rows.Count);
				Assert.Equal(MatchType.StartsWith, ((Row)rows[0]).Match);
				Assert.Equal("two", ((Row)rows[1]).Name);
				Assert.Equal(MatchType.Exact, ((Row)rows[1]).Match);
			}
			finally { Directory.Delete(dir, true); }
		}

		[Fact]
		public void GeneratorGivesEightCharactersWithoutVowels()
		{
			string s = Generator.GenerateRandomString();
			// Eight lowercase characters from the digits 1 to 5 and consonants; the WebHelpers
			// version below also leaves out l and 1.
			Assert.Matches("^[1-5b-df-hj-np-tv-z]{8}$", s);
		}

		[Fact]
		public void ObjectPropertyComparerSortsByPropertyWithNullsFirst()
		{
			ArrayList list = new ArrayList { new Email("b@x.com"), new Email(), new Email("a@y.com") };
			list.Sort(new ObjectPropertyComparer("NamePart"));
			// The Email made without an address has the empty NamePart, which sorts before a and
			// b.
			Assert.Equal(new object[] { "", "a", "b" }, new object[] { ((Email)list[0]).NamePart, ((Email)list[1]).NamePart, ((Email)list[2]).NamePart });
			((Email)list[0]).NamePart = null;
			// A null property value compares as less than an empty string.
			Assert.Equal(-1, new ObjectPropertyComparer("NamePart").Compare(list[0], list[1]));
		}

		[Fact]
		public void WebHelpersFillTablesAndLists()
		{
			Assert.Matches("^[b-df-hj-km-np-tv-z2-5]{8}$", WebHelpers.GenerateRandomString());
			Table t = new Table();
			WebHelpers.AddTableRow(t, "a", null);
			// The second row's value cell is expected to be right-aligned after this one is, and
			// an empty value shows as a non-breaking space.
			t.Rows[0].Cells[1].HorizontalAlign = HorizontalAlign.Right;
			WebHelpers.AddTableRow(t, "b", "");
			Assert.Equal("&nbsp;", t.Rows[1].Cells[1].Text);
			Assert.Equal(HorizontalAlign.Right, t.Rows[1].Cells[1].HorizontalAlign);
			DropDownList list = new DropDownList();
			WebHelpers.PopulateListNameValues(list, new[] { "One", "Two" }, new[] { "1", "2" }, "2");
			Assert.Equal("Two", list.SelectedItem.Text);
			Hashtable selected = WebHelpers.GetSelectionsHash(list.Items);
			Assert.True(selected.ContainsKey("2") && selected.Count == 1);
			Page page = new Page();
			list.ID = "numbers";
			page.Controls.Add(list);
			// The control is found by its ID on the page, and selecting 1 leaves 2 unselected.
			WebHelpers.PopulateControlSelections(page, "numbers", "1");
			selected = WebHelpers.GetSelectionsHash(list.Items);
			Assert.True(selected.ContainsKey("1") && selected.Count == 1);
		}
	
		[Fact]
		public void PropertyDescriptorReportsAPropertyWithoutSetterReadOnly()
		{
			MethodInfo get = typeof(DataManagerBase).Assembly.GetType("OrmLib.GenericPropertyDescriptor").GetMethod("GetProperty", BindingFlags.NonPublic | BindingFlags.Static);
			// PathPart has no setter, so its descriptor must be read-only.
			Assert.True(((PropertyDescriptor)get.Invoke(null, new object[] { typeof(Email).GetProperty("PathPart") })).IsReadOnly);
		}

		/// <summary>
		/// This writes a private instance field by name; a misspelt name makes GetField return
		/// null, and SetValue then throws NullReferenceException.
		/// </summary>
		static void Set(object o, string field, object value)
		{
			o.GetType().GetField(field, BindingFlags.NonPublic | BindingFlags.Instance).SetValue(o, value);
		}

		[Fact]
		public void SqlBatchProcessorQueuesInvariantDatesAndReleasesItsLock()
		{
			// No server here, so the processor is made without its constructor's database calls.
			SqlBatchProcessor processor = (SqlBatchProcessor)System.Runtime.Serialization.FormatterServices.GetUninitializedObject(typeof(SqlBatchProcessor));
			// The mutex starts unowned and stands in as the processor's file lock.
			Mutex mutex = new Mutex();
			string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
			Directory.CreateDirectory(dir);
			try
			{
				Set(processor, "FileProcessingLock", mutex);
				Set(processor, "TableName", "Jobs");
				Set(processor, "BatchStatusColumnName", "Status");
				Set(processor, "BatchUpdate", new FileInfo(Path.Combine(dir, "Jobs.batch")));
				DataTable t = new DataTable();
				t.Columns.Add("Status", typeof(string));
				t.Columns.Add("DateProcessed", typeof(DateTime));
				t.Columns.Add("ID", typeof(int));
				DataRow r = t.Rows.Add("DONE", new DateTime(2004, 5, 23, 14, 25, 10), 3);
				InFinnish(() => processor.UpdateRecord(r));
				// The date is written in invariant ISO 8601 form with a T, not in the Finnish
				// format.
				Assert.Contains("DateProcessed = '2004-05-23T14:25:10'", File.ReadAllText(Path.Combine(dir, "Jobs.batch")));
				// The folder does not exist, so the write fails; ThrowsAny also accepts subclasses
				// such as DirectoryNotFoundException.
				Set(processor, "BatchUpdate", new FileInfo(Path.Combine(dir, "missing", "Jobs.batch")));
				Assert.ThrowsAny<IOException>(() => processor.UpdateRecord(r));
				bool free = false;
				// A mutex still held by the test thread after the failed write would make
				// WaitOne(0) on another thread return false. Taking and releasing it there shows
				// it was freed.
				Thread other = new Thread(() => { free = mutex.WaitOne(0); if (free) mutex.ReleaseMutex(); });
				other.Start();
				other.Join();
				Assert.True(free);
			}
			finally { Directory.Delete(dir, true); }
		}
	}
}
