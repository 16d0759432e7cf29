/*
 * Runs licence operations for one client connection against the session's host. It counts, per
 * licence id, the feature licences it has requested, so that a disconnect or Dispose gives each
 * one back. Execute is the entry point: it runs an operation under the lock on the held-licence
 * table and returns any failure as a serialized exception instead of throwing it. A session with a
 * cluster id adds a cluster node to the host on construction and removes it on Dispose. After
 * Dispose every operation fails with ObjectDisposedException.
 */
using System;
using System.Collections.Generic;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.Server;
using Galtarix.SAL.SALicImpLib;
using Galtarix.Shared.RunTime;
using LicHost = Galtarix.SAL.Server.SALicHost;

namespace Galtarix.Licensing
{
   /// <summary>
   /// One client's licensing connection: runs its operations on the host of its session and keeps
   /// the licences it holds, so that a disconnect gives them back.
   /// </summary>
   internal class LicConnection : IDisposable
   {
      private ILicInterfaceImp mLicImp;
      private string mName;
      /// <summary>
      /// Maps licence id to the number of times this connection holds it, so two requests for id 15
      /// store 15→2. The dictionary is also the lock for every operation and for Dispose.
      /// </summary>
      private Dictionary<int, int> mHeldLicenses = new Dictionary<int, int>();
      private bool mIsDead;
      /// <summary>
      /// Starts at construction time and moves only when Execute finishes an operation without an
      /// exception.
      /// </summary>
      private DateTime mTimeOfLastSuccessfulCall = DateTime.Now;

      internal LicConnection (ILicInterfaceImp oImp, LicHost oLicHost, SALicSession oSession, string strName)
      {
         mLicImp = oImp;
         LicHost = oLicHost;
         Session = oSession;
         mName = strName;
         if (!String.IsNullOrEmpty (oSession.ClusterID))
         {
            LicHost.AddClusterNode ();
         }
      }

      internal SALicSession Session { get; private set; }

      internal LicHost LicHost { get; private set; }

      internal bool IsDead
      {
         get { return mIsDead; }
      }

      internal DateTime TimeOfLastSuccessfulCall
      {
         get { return mTimeOfLastSuccessfulCall; }
      }

      internal static string GetModuleVersion ()
      {
         return ModuleVersion.Of (typeof (LicConnection).Assembly);
      }

      internal string GetMachineName ()
      {
         return Session.MachineName;
      }

      /// <summary>
      /// Sums the counts over all ids, so {15:2, 7:1} gives 3.
      /// </summary>
      internal int GetNumHeldLicenses ()
      {
         lock (mHeldLicenses)
         {
            int nHeld = 0;
            foreach (int nCount in mHeldLicenses.Values)
            {
               nHeld += nCount;
            }
            return nHeld;
         }
      }

      /// <summary>
      /// Runs one operation. Returns null on success, else the serialized exception.
      /// </summary>
      internal byte[] Execute (LicOperationEnum eOperation, object[] oArgArray, ref object oReturn, ref object[] oRefArgArray)
      {
         try
         {
            try
            {
               RunOperation (eOperation, oArgArray, ref oReturn, ref oRefArgArray);
            }
            catch (Exception oException)
            {
               // Whatever escapes from here reaches the outer catch and is serialized, so callers
               // never see an exception from Execute.
               SALicInterface.ThrowLicSrvException (this, oException, mLicImp);
            }
            mTimeOfLastSuccessfulCall = DateTime.Now;
            // Null is the success signal; on failure the result is the exception's bytes.
            return null;
         }
         catch (Exception oException)
         {
            return SALicObjectSerializer.SerializeObject (oException);
         }
      }

      private void RunOperation (LicOperationEnum eOperation, object[] oArgArray, ref object oReturn, ref object[] oRefArgArray)
      {
         if (mIsDead)
         {
            throw new ObjectDisposedException (ToString ());
         }
         lock (mHeldLicenses)
         {
            switch (eOperation)
            {
               // Dispose takes the same lock again on this thread, which Monitor allows
               // re-entrantly.
               case LicOperationEnum.disconnect:
                  Dispose ();
                  break;
               case LicOperationEnum.request_feature_license:
                  {
                     int nLicenseID = (int)oArgArray[0];
                     int nChallenge = (int)oRefArgArray[0];
                     // The host is asked first: if it throws, the held count does not grow. The
                     // challenge goes in and comes back through oRefArgArray[0].
                     LicHost.RequestFeatureLicense (nLicenseID, ref nChallenge);
                     int nCount;
                     // TryGetValue leaves nCount at 0 for an id not yet held, so the first request
                     // stores 1.
                     mHeldLicenses.TryGetValue (nLicenseID, out nCount);
                     mHeldLicenses[nLicenseID] = nCount + 1;
                     oRefArgArray[0] = nChallenge;
                     break;
                  }
               case LicOperationEnum.release_feature_license:
                  {
                     int nLicenseID = (int)oArgArray[0];
                     int nCount;
                     // Releasing an id this connection does not hold is ignored and the host is
                     // not called. A count of 1 removes the entry instead of storing 0.
                     if (mHeldLicenses.TryGetValue (nLicenseID, out nCount))
                     {
                        LicHost.ReleaseFeatureLicense (nLicenseID);
                        if (nCount > 1)
                           mHeldLicenses[nLicenseID] = nCount - 1;
                        else
                           mHeldLicenses.Remove (nLicenseID);
                     }
                     break;
                  }
               case LicOperationEnum.request_clustered_feature_licenses:
                  {
                     int nLicenseID = (int)oArgArray[0];
                     int nCount = (int)oArgArray[1];
                     int nChallenge = (int)oRefArgArray[0];
                     // Clustered licences are not recorded in mHeldLicenses, so Dispose does not
                     // release them.
                     LicHost.RequestClusteredFeatureLicenses (nLicenseID, nCount, ref nChallenge);
                     oRefArgArray[0] = nChallenge;
                     break;
                  }
               case LicOperationEnum.license_info:
                  {
                     int nLicenseID = (int)oArgArray[0];
                     int nNotExists = 0;
                     mLicImp.CheckFeatureLicense (nLicenseID, ref nNotExists);
                     // The result goes back to the client serialized in oReturn, with the id and
                     // its system licence name.
                     oReturn = SALicObjectSerializer.SerializeObject (
                        new SALicenseInfo (nLicenseID, mLicImp.GetSystemLicenseName (nLicenseID)));
                     break;
                  }
               // A diagnostic report succeeds without doing anything. Any other unknown operation
               // throws, and Execute serializes that exception.
               case LicOperationEnum.diagnostic_report:
                  break;
               default:
                  throw new NotSupportedException (eOperation.ToString ());
            }
         }
      }

      /// <summary>
      /// Gives back every licence this connection holds and marks it dead.
      /// </summary>
      public void Dispose ()
      {
         lock (mHeldLicenses)
         {
            // A second Dispose returns here, so no licence is released twice and the cluster node
            // is removed once.
            if (mIsDead)
            {
               return;
            }
            mIsDead = true;
            foreach (var kv in mHeldLicenses)
            {
               // Releases once per held count, so 15→2 makes two release calls for id 15.
               for (int i = 0; i < kv.Value; i++)
               {
                  LicHost.ReleaseFeatureLicense (kv.Key);
               }
            }
            mHeldLicenses.Clear ();
            if (!String.IsNullOrEmpty (Session.ClusterID))
            {
               LicHost.RemoveClusterNode ();
            }
         }
      }

      public override string ToString ()
      {
         // The name is followed by the session's host key.
         return mName + Session.ToString ();
      }

   } // LicConnection

} // namespace Galtarix.Licensing
