using System;
using System.Security.Cryptography;
using System.Text;

namespace Encryption
{
	/// <summary>
	/// DES in CBC mode with PKCS7 padding, under this class's own key. Encrypt makes a new random
	/// vector each time and returns { cipher text in Base64, vector bytes in decimal separated by
	/// spaces }; Decrypt takes the same pair back.
	/// </summary>
	public class Cryptography
	{
		private static readonly byte[] m_bytKey = new byte[] { 71, 65, 82, 86, 79, 86, 65, 78 };

		public string[] Encrypt(string strValue)
		{
			using (DES des = p_CreateDES())
			{
				des.GenerateIV();
				byte[] bytPlain = Encoding.UTF8.GetBytes(strValue);
				byte[] bytCipher = des.CreateEncryptor().TransformFinalBlock(bytPlain, 0, bytPlain.Length);
				string[] strVector = Array.ConvertAll(des.IV, b => b.ToString());
				return new string[] { Convert.ToBase64String(bytCipher), string.Join(" ", strVector) };
			}
		}

		public string Decrypt(string[] pvappEncryptedKey)
		{
			using (DES des = p_CreateDES())
			{
				des.IV = Array.ConvertAll(pvappEncryptedKey[1].Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries), byte.Parse);
				byte[] bytCipher = Convert.FromBase64String(pvappEncryptedKey[0]);
				return Encoding.UTF8.GetString(des.CreateDecryptor().TransformFinalBlock(bytCipher, 0, bytCipher.Length));
			}
		}

		private static DES p_CreateDES()
		{
			DES des = DES.Create();
			des.Mode = CipherMode.CBC;
			des.Padding = PaddingMode.PKCS7;
			des.Key = m_bytKey;
			return des;
		}
	}
}
