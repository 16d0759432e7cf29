// Host side of parts 005 (assembly registration), 025 (script generation), 034 (parameters) and 052 (code names).
using System;
using System.IO;
using Galtarix.IObroVia;
using Galtarix.RENLETEC.ACRegAsm;
using Galtarix.Samples.SmpleOcx;

namespace CaptureHost
{
    public static partial class Program
    {
        [Command("regasm", "register|unregister|is-managed <assembly path>")]
        static int RegAsm(string[] args)
        {
            IACRegAsm regAsm = (IACRegAsm)Activator.CreateInstance(Type.GetType("Galtarix.RENLETEC.ACRegAsm.ACRegAsmWrapper, Galtarix.RENLETEC.ACRegAsm"));
            switch (args[0])
            {
                case "register": regAsm.RegisterAssembly(args[1]); break;
                case "unregister": regAsm.UnRegisterAssembly(args[1]); break;
                default: Console.WriteLine(regAsm.IsManagedApi(args[1])); break;
            }
            return 0;
        }

        [Command("macro", "<template dir> <macro file> <field name> <sql type> <macro name>: generate a field macro")]
        static int Macro(string[] args)
        {
            var builder = new ScriptGenerator.MacroBuilder { TemplatePrefix = "tmpl" };
            builder.AddEntry(WindowsPath(args[1]), args[2], short.Parse(args[3]), "", args[4]);
            builder.MacroDirectory = WindowsPath(args[0]);
            bool overwrite = true;
            short status = builder.GenerateMacro(ref overwrite);
            Console.WriteLine("status " + status);
            return status;
        }

        [Command("script", "<script file> <script name> (<field name> <sql type> <derived name>)...: generate a script")]
        static int Script(string[] args)
        {
            var builder = new ScriptGenerator.ScriptBuilder { ScriptDirectory = WindowsPath(args[0]), TemplatePrefix = "tmpl" };
            for (int i = 2; i + 2 < args.Length; i += 3)
                builder.AddEntry("", args[i], short.Parse(args[i + 1]), args[i + 2], args[1]);
            bool overwrite = true;
            short status = builder.GenerateScript(ref overwrite);
            Console.WriteLine("status " + status);
            return status;
        }

        // 025 takes paths in Windows form, as the administration module hands them (MONO_IOMAP maps them back).
        static string WindowsPath(string path) => Path.GetFullPath(path).Replace('/', '\\');

        [Command("parameter", "<name> <string value> <length>: a DorvolinParameter as text")]
        static int Parameter(string[] args)
        {
            IDorvolinParameter parameter = new DorvolinParameter { Name = args[0], DataType = ObroViaDataTypeEnum.VarChar, Length = int.Parse(args[2]) };
            parameter.SetStringValue(args[1]);
            Console.WriteLine(parameter);
            return 0;
        }

        [Command("codes", ": the bar code and patch code names")]
        static int Codes(string[] args)
        {
            for (int bit = 1; bit <= BarCode.KIBARTYPEQR; bit <<= 1)
                Console.WriteLine(bit + "\t" + BarCode.CreateBarCode(bit));
            foreach (int patch in new[] { PatchCode.KIPATCH1, PatchCode.KIPATCH2, PatchCode.KIPATCH3, PatchCode.KIPATCH4, PatchCode.KIPATCH6, PatchCode.KIPATCHT, PatchCode.KIPATCHALL })
                Console.WriteLine(patch + "\t" + PatchCode.CreatePatchCode(patch));
            return 0;
        }
    }
}
