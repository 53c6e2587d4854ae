using System.Collections;
using System.Data;
using System.ComponentModel;
using System.Security.Cryptography;
using System.Web.UI;
using System.Web.UI.WebControls;
using OrmLib;

namespace OrmLib
{
	// web form rendering helper
	[EditorBrowsableAttribute(EditorBrowsableState.Never)]
	public class WebHelpers
	{
		private WebHelpers()
		{}

		public static string GenerateRandomString()
		{
			// generate a password
			string p = "";
			// put together a list of readable letters
			char[] letters = 
				{ 'b','c','d','2','f','g','h','3','j','k','m','n','4','p','q','r','s','t','5','v','w','x','y','z' };
			// Builds eight characters from a 24-symbol alphabet that leaves out vowels and
			// look-alike characters such as l, 0 and 1.
			using (RNGCryptoServiceProvider ran = new RNGCryptoServiceProvider())
			{
				byte[] b = new byte[1];
				for (int i=0; i<8; i++)
				{
					// reject values that would bias the selection
					do
					{
						ran.GetBytes(b);
					} while (b[0] >= 240);
					int a = b[0] % 24;
					char d = letters[a];
					p+=d;
				}
			}
			return p;
		}

		// adds a row to the end of a table, taking a variable number of columns
		public static void AddTableRow(Table t, params object[] values)
		{
			TableRow r = new TableRow();
			int i = 0;

			foreach(object o in values)
			{
				TableCell c = new TableCell();
				// A null or empty value renders as &nbsp; so the cell keeps its height. Any other
				// non-string must be a Control or the cast throws.
				if (o == null)
					c.Text = "&nbsp;";
				else if (o is string && (string) o == "")
					c.Text = "&nbsp;";
				else if (!(o is string))
					c.Controls.Add((Control) o);
				else
					c.Text = (string) o;
				// Each cell copies attributes and alignment from the same-index cell of the first
				// row. That row needs at least as many cells as values.
				if (t.Rows.Count>0)
				{
					c.CopyBaseAttributes(t.Rows[0].Cells[i]);
					c.VerticalAlign = t.Rows[0].Cells[i].VerticalAlign;
					c.HorizontalAlign = t.Rows[0].Cells[i].HorizontalAlign;
				}
				r.Cells.Add(c);
				i++;
			}
			t.Rows.Add(r);
		}

		// this hash allows quick comparison between selected list items and
		// their values (use this function if more than just 1 or 2 iterations
		// through a collection of listitems)
		public static System.Collections.Hashtable GetSelectionsHash(ListItemCollection c)
		{
			System.Collections.Hashtable h= new System.Collections.Hashtable();
			foreach(ListItem l in c)
			{
				if (l.Selected)
					h.Add(l.Value,l.Value);
			}
			return h;
		}

		public static void PopulateList
			(DropDownList list, System.Data.DataTable source, string nameColumn, string valueColumn, string selectedValue)
		{
			list.Items.Clear();
			ListItem i; 
			foreach (DataRow r in source.Rows)
			{
				// Both columns must hold strings, because DBNull fails the cast.
				i = new ListItem( (string) r[nameColumn], (string) r[valueColumn]);
				if (selectedValue == (string) r[valueColumn])
					i.Selected = true;
				list.Items.Add(i);
			}
		}

		//populates a drop down list using a collection of names and values
		//names can alter be values too if that's what you want 
		public static void PopulateList
			( DropDownList list, ICollection namesValues, string selectedItem )
		{
			PopulateListNameValues( list, namesValues, namesValues, selectedItem );
		}

		//populates a drop down list using two collections (of names and values)
		public static void PopulateListNameValues
			( DropDownList list, ICollection names, ICollection values, string selectedItem )
		{
			ArrayList namesList = new ArrayList(names);
			ArrayList valuesList = new ArrayList(values);
			list.Items.Clear();

			// The loop runs over names, so values must have at least as many items.
			for( int i=0; i < names.Count; i++ )
			{
				ListItem item = new ListItem( (string)namesList[i], (string)valuesList[i] );
				if ((string)valuesList[i] == selectedItem)
					item.Selected = true;
				list.Items.Add( item );
			}
		}

		// currently supports textboxes and dropdown lists
		public static string GetControlSelections ( System.Web.UI.Page page, string name )
		{
			Control c = page.FindControl(name);
			if ( c is TextBox )
				return ((TextBox)c).Text;
			else if ( c is DropDownList )
				return ((DropDownList)c).SelectedItem.Value;
			return "";
		}

		// currently supports textboxes and dropdown lists
		public static void PopulateControlSelections ( System.Web.UI.Page page, string name, string value )
		{
			Control c = page.FindControl(name);
			if ( c is TextBox )
				((TextBox)c).Text=value;
			else if ( c is DropDownList )
			{
				DropDownList d = (DropDownList)c;
				d.ClearSelection();
				foreach(ListItem l in d.Items)
				{
					if ( l.Value == value ) 
					{
						l.Selected = true;
						// Only the first item with a matching value is selected.
						break;
					}
				}
			}
		}
	}
}
