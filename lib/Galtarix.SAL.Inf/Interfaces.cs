using System;

namespace Galtarix.SAL.Inf
{
    /// <summary>
    /// The licence operations a client runs through a connection of the licence server.
    /// </summary>
    public enum LicOperationEnum
    {
        disconnect = 0,
        request_feature_license = 1,
        release_feature_license = 2,
        request_clustered_feature_licenses = 3,
        license_info = 4,
        hosts = 5,
        connected_stations = 6,
        diagnostic_report = 7
    }

    /// <summary>
    /// What a client does after a licence server error.
    /// </summary>
    public enum SALicClientErrResponseEnum
    {
        SALicClientErrResponseNoError = 0,
        SALicClientErrResponseGotException = 1,
        SALicClientErrResponseRevertToUnlicensed = 2,
        SALicClientErrResponseServerRestarted = 3
    }

    /// <summary>
    /// The licence server's service facade.
    /// </summary>
    public interface ISALicInterface
    {
        void GetLicSrvKeyWithException(string strHost, string strName, ref long lLicServerKey,
           ref Guid oBootGuid, ref SALicSrvExceptionWcf retEx);

        void ExecuteWithException(long lLicServerKey, Guid oBootGuid, int eOperation, object[] oArgArray, ref object oReturn,
           ref object[] oRefArgArray, ref SALicSrvExceptionWcf retEx);

        object Execute2(string strHost, string strName, ref long lLicServerKey,
             ref Guid oBootGuid, DateTime clientDate, LicOperationEnum eOperation, bool bDisposeConnection,
             object[] oArgArray, ref object[] oRefArgArray);

        void GetLicenseInfo(long lLicServerKey, Guid oBootGuid, int eOperation, object[] oArgArray, ref object oReturn,
          ref object[] oRefArgArray, ref SALicenseInfo licInfo, ref SALicSrvExceptionWcf retEx);

        Guid Ping();
    }

    /// <summary>
    /// What the licence server tells about itself.
    /// </summary>
    public interface ISALicMetaInterface
    {
        string GetServerVersion();
    }

    /// <summary>
    /// A licence held by a connected station.
    /// </summary>
    public interface IConnectedStationLicense
    {
        string StationID { get; }
        int LicenseID { get; }
        string LicenseName { get; }
        int Count { get; }
        ConnectedStationType StationType { get; }
    }

    public enum ConnectedStationType
    {
        LicenseHost = 0,
        ClientStation = 1
    }
}

namespace ACLicInf
{
    using Galtarix.SAL.Inf;

    /// <summary>
    /// The licence server's remoting interface.
    /// </summary>
    public interface ILicInterface
    {
        byte[] GetLicSrvKey(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid);

        byte[] Execute(long lLicServerKey, Guid oBootGuid, LicOperationEnum eOperation, object[] oArgArray, ref object oReturn, ref object[] oRefArgArray);

        Guid Ping();
    }
}

namespace Galtarix.SAL.Constants
{
    /// <summary>
    /// Feature licences the licence server itself checks.
    /// </summary>
    public enum SALicenseIds
    {
        Enterprise = 1,
        StandardEditionUpgrade = 2
    }
}
