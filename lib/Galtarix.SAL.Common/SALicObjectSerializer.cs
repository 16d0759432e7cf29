using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// Turns the objects the licence server hands to clients (exceptions, licence data) into bytes and back.
    /// </summary>
    public static class SALicObjectSerializer
    {
        public static byte[] SerializeObject(object oObject)
        {
            using (var oStream = new MemoryStream())
            {
                new BinaryFormatter().Serialize(oStream, oObject);
                return oStream.ToArray();
            }
        }

        public static object DeserializeObject(byte[] rgbData)
        {
            if (rgbData == null)
                return null;
            using (var oStream = new MemoryStream(rgbData))
            {
                return new BinaryFormatter().Deserialize(oStream);
            }
        }
    }
}
