// Host side of the administration module for part 049: makes a field script project for a field
// type from the language's template project under <ServerPath>\AdminDB\Scripts.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Galtarix.Capture.AdminModule.InteropServices;
using Galtarix.RENLETEC.Configuration;

namespace CaptureHost
{
    public static partial class Program
    {
        /// <summary>Runs 049's field script generator (an internal class, so by reflection) and returns the project folder.</summary>
        public static string GenerateFieldScript(string fieldTypeName, int scriptId, string language)
        {
            var assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Galtarix.AscentCapture.Scripting.NetScript.dll"));
            var languageType = assembly.GetType("Galtarix.AscentCapture.Scripting.NetScript.ScriptLanguageEnum");
            var generatorType = assembly.GetType("Galtarix.AscentCapture.Scripting.NetScript.FieldScriptGenerator");
            var generator = Activator.CreateInstance(generatorType, Enum.Parse(languageType, language));
            try
            {
                generatorType.GetMethod("Generate").Invoke(generator, new object[] { new FieldType(fieldTypeName), scriptId });
            }
            catch (TargetInvocationException e)
            {
                System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.InnerException).Throw();
            }
            var name = System.Text.RegularExpressions.Regex.Replace(fieldTypeName, @"\W", "_");
            return Path.Combine(AscentInfo.ServerPath, "AdminDB", "Scripts", scriptId.ToString("x8"), name);
        }

        [Command("script-generate", "<field type name> <script id> [VB_NET|C_SHARP]   field script project from <ServerPath>/AdminDB/Scripts/VBTemplate or CSharpTemplate")]
        static int ScriptGenerate(string[] args)
        {
            var language = args.Length > 2 ? args[2] : "VB_NET";
            var folder = GenerateFieldScript(args[0], int.Parse(args[1]), language);
            foreach (var file in Directory.GetFiles(folder, "*", SearchOption.AllDirectories).OrderBy(f => f))
                Console.WriteLine(file.Substring(folder.Length + 1));
            var source = Directory.GetFiles(folder, "*.cs").Concat(Directory.GetFiles(folder, "*.vb"))
                .First(f => Path.GetFileNameWithoutExtension(f) == Path.GetFileName(folder));
            Console.WriteLine(File.ReadAllText(source));
            if (language == "C_SHARP")
                foreach (var type in LoadScriptAssembly(source).GetTypes())
                    Console.WriteLine("compiled: " + type.FullName + " : " + type.BaseType.FullName);
            return 0;
        }
    }
}
