using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Galtarix.TAPCommon.TAPEncryption
{
    /// <summary>
    /// Encrypts text with a key text (for example a release setup's object ID): AES with a key
    /// derived from the key text, a fresh IV in front of the cipher text, all in Base64.
    /// DecryptString with the same key text gives the text back.
    /// </summary>
    public class Crypto
    {
        private static readonly byte[] sm_abySalt = Encoding.UTF8.GetBytes("Galtarix.TAPCommon");

        public string EncryptString(string strText, string strKey)
        {
            using (Aes oAes = CreateAes(strKey))
            {
                oAes.GenerateIV();
                using (MemoryStream oStream = new MemoryStream())
                {
                    oStream.Write(oAes.IV, 0, oAes.IV.Length);
                    using (CryptoStream oCrypto = new CryptoStream(oStream, oAes.CreateEncryptor(), CryptoStreamMode.Write))
                    {
                        byte[] abyText = Encoding.UTF8.GetBytes(strText ?? string.Empty);
                        oCrypto.Write(abyText, 0, abyText.Length);
                    }
                    return Convert.ToBase64String(oStream.ToArray());
                }
            }
        }

        public string DecryptString(string strText, string strKey)
        {
            byte[] abyData = Convert.FromBase64String(strText);
            using (Aes oAes = CreateAes(strKey))
            {
                byte[] abyIV = new byte[oAes.BlockSize / 8];
                Array.Copy(abyData, abyIV, abyIV.Length);
                oAes.IV = abyIV;
                using (MemoryStream oStream = new MemoryStream())
                {
                    using (CryptoStream oCrypto = new CryptoStream(oStream, oAes.CreateDecryptor(), CryptoStreamMode.Write))
                    {
                        oCrypto.Write(abyData, abyIV.Length, abyData.Length - abyIV.Length);
                    }
                    return Encoding.UTF8.GetString(oStream.ToArray());
                }
            }
        }

        private static Aes CreateAes(string strKey)
        {
            Aes oAes = Aes.Create();
            using (Rfc2898DeriveBytes oDerive = new Rfc2898DeriveBytes(strKey, sm_abySalt, 1000))
            {
                oAes.Key = oDerive.GetBytes(32);
            }
            return oAes;
        }
    }
}
