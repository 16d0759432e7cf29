using System.CodeDom;
using System.CodeDom.Compiler;
using Microsoft.CSharp;
using Microsoft.VisualBasic;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    /// <summary>
    /// Languages a script project can be generated in.
    /// </summary>
    internal enum ScriptLanguageEnum
    {
        VB_NET,
        C_SHARP
    }

    /// <summary>
    /// What the generators need to know of a script language.
    /// </summary>
    internal interface IScriptLanguageUtility
    {
        /// <summary>
        /// Code provider that writes the script source.
        /// </summary>
        CodeDomProvider CreateCodeProvider();

        /// <summary>
        /// Adds the imports every script needs: the script API and the capture module's objects.
        /// </summary>
        void AddCommonImports(ref CodeNamespace oNamespace);

        /// <summary>
        /// Keyword that starts an import in the generated source.
        /// </summary>
        string ImportKeyword { get; }

        /// <summary>
        /// Name of the template project folder under the admin scripts folder.
        /// </summary>
        string GetTemplateName();
    }

    internal sealed class VBLanguageUtility : IScriptLanguageUtility
    {
        public CodeDomProvider CreateCodeProvider()
        {
            return new VBCodeProvider();
        }

        public void AddCommonImports(ref CodeNamespace oNamespace)
        {
            oNamespace.Imports.Add(new CodeNamespaceImport("System"));
            oNamespace.Imports.Add(new CodeNamespaceImport("Galtarix.AscentCapture.NetScripting"));
            oNamespace.Imports.Add(new CodeNamespaceImport("Galtarix.Capture.CaptureModule.InteropServices"));
        }

        public string ImportKeyword
        {
            get { return "Imports"; }
        }

        public string GetTemplateName()
        {
            return "VBTemplate";
        }
    }

    internal sealed class CSharpLanguageUtility : IScriptLanguageUtility
    {
        public CodeDomProvider CreateCodeProvider()
        {
            return new CSharpCodeProvider();
        }

        public void AddCommonImports(ref CodeNamespace oNamespace)
        {
            oNamespace.Imports.Add(new CodeNamespaceImport("System"));
            oNamespace.Imports.Add(new CodeNamespaceImport("Galtarix.AscentCapture.NetScripting"));
            oNamespace.Imports.Add(new CodeNamespaceImport("Galtarix.Capture.CaptureModule.InteropServices"));
        }

        public string ImportKeyword
        {
            get { return "using"; }
        }

        public string GetTemplateName()
        {
            return "CSharpTemplate";
        }
    }
}
