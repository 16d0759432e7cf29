// CaptureHost sub-command for part 047: connects to the licence server as a licence client would,
// over .NET Remoting on 127.0.0.1, runs one licence request and the server's lists, and disconnects.
using System;
using ACLicInf;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;

namespace CaptureHost
{
    public static partial class Program
    {
        [Command("salic", "<port> <session host key> <licence id>: connect to the licence server, request a licence, list hosts and stations, disconnect")]
        static int LicenseServerClient(string[] args)
        {
            var oLic = (ILicInterface)Activator.GetObject(typeof(ILicInterface),
                "tcp://127.0.0.1:" + int.Parse(args[0]) + "/SALicInterface");
            long lKey = -1;
            var oBoot = Guid.Empty;
            var oError = oLic.GetLicSrvKey(args[1], "CaptureHost", ref lKey, ref oBoot);
            Console.WriteLine("connect: " + (oError == null ? "key " + lKey : Describe(oError)));
            Console.WriteLine("ping: " + (oLic.Ping() == oBoot ? "same boot guid" : "restarted"));
            Console.WriteLine("version: " + ((ISALicMetaInterface)oLic).GetServerVersion());
            if (oError != null)
                return 1;

            object oReturn = null;
            object[] rgoRef = { 0 };
            oError = oLic.Execute(lKey, oBoot, LicOperationEnum.request_feature_license, new object[] { int.Parse(args[2]) }, ref oReturn, ref rgoRef);
            Console.WriteLine("request licence " + args[2] + ": " + (oError == null ? "granted" : Describe(oError)));

            oLic.Execute(lKey, oBoot, LicOperationEnum.hosts, null, ref oReturn, ref rgoRef);
            Console.WriteLine("hosts: " + string.Join(", ", (string[])oReturn));
            oLic.Execute(lKey, oBoot, LicOperationEnum.connected_stations, null, ref oReturn, ref rgoRef);
            Console.WriteLine("connected station licences: " + ((object[])SALicObjectSerializer.DeserializeObject((byte[])oReturn)).Length);

            oError = oLic.Execute(lKey, oBoot, LicOperationEnum.disconnect, null, ref oReturn, ref rgoRef);
            Console.WriteLine("disconnect: " + (oError == null ? "done" : Describe(oError)));
            return 0;
        }

        static string Describe(byte[] rgbError)
        {
            var oException = (Exception)SALicObjectSerializer.DeserializeObject(rgbError);
            var oLicException = oException as SALicSrvException;
            return oLicException != null ? "refused, error " + oLicException.Error + " (" + oLicException.ClientResponse + ")" : oException.Message;
        }
    }
}
