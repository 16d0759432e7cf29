namespace Galtarix.Licensing
{
    /// <summary>
    /// The code hides some of its strings behind this lookup. None is decoded in this build:
    /// Decode gives an empty string.
    /// </summary>
    internal static class StringLookup
    {
        internal static string Decode(string strEncoded)
        {
            return string.Empty;
        }
    }
}
