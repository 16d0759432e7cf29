/*
 * Turns password strings into encrypted text and back. ACUtilExtended with mode 1 encrypts UTF-16
 * text with Triple DES under a key derived from a fixed passphrase plus a random letter, and
 * prefixes that letter to the Base64 result. Mode 0 reads the first character to choose the cipher
 * and key derivation, then decrypts the rest. ACUtilExtended2 converts an input into mode 1
 * output, whether it arrives as an earlier encrypted value, plain text, or a comma separated list
 * of character codes. A separate XOR byte stream, EncryptStringAscii, scrambles text reversibly,
 * and ACUtilExtended3 emits its result as a list of codes.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections.Concurrent;
using System.Security.Cryptography;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

using Galtarix.RENLETEC.Error;

namespace Galtarix.ACConfiguration
{
	// <summary>
	// This class contains utility methods for configurations procedures  on/from/concerning the XML configuration
	// </summary>
	[Guid("30F4D8B1-D929-4057-AE27-1617AEB883A7")]
	[ClassInterface(ClassInterfaceType.None)]
	[ComVisibleAttribute(true)]
	[CLSCompliantAttribute(true)]
	public class ACConfigUtil : IACConfigUtil
	{
		// Constants
        private const string cm_strPswd = "SECRET_KEY_PLACEHOLDER";
		/// <summary>
		/// Every ACUtilExtended call must pass exactly this value as strInit, or IsInvalid makes it
		/// return an empty string.
		/// </summary>
		private const string cm_strInit = "SECRET_INIT_PLACEHOLDER";
		private const string cm_strMD5 = "MD5";
		private const string cm_strSHA1 = "SHA1";
		/// <summary>
		/// Not a hash name handed to a library: DeriveKeyAndDecrypt treats it as the marker for
		/// Rfc2898DeriveBytes.
		/// </summary>
		private const string cm_strSHA2 = "SHA2";

		/// <summary>
		/// Mode values accepted in ACUtilExtended's nLen; any other value yields an empty string.
		/// </summary>
		private const int cm_nEncrypt = 1;
		private const int cm_nDecrypt = 0;

		private const byte nUNICODE_CHAR_LEN = 255;
		private const byte nVB_BYTE_MAX = 255;

		/// <summary>
		/// Static cache of keys derived by Rfc2898DeriveBytes for decryption, keyed by the hash
		/// code of passphrase plus letter, so repeated decrypts skip the 1000 iterations.
		/// </summary>
		private static ConcurrentDictionary<int, byte[]> sm_oRfc2898DeriveBytesDictionary =
					new ConcurrentDictionary<int, byte[]>();

		/// <summary>
		/// The same salt array feeds both key derivations, so changing it stops earlier output from
		/// decrypting.
		/// </summary>
		byte[] m_byteSalt = new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 };

		// Private member variables       

        RC2CryptoServiceProvider m_oRC2CryptoService;
        TripleDESCryptoServiceProvider m_oTDESCryptoService;        
		/// <summary>
		/// Created by Init with the provider's IV length; decryption only works with the IV that
		/// encryption used.
		/// </summary>
		byte[] m_byteaIV;
		byte[] m_byteaNewIV;
		/// <summary>
		/// Working key bytes reloaded at every EncryptStringAscii call and changed by each
		/// EncryptByte; m_nPassword is the current index.
		/// </summary>
		byte[] m_nPasswordArray;
        private const string m_strPassword = "SECRET_PASSWORD_PLACEHOLDER";
		int m_nPassword;

        /// <summary>
        /// Wrapper method for the old
        /// extended method variant
        /// </summary>
        /// <remarks></remarks>
		public string ACUtil(int nLen, string strInit, string strSource)
		{
            return ACUtilExtended(nLen, strInit, strSource);
       	} // ACUtil

		/// <summary>
		/// The key stream depends only on the array and the index, never on the input, so applying
		/// it twice restores the original byte.
		/// </summary>
		private byte EncryptByte(byte byIn)
		{
			byIn = (byte)(byIn ^ m_nPasswordArray[m_nPassword]);//将byIn和m_nPasswordArray[m_nPassword]异或之后赋值给byIn
			byIn = (byte)((byIn ^ (m_nPasswordArray[m_nPassword] * m_nPassword)) & 255);//将byIn和(m_nPasswordArray[m_nPassword] * m_nPassword)异或之后,获取低8位赋值给byIn
			if (m_nPassword < m_nPasswordArray.Length - 1)//判断m_nPassword是否小于m_nPasswordArray的长度减1
			{
				// Addition binds tighter than &, so this computes (a + b) & 255; the index then
				// runs 0,1,2,1,2,… for a three-byte array, so entry 0 is used only once.
				m_nPasswordArray[m_nPassword] = (byte)(m_nPasswordArray[m_nPassword] + m_nPasswordArray[m_nPassword + 1] & 255);
				m_nPassword++;
			}
			else
			{
				m_nPasswordArray[m_nPassword] = (byte)(m_nPasswordArray[m_nPassword] + m_nPasswordArray[1] & 255);
				m_nPassword = 1;//将m_nPasswordArray的下标赋值为1
			}
			return byIn;//返回byIn
		}

		private string EncryptStringAscii(string strIn)
		{
			if (strIn.Length == 0) { return strIn; }

			// Reset on each call, so equal inputs give equal outputs and a second pass undoes the
			// first.
			m_nPasswordArray = Encoding.Unicode.GetBytes(m_strPassword);
            m_nPassword = 0;
            var arrIn = Encoding.Unicode.GetBytes(strIn);

            // Only even offsets, the low byte of each little-endian UTF-16 unit, are changed; high
            // bytes stay and the key advances once per character.
            for (var i = 0;i < arrIn.Length; i = i + 2) {
                arrIn[i] = this.EncryptByte(arrIn[i]);
            }

			var strOut=Encoding.Unicode.GetString(arrIn);
			// A NUL result becomes U+0100, so the code list from ACUtilExtended3 carries 256
			// rather than 0; DecryptNumberPwd maps 256 back.
			strOut = strOut.Replace("\0", "Ā");
			return strOut;
		}

		public string ACUtilExtended3(string strInit, string strSource)
		{
			string strOut;
			// Input passes through unchanged unless strInit equals the scrambling password.
			if (strInit == m_strPassword)
				strOut = this.EncryptStringAscii(strSource);
			else
				return strSource;

			var arrCodes = new int[strOut.Length];
			for (var i=0;i<strOut.Length;i++)
			{
				arrCodes[i] = strOut[i];
			}
			var strRes = "";
			// Joins the character codes with commas; for example codes 65 and 256 give "65,256".
			for (var i = 0; i < arrCodes.Length; i++)
			{
				if(i!=(arrCodes.Length-1))
					strRes = strRes + arrCodes[i].ToString() + ",";
				else
					strRes = strRes + arrCodes[i].ToString();
			}
			return strRes;
		}

		private string DecryptNumberPwd(string strPassword)
		{
			string sByteArray = "";
			// Accepts comma separated digit groups, each before a comma limited to six digits; any
			// other input returns an empty string.
			var oMatchExp = new Regex(@"^(\d{1,6},)*\d+$");
			if (oMatchExp.Match(strPassword).Success)
			{
				var passwordAscii = Regex.Split(strPassword, ",", RegexOptions.IgnoreCase);
				foreach (var ascii in passwordAscii)
				{
					char iTemp = (char)Int32.Parse(ascii);
					// Reverses the U+0100 substitution made in EncryptStringAscii.
					if (iTemp == 256) { iTemp = '\0'; }
					sByteArray += iTemp;
				}
			}
			else
				return sByteArray;

			// Applying the same input-independent XOR stream again recovers the original text.
			return this.EncryptStringAscii(sByteArray);
		}

		public string ACUtilExtended2(string strPassword)
		{
			// Empty input stays empty; null throws here.
			if(strPassword.Equals("")) return "";
			string strHash = null;
            SymmetricAlgorithm oCryptoService = null;
			string strRandom = strPassword.Substring(0, 1);
            string cPassword;

			// The first character selects a scheme: q–z, A–F or 0–9, a–p, G–V. A digit list such
			// as "65,256" starts with '6', so it passes this test and reaches the
			// IsKC10EncryptedPassword branch below, which runs before the generic decrypt branch.
			if ((CheckAndSet_SHA2(strRandom, out strHash, out oCryptoService)
                || CheckAndSet_RC2_MD5(strRandom, out strHash, out oCryptoService) 
                || CheckAndSet_FIPS(strRandom, out strHash, out oCryptoService) 
                || CheckAndSet_DES_MD5(strRandom, out strHash, out oCryptoService) || IsKC10EncryptedPassword(strPassword)) == false)
            {
              try
              {
                 // Plain text is scrambled before encryption, so decrypting this result gives the
                 // scrambled form; any failure yields an empty string.
                 cPassword = ACUtilExtended(cm_nEncrypt , cm_strInit, this.EncryptStringAscii(strPassword));
              }
              catch
              {
                  cPassword = string.Empty;
              }
            }
            else if (IsKC10EncryptedPassword(strPassword))
            {
                strPassword = DecryptNumberPwd(strPassword);
                // A code list is unscrambled back to text and encrypted without scrambling again.
                return ACUtilExtended(cm_nEncrypt, cm_strInit, strPassword);
            }
            else
            {
                try
                {
                    // Decrypts and re-encrypts under the current scheme; a decrypt failure, such
                    // as input that is not Base64, falls back to treating the input as plain text.
                    cPassword = ACUtilExtended(cm_nEncrypt, cm_strInit, ACUtilExtended(cm_nDecrypt, cm_strInit, strPassword));
                }
                catch
                {
                    cPassword = ACUtilExtended(cm_nEncrypt, cm_strInit, this.EncryptStringAscii(strPassword));
                }
            }
			return cPassword;
		}

		public string ACUtilExtended(int nLen, string strInit, string strSource)
		{
			if (this.IsInvalid(strInit, strSource))
				return string.Empty;

			if (nLen==cm_nEncrypt)
				return this.EncryptSource(strSource);
            
			if (nLen == cm_nDecrypt)
			{
				// IsInvalid has already rejected empty input, so the first character exists.
				string strRandom = strSource.Substring(0, 1);
				strSource = strSource.Substring(1);
				string strHash = null;
                SymmetricAlgorithm cryptoService = null;

				// The letter ranges do not overlap, so at most one check matches; letters such as
				// W–Z give an empty string.
				if (CheckAndSet_SHA2(strRandom, out strHash, out cryptoService) == false)
					if (CheckAndSet_RC2_MD5(strRandom, out strHash, out cryptoService) == false)
						if (CheckAndSet_FIPS(strRandom, out strHash, out cryptoService) == false)
							if (CheckAndSet_DES_MD5(strRandom, out strHash, out cryptoService) == false)
								return string.Empty;

				try
				{
					// On a CryptographicException the decrypt is retried once with SHA1 and
					// PasswordDeriveBytes; other exceptions propagate.
					return DeriveKeyAndDecrypt(strRandom, strSource, strHash, cryptoService);
				}
				catch(System.Security.Cryptography.CryptographicException)
				{
					// if decryption failed, try the default
					return DeriveKeyAndDecrypt(strRandom, strSource, cm_strSHA1, cryptoService);
				}
			}
			return string.Empty;
		}

        /// <summary>
        /// Checks whether the password is a comma separated list of numbers
        /// </summary>
        /// <remarks></remarks>
        private bool IsKC10EncryptedPassword(string strPassword)
        {
            var oMatchExp = new Regex(@"^(\d{1,6},)*\d+$");
            Match oMatch = oMatchExp.Match(strPassword);
            // Because $ also matches before a final newline, "1,2\n" matches only "1,2"; the
            // equality test rejects it.
            if(!oMatch.Success || !(oMatch.Value.Equals(strPassword)))
            {
                return false;
            }
            return true;
        }
        private bool CheckAndSet_RC2_MD5(string strRandom, out string strHash, out SymmetricAlgorithm oCryptoService)
        {
            // Uppercase A–F and digits select RC2 with MD5 key derivation.
            if ((strRandom[0] <= 'F' && strRandom[0] >= 'A') || (strRandom[0] <= '9' && strRandom[0] >= '0'))
            {
                Init(false);
                strHash = cm_strMD5;
                oCryptoService = this.m_oRC2CryptoService;
                return true;
            }
            oCryptoService = null;
            strHash = null;
            return false;
        }

        private string EncryptSource(string strSource)
        {
            this.Init(true);
            var strRandom = string.Empty;
            // The generator is seeded with the current millisecond; Next(0,10) gives 0–9, so the
            // prefix is 'q' to 'z', the range CheckAndSet_SHA2 maps back to Rfc2898DeriveBytes.
            strRandom = Convert.ToString(Convert.ToChar(113 + new Random(DateTime.Now.Millisecond).Next(0, 10)));

            return this.DeriveKeyAndEncrypt(strRandom, strSource, cm_strSHA1, this.m_oTDESCryptoService);
        }

		private string DeriveKeyAndDecrypt(string strRandom, string strSource, string strHash, SymmetricAlgorithm oCryptoService)
		{
			// KeySize is in bits; Triple DES defaults to 192, giving 24 key bytes, and RC2
			// defaults to 128, giving 16.
			int nKeySize = oCryptoService.KeySize / 8;
            byte[] byPwd;
            if (strHash == cm_strSHA2)
            {
                string pswd = cm_strPswd + strRandom;
                int key = pswd.GetHashCode();

                if (sm_oRfc2898DeriveBytesDictionary.TryGetValue(key, out byPwd))
                {
                    oCryptoService.Key = byPwd;
                }
                else
                {
                    oCryptoService.Key = new Rfc2898DeriveBytes(cm_strPswd + strRandom, m_byteSalt, 1000).GetBytes(nKeySize);
                    sm_oRfc2898DeriveBytesDictionary[key] = oCryptoService.Key;
                }
            }
            else
            {
                // Older derivation: no salt, the named hash and one iteration.
                oCryptoService.Key = new PasswordDeriveBytes(cm_strPswd + strRandom, null, strHash, 1).GetBytes(nKeySize);
            }
			byte[] byBas = Convert.FromBase64String(strSource);
			var csDecrypt = new CryptoStream(new MemoryStream(byBas), oCryptoService.CreateDecryptor(), CryptoStreamMode.Read);
			// Read as UTF-16 to match the UnicodeEncoding used in DeriveKeyAndEncrypt.
			return new StreamReader(csDecrypt, System.Text.Encoding.Unicode).ReadToEnd();
		}

        private string DeriveKeyAndEncrypt(string strRandom, string strSource, string strHash, SymmetricAlgorithm oCryptoService)
        {
            int nKeySize = oCryptoService.KeySize / 8;
            oCryptoService.Key = new Rfc2898DeriveBytes(cm_strPswd + strRandom, m_byteSalt, 1000).GetBytes(nKeySize);
            byte[] byBas = new UnicodeEncoding().GetBytes(strSource);
            // The output is the letter followed by Base64 ciphertext, the form ACUtilExtended's
            // decrypt branch splits apart.
            return strRandom + Convert.ToBase64String(oCryptoService.CreateEncryptor().TransformFinalBlock(byBas, 0, byBas.Length));
        }

		private bool CheckAndSet_SHA2(string strRandom, out string  strHash, out SymmetricAlgorithm oCryptoService)
		{
		     // Lowercase q–z selects Triple DES with the Rfc2898DeriveBytes path.
		     if (strRandom[0] <= 'z' && strRandom[0] >= 'q')
		     {
		         this.Init(true);
		         strHash = cm_strSHA2;
		         oCryptoService = this.m_oTDESCryptoService;
		         return true;
		     }
			oCryptoService = null;
			strHash = null;
			 return false;
		}
		private bool CheckAndSet_DES_MD5(string strRandom, out string strHash, out SymmetricAlgorithm oCryptoService)
		{
			// Uppercase G–V selects Triple DES with MD5 key derivation.
			if (strRandom[0] <= 'V' && strRandom[0] >= 'G')
			{
				this.Init(true);
				strHash = cm_strMD5;
				oCryptoService = this.m_oTDESCryptoService;
				return true;
			}
			oCryptoService = null;
			strHash = null;
			return false;
		}
		private bool CheckAndSet_FIPS(string strRandom, out string strHash, out SymmetricAlgorithm oCryptoService)
		{
			// Lowercase a–p selects Triple DES with SHA1 key derivation.
			if (strRandom[0] >= 'a' && strRandom[0] <= 'p')
			{
				this.Init(true);
				strHash = cm_strSHA1;
				oCryptoService = this.m_oTDESCryptoService;
				return true;
			}
			oCryptoService = null;
			strHash = null;
			return false;
		}

		private bool IsInvalid(string strInit, string strSource)
		{
			if (strInit != cm_strInit)
				return true;

			if (strSource == null || strSource.Length == 0)
				return true;

			return false;
		}

		/// <summary>
		/// Each provider is created at most once per instance; if creating RC2 throws, the code
		/// falls through and sets up Triple DES instead.
		/// </summary>
		private void Init(bool bFIPS)
		{            
			if (! bFIPS && m_oRC2CryptoService == null) 
			{
				try
				{
                    m_oRC2CryptoService = new RC2CryptoServiceProvider();
					m_byteaIV = new byte[m_oRC2CryptoService.IV.Length];
					m_oRC2CryptoService.IV = m_byteaIV;
					return;
				}
				catch {}
			}

			if (m_oTDESCryptoService == null) 
			{
                m_oTDESCryptoService = new TripleDESCryptoServiceProvider();
				// Encryption and decryption both come through Init, so they use the same IV array.
				m_byteaNewIV = new byte[m_oTDESCryptoService.IV.Length];
				m_oTDESCryptoService.IV = m_byteaNewIV;
			}

		}
	} // class ACConfigUtil

}
// namespace Galtarix.ACConfiguration
