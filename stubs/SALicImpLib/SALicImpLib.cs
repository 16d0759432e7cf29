// Stand-in for the native licence engine SALicImpLib (ILicInterfaceImp, its coclass
// CLicInterfaceImp(Class) and ManifestActivateLicInterfaceImp), as the licence server calls it.
// It holds no licence: every feature and licence request is refused with the engine's
// "no licence" error; nothing is held, so releases, flushes and remote client lists are empty.
using System;
using System.Runtime.InteropServices;

namespace Galtarix.SAL.SALicImpLib
{
    /// <summary>
    /// Each refusal throws a COMException carrying the no-licence HRESULT and the feature id.
    /// CheckFeatureLicense first sets nNotExists to 1, and challenges are never written.
    /// GetLicenseEquivalencyID gives -1, and since the remote client count is 0, the per-index
    /// getters throw ArgumentOutOfRangeException for every index.
    /// </summary>
    public interface ILicInterfaceImp : IDisposable
    {
        void CheckFeatureLicense(int nLicenseID, ref int nNotExists);
        void RequestFeatureLicense(int nLicenseID, ref int nChallenge);
        void ReleaseFeatureLicense(int nLicenseID);
        void RequestClusteredFeatureLicenses(int nLicenseID, int nCount, ref int nChallenge);
        void ReleaseClusteredFeatureLicenses(int nLicenseID, int nCount, ref int nChallenge);
        int GetLicenseEquivalencyID(int nLicenseID);
        int UpgradeEquivalentFeatureLicense(int nLicenseID, int nHeldLicenseID, ref int nChallenge);
        string GetSystemLicenseName(int nLicenseID);
        int GetRemoteClientCount();
        void GetRemoteClientInfo(int nIndex, ref string strMachineName, ref string strClientID, ref string strProductVersion);
        int GetRemoteClientFeatureCount(string strMachineName, string strProductVersion);
        void GetRemoteClientFeature(string strMachineName, string strProductVersion, int nIndex, ref int nFeature, ref int nCount);
        void CheckForBackgroundException();
        void BackgroundFlush();
    }

    [CoClass(typeof(CLicInterfaceImpClass))]
    public interface CLicInterfaceImp : ILicInterfaceImp
    {
    }

    public class CLicInterfaceImpClass : CLicInterfaceImp
    {
        // The engine's "no licence" error (LSE_IMPLIB_NONSSILICENSE, 8010) as a COM HRESULT.
        private const int LSE_IMPLIB_NONSSILICENSE = unchecked((int)0x80041F4A);

        private static COMException Refuse(int nLicenseID)
        {
            return new COMException("No license for feature " + nLicenseID + ".", LSE_IMPLIB_NONSSILICENSE);
        }

        public virtual void CheckFeatureLicense(int nLicenseID, ref int nNotExists)
        {
            nNotExists = 1;
            throw Refuse(nLicenseID);
        }

        public virtual void RequestFeatureLicense(int nLicenseID, ref int nChallenge)
        {
            throw Refuse(nLicenseID);
        }

        public virtual void ReleaseFeatureLicense(int nLicenseID)
        {
        }

        public virtual void RequestClusteredFeatureLicenses(int nLicenseID, int nCount, ref int nChallenge)
        {
            throw Refuse(nLicenseID);
        }

        public virtual void ReleaseClusteredFeatureLicenses(int nLicenseID, int nCount, ref int nChallenge)
        {
        }

        public virtual int GetLicenseEquivalencyID(int nLicenseID)
        {
            return -1;
        }

        public virtual int UpgradeEquivalentFeatureLicense(int nLicenseID, int nHeldLicenseID, ref int nChallenge)
        {
            throw Refuse(nLicenseID);
        }

        public virtual string GetSystemLicenseName(int nLicenseID)
        {
            throw Refuse(nLicenseID);
        }

        public virtual int GetRemoteClientCount()
        {
            return 0;
        }

        public virtual void GetRemoteClientInfo(int nIndex, ref string strMachineName, ref string strClientID, ref string strProductVersion)
        {
            throw new ArgumentOutOfRangeException("nIndex");
        }

        public virtual int GetRemoteClientFeatureCount(string strMachineName, string strProductVersion)
        {
            return 0;
        }

        public virtual void GetRemoteClientFeature(string strMachineName, string strProductVersion, int nIndex, ref int nFeature, ref int nCount)
        {
            throw new ArgumentOutOfRangeException("nIndex");
        }

        public virtual void CheckForBackgroundException()
        {
        }

        public virtual void BackgroundFlush()
        {
        }

        public virtual void Dispose()
        {
        }
    }

    /// <summary>Activates the engine from its manifest; nothing to activate here.</summary>
    public class ManifestActivateLicInterfaceImp : IDisposable
    {
        public void Dispose()
        {
        }
    }
}
