namespace OrmLib
{
    using System;
    using System.Collections;
    using System.Collections.Specialized;
    using System.Data.SqlClient;
    using System.Text.RegularExpressions;


	///<summary>Validates various types of common data such as email, credit card numbers, etc.</summary>
    public class Validator
    {
        /// <summary>
        /// The whole stripped input must be 13 to 16 digits.
        /// </summary>
        private static Regex regexCreditCard = new Regex(@"^\d{13,16}$");
        /// <summary>
        /// Allowed characters are '*', '-', '_', '!' and word characters, 6 to 30 of them.
        /// </summary>
        private static Regex regexPassword = new Regex(@"[\*\-_\w!]{6,30}", RegexOptions.IgnoreCase);

        public Validator()
        {
        }

		///<summary>This simply checks length at the moment.</summary>
		public static bool ValidateCreditCard(string cardNumber)
		{
			if (cardNumber == null || cardNumber == "" )
			{
				return false;
			}

			cardNumber = cardNumber.Replace(" ",""); //strip out all spaces

			cardNumber = cardNumber.Replace("-",""); //strip out all dashes

			if (regexCreditCard.Match(cardNumber).Length>0)
			{
				return true;
			}
			
			return false;
		}
        
		///<summary>This method verifies the strength of the passwords being passed in and compares to ensure they are the same.</summary>
		///<returns>ArrayList of errors containing the keys that represent the current language that failed to pass validation</returns>
        public static ArrayList IsValidPassword(string password, string retypePassword, StringDictionary currentLang)
        {
			// Every failed check adds its message, so several errors can come back together. A key
			// missing from currentLang adds null.
			ArrayList results = new ArrayList();
			Match m = regexPassword.Match(password);
            if (password.Trim() == "")
            {
                results.Add(currentLang["Error.SelectPassword"]);
            }

            // The first match must cover the whole password. Any disallowed character, fewer than
            // 6 chars or more than 30 chars makes it shorter. An empty password passes this check.
            if (m.Length < password.Length)
            {
                results.Add(currentLang["Error.InvalidPassword"]);
            }

            if (retypePassword.Trim() == "")
            {
                results.Add(currentLang["Error.SelectSecondPassword"]);
            }

            if (password != retypePassword)
            {
				results.Add(currentLang["Error.SelectPasswordsNotMatch"]);
            }

			return results;
        }

		/// <summary>
		/// Validates that the passed value is a valid numeric value.
		/// </summary>
		public static bool IsNumeric(string input)
		{
			try
			{
				// Uses the current culture with thousands separators and exponents allowed, so
				// "1,000" and "1e5" can pass. Null input returns false.
				double.Parse(input);
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Validates that the passed value is a valid date.
		/// </summary>
		public static bool IsDate(string date)
		{
			try
			{
				// The accepted formats depend on the current thread culture.
				DateTime.Parse(date);
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Returns true if input contains only alphabetical characters.
		/// </summary>
		public static bool IsAlphaOnly(string input)
		{
			if(input == null)
			{
				return false;
			}

			Regex noAlphaValuesRegex = new Regex("[^a-z]+", RegexOptions.IgnoreCase);
			// Only ASCII letters count. An empty string has nothing to reject, so it returns true.
			if(noAlphaValuesRegex.IsMatch(input))
			{
				return false;
			}

			return true;
		}
    }
}
