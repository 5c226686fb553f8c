/*
 * Encrypts and decrypts strings with Windows DPAPI for the current user, with Key's bytes as extra
 * entropy and Base64 as the stored text. UnProtect throws for another user's data, a different key
 * or malformed text.
 */
using System;
using System.Security.Cryptography;
using System.Text;

namespace Prilelia.Excelerator.Sage200.Standard
{
	public class DataProtection
	{
		public string Key { get; set; }

		public string Protect(string value)
		{
			byte[] bytes = Encoding.ASCII.GetBytes(value);
			return Convert.ToBase64String(ProtectedData.Protect(bytes, Encoding.ASCII.GetBytes(Key), DataProtectionScope.CurrentUser));
		}

		public string UnProtect(string value)
		{
			byte[] protectedData = Convert.FromBase64String(value);
			return Encoding.ASCII.GetString(ProtectedData.Unprotect(protectedData, Encoding.ASCII.GetBytes(Key), DataProtectionScope.CurrentUser));
		}
	}
}
