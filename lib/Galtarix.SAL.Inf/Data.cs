/*
 * Defines the serializable objects the licence server hands back to clients: licence and
 * connected-station records, a server report whose Exception can be set after construction, and
 * the licence exceptions. SALicSrvException builds its message from an error number, an optional
 * message and an optional detail. It carries the number and a client response through
 * serialization under its own keys. SALicSrvExceptionWcf copies the number, the message and the
 * response into plain data members. The Serializable marks let BinaryFormatter turn each of them
 * into bytes; an inner exception or ServerData.Exception is serialized along with them.
 */
using System;
using System.Runtime.Serialization;

namespace Galtarix.SAL.Inf
{
    /// <summary>
    /// A licence, as the licence server reports it.
    /// </summary>
    [Serializable]
    public class SALicenseInfo
    {
        public SALicenseInfo(int nLicenseID, string strName)
        {
            LicenseID = nLicenseID;
            Name = strName;
        }

        public int LicenseID { get; private set; }
        public string Name { get; private set; }
    }

    [Serializable]
    public class SALicConnectedStationLicense : IConnectedStationLicense
    {
        public SALicConnectedStationLicense(string strStationID, int nLicenseID, string strLicenseName, int nCount, ConnectedStationType eType)
        {
            StationID = strStationID;
            LicenseID = nLicenseID;
            LicenseName = strLicenseName;
            Count = nCount;
            StationType = eType;
        }

        public string StationID { get; private set; }
        public int LicenseID { get; private set; }
        public string LicenseName { get; private set; }
        public int Count { get; private set; }
        public ConnectedStationType StationType { get; private set; }
    }

    /// <summary>
    /// The licence server's part of a diagnostic report: its hosts, or why they could not be read.
    /// </summary>
    [Serializable]
    public class ServerData
    {
        public ServerData(string[] rgstrHosts)
        {
            // The array is kept as passed, so later changes to it show through Hosts.
            Hosts = rgstrHosts;
        }

        public string[] Hosts { get; private set; }
        public Exception Exception { get; set; }
    }

    /// <summary>
    /// Base of the licence exceptions.
    /// </summary>
    [Serializable]
    public class SAException : Exception
    {
        public SAException(string strMessage, Exception oInner) : base(strMessage, oInner) { }

        protected SAException(SerializationInfo info, StreamingContext context) : base(info, context) { }
    }

    /// <summary>
    /// A licence server error: its code and what the client is to do.
    /// </summary>
    [Serializable]
    public class SALicSrvException : SAException
    {
        public SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eResponse)
            : this(oSource, nError, eResponse, null, null, null) { }

        /// <summary>
        /// oInner must not be null, because its Message is read to become this exception's message.
        /// </summary>
        public SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eResponse, Exception oInner)
            : this(oSource, nError, eResponse, oInner.Message, null, oInner) { }

        public SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eResponse, string strMessage)
            : this(oSource, nError, eResponse, strMessage, null, null) { }

        public SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eResponse, string strMessage, string strDetail)
            : this(oSource, nError, eResponse, strMessage, strDetail, null) { }

        /// <summary>
        /// For nError 12 and strMessage "no key", the message reads "License server error 12: no
        /// key". It gains " x" when strDetail is "x", and it is "License server error 12" when both
        /// are empty. oInner is kept as InnerException.
        /// </summary>
        private SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eResponse, string strMessage, string strDetail, Exception oInner)
            : base("License server error " + nError + (string.IsNullOrEmpty(strMessage) ? "" : ": " + strMessage) +
                   (string.IsNullOrEmpty(strDetail) ? "" : " " + strDetail), oInner)
        {
            Error = nError;
            ClientResponse = eResponse;
            // Source is set to the full type name of the raising object; with no object it is left
            // as Exception gives it.
            if (oSource != null)
                Source = oSource.GetType().FullName;
        }

        protected SALicSrvException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // These keys, and the int form of ClientResponse, must match what GetObjectData
            // writes; a missing key makes reading back throw.
            Error = info.GetInt32("Error");
            ClientResponse = (SALicClientErrResponseEnum)info.GetInt32("ClientResponse");
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("Error", Error);
            info.AddValue("ClientResponse", (int)ClientResponse);
        }

        public int Error { get; private set; }
        public SALicClientErrResponseEnum ClientResponse { get; private set; }
    }

    /// <summary>
    /// The WCF fault form of SALicSrvException (also handed back through the Remoting endpoint).
    /// </summary>
    [Serializable]
    [DataContract(Namespace = "sal.galtarix.com")]
    public class SALicSrvExceptionWcf
    {
        public SALicSrvExceptionWcf() { }

        public SALicSrvExceptionWcf(SALicSrvException ex)
        {
            // Message is the full composed text, prefix included; the inner exception and Source
            // are not carried.
            Error = ex.Error;
            Message = ex.Message;
            ClientResponse = ex.ClientResponse;
        }

        [DataMember]
        public int Error { get; set; }
        [DataMember]
        public string Message { get; set; }
        [DataMember]
        public SALicClientErrResponseEnum ClientResponse { get; set; }
    }
}
