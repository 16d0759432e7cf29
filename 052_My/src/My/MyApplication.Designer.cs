#pragma warning disable 1591

namespace My {
    
    
    /// <summary>
    /// Represents the application.
    /// </summary>
    internal partial class MyApplication : Microsoft.VisualBasic.ApplicationServices.ApplicationBase {
    }
}
#pragma warning restore 1591
