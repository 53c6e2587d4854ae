/*
 * Builds an eight-character random string from a fixed 26-character table. Each character's
 * position in the table comes from four bytes of a cryptographic random number generator.
 */
namespace OrmLib
{
	using System;
	using System.Security.Cryptography;

	[System.ComponentModel.EditorBrowsableAttribute( System.ComponentModel.EditorBrowsableState.Never )]
	public class Generator
	{
		private Generator()
		{
		}
		
		///<summary>This returns a random 8 character string</summary>
		public static string GenerateRandomString()
		{
			string randomString = "";
			char[] characters = new Char[26] {'1', 'b','c','d','2', 
									   'f','g','h','3', 
									   'j','k','l','m','n','4', 
									   'p','q','r','s','t','5', 
									   'v','w','x','y','z'};

			RNGCryptoServiceProvider randomNumber = new RNGCryptoServiceProvider();
			byte[] randomBytes = new byte[4];
			for(int i = 0; i < 8; i++)
			{
				randomNumber.GetBytes(randomBytes);
				// The four bytes are read as an unsigned 32-bit value and reduced modulo 26, so
				// the index is always 0 to 25. For example, 27 gives index 1, which is 'b'.
				int index = (int)(BitConverter.ToUInt32(randomBytes, 0) % 26);
				char newBit = characters[index];
				randomString += newBit;
			}
			return randomString;
		}
	}
}
