using System;
using System.Text.RegularExpressions;

namespace OrmLib
{
	///<summary>Handy class for storing something in NamePart@DomainPart format, and merging it back together and other various email specific operations.</summary>
	[System.ComponentModel.EditorBrowsableAttribute( System.ComponentModel.EditorBrowsableState.Never )]
	public class Email
	{
		private string _NamePart;
		private string _DomainPart;

		///<summary>Creates an empty email object</summary>
		public Email()
		{
			_NamePart = "";
			_DomainPart = "";
		}

		///<summary>Creates an email object from the email passed</summary>
		public Email(string email)
		{
			// Throws when there is no '@'. Text after a second '@' is dropped, so "a@b@c" gives
			// name "a" and domain "b".
			this._NamePart = email.Split('@')[0];
			this._DomainPart = email.Split('@')[1];
		}

		///<summary>The part of the email before (minus) the @.domain.com</summary>
		public string NamePart
		{
			get
			{
				return _NamePart;
			}

			set
			{
				_NamePart = value;
			}
		}

		///<summary>The part of the email after (minus) the name@</summary>
		public string DomainPart
		{
			get
			{
				return _DomainPart;
			}

			set
			{
				_DomainPart = value;
			}
		}

		///<summary>NamePart@ only, no domain information.</summary>
		public string FilePart
		{
			get
			{
				return _NamePart + "@";
			}
		}

		///<summary>Reverses the doman level so you can have a folder structure.  e.g. "yahoo.com" becomes "com\yahoo"</summary>
		public string PathPart
		{
			get
			{
				string retVal = "";

				retVal = _DomainPart;
				// Example: "mail.example.com" becomes "com\example\mail".
				string[] domainParts = retVal.Split('.');
				int domainCount = domainParts.Length - 1;
				retVal = "";
				for (int i = domainCount; i >= 0; i--)
				{
					retVal += domainParts[i] + "\\";
				}
				retVal = retVal.TrimEnd('\\');

				return retVal;
			}
		}

		///<summary>Retrieves or sets the email address as set in the constructor</summary>
		public string EmailAddress
		{
			get
			{
				// An empty name part returns "" even when a domain is set.
				if (_NamePart == "")
				{
					return "";
				}
				else
				{
					return _NamePart + "@" + _DomainPart;
				}
			}

			set
			{
				this._NamePart = value.Split('@')[0];
				this._DomainPart = value.Split('@')[1];
			}
		}

		///<summary>Regex is CASE INSENSITIVE.</summary>
		///<returns>True if a valid email address, false if an invalid email address!</returns>
		public static bool ValidateEmail(string email)
		{
			Regex r = new Regex(@"[a-z]{1}[\w\-+._]{0,63}@([a-z]{1,64}\.){0,1}[a-z0-9]{1,64}\.[a-z]{2,4}", RegexOptions.IgnoreCase);
			Match m = r.Match(email);
			// The match must span the whole input, so no surrounding text is allowed. An empty
			// string fails.
			if ((m.Length == email.Length) && (email.Length > 0))
			{
				return true;
			}
			else
			{
				return false;
			}
		}

		///<summary>Regex is CASE INSENSITIVE.</summary>
		///<returns>True if a valid email address, false if an invalid email address!</returns>
		public static bool ValidateEmailLenient(string email)
		{
			// \w already includes digits and '_'. Any number of dot-separated parts is accepted.
			Regex r = new Regex(@"[\w\d\-_\.]+@[\w\d\-_\.]+\.[\w]+", RegexOptions.IgnoreCase);
			Match m = r.Match(email);
			if ((m.Length == email.Length) && (email.Length > 0))
			{
				return true;
			}
			else
			{
				return false;
			}
		}

		///<summary>Validates lots or emails and returns an array of valid emails or null if one or more emails is invalid</summary>
		public static string[] ValidateMultipleEmails(string emailList)
		{
			// Comma is not a separator.
			char[] emailSeparators = {';', ':', ' ', '\t', '\n', '\r'};
			string[] emails = emailList.Split(emailSeparators);
			string[] retVal = new string[emails.Length];
			
			int i =0;
			foreach (string emailtoCheck in emails)
			{
				// Empty pieces from repeated separators stay in the result as "". One invalid
				// address makes the whole result null.
				if (emailtoCheck != "" && !ValidateEmailLenient(emailtoCheck))
				{
					return null;
				}
				else
				{
					retVal[i++] = emailtoCheck;
				}
			}
			
			return retVal;
		}

		///<summary>Validates lots or emails and returns an array of invalid emails or an empty string array</summary>
		public static string[] ValidateArrayOfEmails(string[] emailList)
		{
			System.Collections.ArrayList retVal = new System.Collections.ArrayList();
			foreach (string emailtoCheck in emailList)
			{
				// Empty entries are skipped, and only the failing addresses are returned.
				if (emailtoCheck != "" && !ValidateEmailLenient(emailtoCheck))
				{
					retVal.Add(emailtoCheck);
				}
			}
			return (string[])retVal.ToArray(typeof(string));
		}
		
		///<summary>Always returns a valid email address with an at sign in it</summary>
		///<returns>EmailAddress</returns>
		public string ToEmailFormat()
		{ 
			if (_NamePart == "")
			{
				return "";
			}
			else
			{
				return _NamePart + "@" + _DomainPart;
			}
		}

		///<summary>Builds a webfriendly format of an email in the form name.domain</summary>
		///<returns>Web Hostname Style Email in the form name.domain format</returns>
		public string ToWebFormat()
		{ 
			if (_NamePart == "")
			{
				return "";
			}
			else
			{
				// Example: "joe" and "example.com" give "joe.example.com".
				return _NamePart + "." + _DomainPart;
			}
		}
	}
}
