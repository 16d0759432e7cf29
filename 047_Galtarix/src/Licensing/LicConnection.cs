/*
 * Runs two kinds of periodic licensing work and releases COM references. LicenseCleanupWorker and
 * LicenseFlushWorker each hand a delay and normal thread priority to SABackgroundWorker and call
 * OnStart from their own constructor, so creating one is enough to begin its cycle. Each cycle
 * makes one call: a connection cleanup on the license interface, or a background flush on the
 * implementation. ComObjectReleaser lets a using block release a COM object's reference when the
 * block exits.
 */
using System;
using System.Diagnostics;
using System.Threading;
using System.Runtime.InteropServices;

using Galtarix.SAL.Common;
using Galtarix.SAL.Server;
using Galtarix.SAL.SALicImpLib;
using Galtarix.Licensing.DataReport;

namespace Galtarix.Licensing
{
   internal class ComObjectReleaser : IDisposable
   {
      private object mComObject;

      public ComObjectReleaser (object comObject)
      {
         mComObject = comObject;
      }

      public void Dispose ()
      {
         // Marshal.ReleaseComObject throws ArgumentException for objects that are not COM objects,
         // so null and plain managed objects are skipped.
         if (mComObject != null && System.Runtime.InteropServices.Marshal.IsComObject (mComObject))
         {
            System.Runtime.InteropServices.Marshal.ReleaseComObject (mComObject);
         }
      }

   } // ComObjectReleaser

   internal class LicenseCleanupWorker : SABackgroundWorker
   {
      #region Member Variables

      private SALicInterface mLicInf;

      #endregion Member Variables

      #region Construction

      /// <summary>
      /// OnStart is called only after mLicInf is assigned, so anything it triggers already sees the
      /// interface.
      /// </summary>
      internal LicenseCleanupWorker (SALicInterface oLicInf, TimeSpan oDelayTime) :
         base (oDelayTime, ThreadPriority.Normal)
      {
         System.Diagnostics.Debug.Assert (oLicInf != null, StringLookup.Decode ("ᓘᒵᓒᓌᒲᓗᓏᒉᓌᓊᓗᓗᓘᓝᒉᓋᓎᒉᓗᓞᓕᓕᒗ"));
         
         mLicInf = oLicInf;

         OnStart ();
      }

      #endregion Construction

      #region Overrides

      /// <summary>
      /// Debug.Fail is compiled only in DEBUG builds, so in release builds this handler does
      /// nothing with the exception.
      /// </summary>
      protected override void HandleException (Exception oException)
      {
         System.Diagnostics.Debug.Fail (StringLookup.Decode ("ᒸᓞᓝᓎᓛᒉᒵᓒᓌᒫᓊᓌᓔᓐᓛᓘᓞᓗᓍᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒬᓕᓎᓊᓗᓞᓙᒉᒮᓡᓌᓎᓙᓝᓒᓘᓗ"), oException.Message);
      }

      protected override string GetBackgroundThreadName ()
      {
         return StringLookup.Decode ("ᒵᓒᓌᓎᓗᓜᓎᒉᒼᓎᓛᓟᓎᓛᒉᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒉᒬᓕᓎᓊᓗᓞᓙ");
      }

      /// <summary>
      /// One cleanup pass per cycle.
      /// </summary>
      protected override bool DoWork ()
      {
         mLicInf.LicConnectionCleanup ();
         // Returning false waits for the next delay.
         return false;
      }

      #endregion Overrides

   } // LicenseCleanupWorker

   internal class LicenseFlushWorker : SABackgroundWorker
   {
      #region Member Variables

      private ILicInterfaceImp mLicImp;

      #endregion Member Variables

      #region Construction

      /// <summary>
      /// OnStart is called only after mLicImp is assigned, so anything it triggers already sees the
      /// implementation.
      /// </summary>
      internal LicenseFlushWorker (ILicInterfaceImp oImp, TimeSpan oDelayTime) :
         base (oDelayTime,  ThreadPriority.Normal)
      {
         System.Diagnostics.Debug.Assert (oImp != null, StringLookup.Decode ("ᒷᓞᓕᓕᒉᓘᒵᓒᓌᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒉᓗᓘᒉᒵᓒᓌᒫᓊᓌᓔᓐᓛᓘᓞᓗᓍᒯᓕᓞᓜᓑᓎᓛᒉᓌᓘᓗᓜᓝᓛᓞᓌᓝᓘᓛ"));

         mLicImp = oImp;

         OnStart ();
      }

      #endregion Construction

      #region Overrides

      protected override void HandleException (Exception oException)
      {
         // Debug.Assert(false, ...) behaves like Debug.Fail here: it shows the message and the
         // exception text in DEBUG builds only.
         System.Diagnostics.Debug.Assert (false, StringLookup.Decode ("ᒸᓞᓝᓎᓛᒉᒵᓒᓌᒫᓊᓌᓔᓐᓛᓘᓞᓗᓍᒯᓕᓞᓜᓑᓎᓛᒉᒮᓡᓌᓎᓙᓝᓒᓘᓗ"), oException.Message);
      }

      protected override string GetBackgroundThreadName ()
      {
         return StringLookup.Decode ("ᒵᓒᓌᓎᓗᓜᓎᒉᒼᓎᓛᓟᓎᓛᒉᒫᓊᓌᓔᓐᓛᓘᓞᓗᓍᒉᒯᓕᓞᓜᓑᓎᓛ");
      }

      protected override bool DoWork ()
      {
         // One flush per cycle.
         mLicImp.BackgroundFlush ();
         // False waits for the next delay.
         return false;
      }

      #endregion Overrides

   } // LicenseFlushWorker

} // namespace Galtarix.Licensing
