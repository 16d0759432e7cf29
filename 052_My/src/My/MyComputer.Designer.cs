#pragma warning disable 1591

namespace My {
    
    /// <summary>
    /// Represents the computer.
    /// </summary>
    internal sealed partial class MyComputer : Microsoft.VisualBasic.Devices.Computer {
    }
}

#pragma warning restore 1591
