using System;
using System.Collections.Specialized;

namespace OrmLib
{
	///<summary>Contains helper functions for parsing strings</summary>
	[System.ComponentModel.EditorBrowsableAttribute( System.ComponentModel.EditorBrowsableState.Never )]
	public class ParseHelper
	{
		private ParseHelper()
		{
		}

		///<summary>Parses the string as an email and returns an email class</summary>
		public static Email ParseEmail(string email)
		{
			// Throws when the text has no '@'.
			return new Email(email);
		}

		///<summary>Puts together to parts of an email into one string</summary>
		///<returns>Returns string full email address as accountName@domainName</returns>
		public static string ToEmail(string accountName, string domainName)
		{
			return accountName + "@" + domainName;
		}

		///<summary>Consistently formats a date for presentation</summary>
		public static string FormatDateString(DateTime d)
		{
			// Both parts follow the current thread culture.
			return d.ToShortDateString() + " " + d.ToLongTimeString();
		}

		///<summary>Pulls text between 2 tags out of one string.</summary>
		///<param name="source">Source is the string to pull the values out of</param>
		///<param name="startTag">The starting tag to pull the text out of</param>
		///<param name="endTag">The ending tag to pull the text out of</param>
		///<param name="includeStartEndTags">Includes the tags to the previous tag or to the beginning of the source string if no previous tag(s) exist</param>
		public static string ExtractTextBetween(string source, string startTag, string endTag, bool includeStartEndTags)
		{
			if (source == null || source.Length <= 0)
			{
				return "";
			}
			
			// Example: for "a<b>x</b>" with tags "<b>" and "</b>", the result is "x" without tags
			// and "<b>x</b>" with them.
			int startPos = source.IndexOf(startTag);
			if (startPos >= 0)
			{
				if (!includeStartEndTags)
				{
					startPos += startTag.Length;
				}
				
				// The end tag is searched for after the start tag when tags are excluded, and from
				// the start tag itself when they are included.
				int endPos = source.IndexOf(endTag, startPos);
				if (endPos >= 0)
				{
					if (includeStartEndTags)
					{
						endPos += endTag.Length;
					}
				}
				else
				{
					// Without an end tag the text runs to the end of the source.
					endPos = source.Length;
				}
				
				string retVal = source.Substring(startPos, endPos - startPos);
				return retVal;
			}

			// When the start tag is absent, the source comes back unchanged.
			return source;
		}

		///<summary>Parses a query string into its string key value pairs.</summary>
		///<param name="command">Any url part after a ? e.g. navigation.aspx?character=one the command is all the stuff after the character=one part</param>
		///<returns>StringDictionary of key value pairs</returns>
		public static StringDictionary ParseQueryString(string command)
		{	
			string key = "";
			string value = "";
			
			if (command.IndexOf('&') == 0)
			{
				command = command + "&";
			}
			
			StringDictionary parms = new StringDictionary();
			foreach (string nameValuePair in command.Split('&'))
			{
				// The check is "> 0", so a pair that starts with '=' such as "=x" is kept whole as
				// the key with an empty value. Only the text between the first and second '='
				// becomes the value. No URL decoding is done.
				if (nameValuePair.IndexOf('=') > 0)
				{
					key = nameValuePair.Split('=')[0];
					value = nameValuePair.Split('=')[1];
				}
				else if (nameValuePair.Length > 0)
				{
					key = nameValuePair;
					value = "";	
				}

				if (key == null)
				{
					key="";
				}

				if (value == null)
				{
					value="";
				}

				// The first occurrence of a key wins. StringDictionary compares keys
				// case-insensitively, so for "A=1&a=2" only "1" is kept.
				if (!parms.ContainsKey(key))
				{
                    parms.Add(key, value);
				}
			}
			return parms;
		}
	}
}
