namespace OrmLib
{
	using System;
    using System.Collections;
    using System.IO;
    using System.Web;
    using System.Text.RegularExpressions;
    using System.Text;
    using System.Reflection;
	
	[System.ComponentModel.EditorBrowsableAttribute( System.ComponentModel.EditorBrowsableState.Never )]
	public class FileTools
	{
		///<summary>This class is completely static and should not be instantiated.</summary>
		private FileTools()
		{}
		
		///<summary>Returns the contents of a file as a string.</summary>
		public static string ToString(string fileName)
		{
            // FileShare.ReadWrite lets this open a file that another process still has open for
            // writing. ISO-8859-1 maps each byte to exactly one char, so no input byte is rejected
            // or merged.
            FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
            StreamReader sr = new StreamReader(fs, System.Text.Encoding.GetEncoding("ISO-8859-1"));
			string content = sr.ReadToEnd();
			sr.Close();
			fs.Close();
			
			return content;
		}
		
		///<summary>Returns the contents of a file as an array of type byte.</summary>
		public static Byte[] ToByteArray(string fileName)
		{
            FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read);
			BinaryReader Reader = new BinaryReader(fs);
			// The cast to int means this reads at most int.MaxValue bytes, so files of 2 GB or
			// more are not supported.
			byte[] buffer = Reader.ReadBytes((int)fs.Length);
			Reader.Close();
			fs.Close();
			
			return buffer;
		}
		
        ///<summary>Creates a config shaped system.Collections.Hashtable map out of a line delimited config file</summary>
		public static Hashtable ToConfigMap(string fileName)
		{
            FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
			StreamReader sr = new StreamReader(fs);
			string content = sr.ReadToEnd();
			sr.Close();
			fs.Close();

			// An entry is read only if it ends with \r\n, so a last line without a trailing
			// newline is skipped. The key is the text before the first '=' and the value is the
			// rest of the line. For example, "a=b=c\r\n" gives key "a" and value "b=c". A line
			// without '=' is skipped.
			Regex r = new Regex("(?<key>[^=\\r\\n]*)=(?<value>.*)\\r\\n");
			Match m = r.Match(content);
			Hashtable configMap = new Hashtable();

			// A failed match has length 0, which ends the loop.
			while (m.Length > 0)
			{
				// Hashtable.Add throws on a duplicate key, so a key repeated in the file fails the
				// whole call.
				configMap.Add(m.Groups["key"].ToString(), m.Groups["value"].ToString());
				m=m.NextMatch();
			}

			return configMap;
		}
		
		///<summary>Overwrites a file with a string.</summary>
		public static void OverwriteFile(string fileName, string newData)
		{
			// FileMode.Create truncates an existing file. FileShare.None keeps other readers out
			// until the stream is closed.
			FileStream fs = new FileStream(fileName, FileMode.Create, FileAccess.Write, FileShare.None);
			StreamWriter sw = new StreamWriter(fs);
			sw.Write(newData);
			sw.Close();
			fs.Close();
		}
		
		///<summary>Overwrites a file with a byte array.</summary>
		public static void OverwriteFile(string fileName, Byte[] newData)
		{
			FileStream fs = new FileStream(fileName, FileMode.Create, FileAccess.Write, FileShare.None);
			BinaryWriter bw = new BinaryWriter(fs);
			bw.Write(newData);
			bw.Close();
			fs.Close();
		}

		public static void CreateFileNoOverWrite(string fileName, string data)
		{
			// ASCII encoding replaces every non-ASCII character with '?'.
			Byte[] bytes = System.Text.Encoding.ASCII.GetBytes(data);
			CreateFileNoOverWrite(fileName, bytes);
		}

		public static void CreateFileNoOverWrite(string fileName, Byte[] data)
		{
			// An existing file is left untouched, and the data is dropped without any error.
			if (!File.Exists(fileName))
			{
				FileStream fs = File.Create(fileName);
				fs.Write(data, 0, data.Length);	
				fs.Close();
			}
		}

        public static Stream Resource2Stream( string fileName, Assembly executingAssembly )
        {
            // Manifest resource names use '.' where the path has '\', so "Images\logo.gif" is
            // looked up as "Images.logo.gif". A missing resource returns null.
            return executingAssembly.GetManifestResourceStream(fileName.Replace("\\","."));
        }

		public static Byte[] Resource2ByteArray(string fileName, Assembly executingAssembly)
		{
			fileName = fileName.Replace("\\",".");
			Stream file = Resource2Stream( fileName, executingAssembly );			
			if (file!=null)
			{
				Byte[] b = new Byte[file.Length];

				// Copies the stream one byte at a time, for exactly file.Length bytes.
				for(long readByte=0;readByte < file.Length; readByte++)
				{
					b[readByte] = (Byte)file.ReadByte();
				}
				file.Close();
				return b;
			}
			return null;
		}

		public static string Resource2String( string fileName, Assembly executingAssembly )
		{
			// ASCII decoding turns every byte above 127 into '?'.
			return System.Text.Encoding.ASCII.GetString(Resource2ByteArray(fileName, executingAssembly));
		}
		
		///<summary>Parses a Csv file into an typed array as ArrayList.</summary>
		///<param name="fileName">the file to parse</param>
		///<param name="colSeparator">the character that represents a column separator, for example comma or pipe (typically comma)</param>
		///<param name="type">the type the rows should be parsed into</param>
		///<returns>an ArrayList of the type "type"</returns>
		public static ArrayList CsvToArrayOfTypedStruct(string fileName, Char colSeparator, Type type)
		{
			string content = ToString(fileName);

			if (content == null || content.Length == 0)
			{
				return new ArrayList();
			}

			//Assume EOL with the \n and stip out the \r
			content = content.Replace("\r","");
			
			// Quoting is not handled, so a separator inside quotes still splits the field.
			string[] csvRows = content.Split('\n');
			ArrayList tableRows = new ArrayList();

			foreach (string csvRow in csvRows)
			{
				// An empty line anywhere in the file is skipped, not only the last one.
				if (csvRow != null && csvRow.Length>0)
				{ //Assume the last row is always blank, skip it.
					string[] csvCols = csvRow.Split(colSeparator);
					tableRows.Add(csvCols);
				}
			}

			ArrayList retVal = new ArrayList();
			foreach (string[] row in tableRows)
			{
				// The type must have a public parameterless constructor.
				object structure = type.GetConstructor(new Type[]{}).Invoke(new object[]{});
				// The nth column goes into the nth field from GetFields(), and the runtime does
				// not guarantee that order. A row with more columns than fields throws.
				FieldInfo[] fields = type.GetFields();
				for(int i = 0 ; i < row.Length ; ++i)
				{
					// An empty cell leaves the field at its default value.
					if (row[i].Length > 0)
					{				
						if (fields[i].FieldType.IsEnum)
						{
							// Enum names are matched case-insensitively, and an unknown name
							// throws.
							fields[i].SetValue(structure, Enum.Parse(fields[i].FieldType, row[i], true));
						}
						else
						{
							// The raw string is assigned as-is, so a non-enum field must be able
							// to hold a string.
							fields[i].SetValue(structure, row[i]);
						}
					}
				}
				
				if (row.Length > 0)
				{
					retVal.Add(structure);
				}
			}

			return retVal;
		}
	}
}
