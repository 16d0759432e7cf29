// Stand-in for the export connector host's release library (Galtarix.ReleaseLib): the release
// setup controller, through which the admin module has a connector (named by its setup ProgID)
// encrypt or decrypt the user name and password it stores. The connectors are not here, so each
// ProgID's encryption is one of its own: the text XOR-ed with a key stream made from the ProgID,
// in Base64.
using System;
using System.Security.Cryptography;
using System.Text;

namespace Galtarix.ReleaseLib
{
    public interface IReleaseSetupController
    {
        string Encrypt(string strText, string strSetupProgID);
        string Decrypt(string strText, string strSetupProgID);
    }

    public class ReleaseSetupControllerClass : IReleaseSetupController
    {
        public string Encrypt(string strText, string strSetupProgID)
        {
            return Convert.ToBase64String(Apply(Encoding.UTF8.GetBytes(strText), strSetupProgID));
        }

        public string Decrypt(string strText, string strSetupProgID)
        {
            return Encoding.UTF8.GetString(Apply(Convert.FromBase64String(strText), strSetupProgID));
        }

        private static byte[] Apply(byte[] abyData, string strSetupProgID)
        {
            if (string.IsNullOrEmpty(strSetupProgID))
                throw new ArgumentException("The connector has no setup ProgID.", "strSetupProgID");
            byte[] abyKey;
            using (SHA256 oHash = SHA256.Create())
                abyKey = oHash.ComputeHash(Encoding.UTF8.GetBytes(strSetupProgID));
            byte[] abyResult = new byte[abyData.Length];
            for (int i = 0; i < abyData.Length; i++)
                abyResult[i] = (byte)(abyData[i] ^ abyKey[i % abyKey.Length]);
            return abyResult;
        }
    }
}
