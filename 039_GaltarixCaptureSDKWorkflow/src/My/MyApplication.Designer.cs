#pragma warning disable 1591

namespace Galtarix.Capture.SDK.Workflow.My
{
    
    /// <summary>
    /// This class supports the My application model for the Application type.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "10.0.0.0")]
    internal class MyApplication : global::Microsoft.VisualBasic.ApplicationServices.ApplicationBase
    {
        public MyApplication()
        {
        }
    }
}
#pragma warning restore 1591
