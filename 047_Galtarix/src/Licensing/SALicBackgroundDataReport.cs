namespace Galtarix.Licensing.DataReport
{
    /// <summary>
    /// The licence server's background data report. Nothing in this build starts one, so there is
    /// nothing for Stop to end.
    /// </summary>
    internal static class SALicBackgroundDataReport
    {
        internal static void Stop()
        {
        }
    }
}
