using System.CodeDom;
using System.Text;
using Galtarix.Capture.AdminModule.InteropServices;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    /// <summary>
    /// Generator/creator of a field script (specific to Ascent Capture).
    /// </summary>
    internal sealed class FieldScriptGenerator : ScriptGeneratorBase
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        /// <remarks>
        /// Defaults to VB.
        /// </remarks>
        public FieldScriptGenerator() 
        {
        }

        public FieldScriptGenerator(ScriptLanguageEnum eScriptLanguage)
            : base(eScriptLanguage)
        {
        }

        /// <summary>
        /// Generate the field script source file and add it to the script project folder.
        /// </summary>
        /// <param name="oFieldType">Field type to which the script is being attached.</param>
        /// <param name="nScriptID">Identifier of the script.</param>
        public void Generate(IFieldType oFieldType, int nScriptID)
        {
            // Eight lowercase hex digits, zero-padded; for example, 255 becomes "000000ff". This
            // string becomes the script ID folder segment.
            string strID = nScriptID.ToString("x8");
            // One sanitized name serves as folder, project, file, namespace and class name; for
            // example, "Invoice No." becomes "Invoice_No_".
            string strScriptName = ReplaceNonAlphanumericCharacters(oFieldType.Name);

            //  Create the script folder, along with the name/folder info required by VS
            CreateScriptProject(strID, strScriptName, strScriptName, @"Index.exe");

            CodeCompileUnit oCompileUnit = new CodeCompileUnit();
            // An unnamed namespace holds only the imports, so they are written at file level
            // rather than inside the script namespace.
            CodeNamespace oNamespace = new CodeNamespace();

            CodeNamespace oScriptNamespace = new CodeNamespace(strScriptName);
            AddCommonImports(ref oNamespace);

            /*
             * Set up the basic skeleton of the script class, including base class.
             */
            CodeTypeDeclaration oClass = new CodeTypeDeclaration(strScriptName);
            // The base type is given by name only, so it must resolve through the added imports.
            oClass.BaseTypes.Add("FieldScript");
            oScriptNamespace.Types.Add(oClass);

            /*
             * Next, add a constructor
             */
            GenerateConstructor(strScriptName, ref oClass);

            // The imports namespace is added first so the import keyword comes before the class;
            // SaveScript strips any generated header only up to the first import keyword.
            oCompileUnit.Namespaces.Add(oNamespace);
            oCompileUnit.Namespaces.Add(oScriptNamespace);
            SaveScript(strID, strScriptName, strScriptName, oCompileUnit);
        }

        private void GenerateConstructor(string strClassName, ref CodeTypeDeclaration oClass)
        {
            StringBuilder strbConstructor = new StringBuilder();
            // Snippet members are emitted verbatim, so indentation must be written by hand; two
            // tabs matches member depth with the tab indent string.
            strbConstructor.Append("\t\t");

            switch (ScriptLanguage)
            {
                case ScriptLanguageEnum.VB_NET:
                    // A VB constructor is always named New, so the class name is not needed here.
                    strbConstructor.Append("Sub New(ByVal bIsValidation As Boolean, ByVal strUserID As String, ByVal strLocaleName As String)");
                    strbConstructor.AppendLine();
                    strbConstructor.Append("\t\t");
                    strbConstructor.Append("MyBase.New(bIsValidation, strUserID, strLocaleName)");
                    strbConstructor.AppendLine();
                    strbConstructor.Append("\t\t");
                    strbConstructor.Append("End Sub");
                    break;

                case ScriptLanguageEnum.C_SHARP:
                    // A C# constructor must repeat the class name, which must match the declared
                    // type.
                    strbConstructor.AppendFormat("public {0}(bool bIsValidation, string strUserID, string strLocaleName)", strClassName);
                    strbConstructor.AppendLine();
                    strbConstructor.Append("\t\t");
                    strbConstructor.Append(": base(bIsValidation, strUserID, strLocaleName)");
                    strbConstructor.AppendLine();
                    strbConstructor.Append("\t\t");
                    strbConstructor.Append("{}");
                    break;
            }
            CodeSnippetTypeMember oConstructor = new CodeSnippetTypeMember(strbConstructor.ToString());
            oClass.Members.Add(oConstructor);
        }
    }
}
