// Host side of the script modules (validation, verification, recognition) for part 035: loads a
// customer script assembly, creates its script classes, sets their private host fields and calls
// their private Raise* methods by reflection, as the runtime host does.
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using Galtarix.AscentCapture.NetScripting;
using Galtarix.Capture.CaptureModule.InteropServices;
using Microsoft.CSharp;

namespace CaptureHost
{
    public static partial class Program
    {
        const BindingFlags HostField = BindingFlags.Instance | BindingFlags.NonPublic;

        static string ExampleScripts => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Scripts", "ExampleScripts.cs");

        /// <summary>Loads a compiled script assembly, or compiles a C# script source against the script API first.</summary>
        public static Assembly LoadScriptAssembly(string path)
        {
            if (!path.EndsWith(".cs", StringComparison.OrdinalIgnoreCase)) return Assembly.LoadFrom(path);
            var bin = AppDomain.CurrentDomain.BaseDirectory;
            var options = new CompilerParameters { GenerateInMemory = true };
            options.ReferencedAssemblies.Add("System.dll");
            options.ReferencedAssemblies.Add(Path.Combine(bin, "Galtarix.AscentCapture.dll"));
            options.ReferencedAssemblies.Add(Path.Combine(bin, "Galtarix.Capture.CaptureModule.dll"));
            using (var provider = new CSharpCodeProvider())
            {
                var results = provider.CompileAssemblyFromFile(options, path);
                if (results.Errors.HasErrors)
                    throw new InvalidOperationException(string.Join(Environment.NewLine, results.Errors.Cast<CompilerError>()));
                return results.CompiledAssembly;
            }
        }

        /// <summary>Calls a private Raise* method of a script base class; the script's exceptions reach the caller as thrown.</summary>
        public static object Raise(object script, Type baseType, string method, params object[] args)
        {
            try
            {
                return baseType.GetMethod(method, HostField).Invoke(script, args);
            }
            catch (TargetInvocationException e)
            {
                ExceptionDispatchInfo.Capture(e.InnerException).Throw();
                throw;
            }
        }

        /// <summary>Creates a script class as the host does: with the (validation, user, locale) constructor where it has one, else bare with the host's values set in its private fields.</summary>
        public static object CreateScript(Type type, Type baseType)
        {
            var ctor = type.GetConstructor(new[] { typeof(bool), typeof(string), typeof(string) });
            if (ctor != null) return ctor.Invoke(new object[] { true, Environment.UserName, CultureInfo.CurrentCulture.Name });
            var script = Activator.CreateInstance(type, true);
            baseType.GetField("m_strUserID", HostField).SetValue(script, Environment.UserName);
            baseType.GetField("m_strLocaleName", HostField).SetValue(script, CultureInfo.CurrentCulture.Name);
            return script;
        }

        /// <summary>Creates the field script of one index or batch field and binds the field to it.</summary>
        public static FieldScript CreateFieldScript(Type type, object field)
        {
            var script = (FieldScript)CreateScript(type, typeof(FieldScript));
            typeof(FieldScript).GetField(field is BatchField ? "m_oBatchField" : "m_oIndexField", HostField).SetValue(script, field);
            return script;
        }

        /// <summary>One field's turn: pre processing, the entered value's post processing (validation), then formatting for display. False when the script refused the value.</summary>
        public static bool RunField(FieldScript script, string name, object field, string entered)
        {
            var pre = (PreFieldEventArgs)Raise(script, typeof(FieldScript), "RaiseFieldPreProcessingEvent", field);
            Console.WriteLine(name + ": skip mode " + pre.SkipMode);
            try
            {
                Raise(script, typeof(FieldScript), "RaiseFieldPostProcessingEvent", field, entered);
            }
            catch (ValidationErrorException e)
            {
                Console.WriteLine(name + ": refused: " + e.Message + (e.ActiveField != null ? " (active field set)" : ""));
                return false;
            }
            var value = field is BatchField b ? b.Value : ((IIndexField)field).Value;
            var format = field is BatchField bf ? new FormatFieldEventArgs(bf, value) : new FormatFieldEventArgs((IIndexField)field, value);
            Raise(script, typeof(FieldScript), "RaiseFieldFormattingEvent", format);
            Console.WriteLine(name + ": stored " + value + ", shown " + format.DisplayValue);
            return true;
        }

        /// <summary>Parses a field given as Name[:SqlType[:Precision:Scale:Length]]=Value (default varchar of 40).</summary>
        static KeyValuePair<IndexField, string> ParseField(string spec)
        {
            var eq = spec.IndexOf('=');
            var parts = spec.Substring(0, eq).Split(':');
            int Part(int i, int d) => parts.Length > i ? int.Parse(parts[i]) : d;
            return new KeyValuePair<IndexField, string>(
                new IndexField(parts[0], Part(1, 12), "", Part(2, 0), Part(3, 0), Part(4, 40)), spec.Substring(eq + 1));
        }

        [Command("script-field", "SqlType Value [Precision Scale Length] [--batch]   default field script of one field")]
        static int ScriptField(string[] args)
        {
            var batch = args.Contains("--batch");
            args = args.Where(a => a != "--batch").ToArray();
            int Arg(int i) => args.Length > i ? int.Parse(args[i]) : 0;
            object field = batch
                ? (object)new BatchField("Field", int.Parse(args[0]), "", Arg(2), Arg(3), Arg(4))
                : new IndexField("Field", int.Parse(args[0]), "", Arg(2), Arg(3), Arg(4));
            return RunField(CreateFieldScript(typeof(FieldScript), field), "Field", field, args[1]) ? 0 : 1;
        }

        [Command("script-document", "[script.cs|.dll] [--processed] [Name[:SqlType[:Precision:Scale:Length]]=Value ...]   document and folder scripts")]
        static int ScriptDocument(string[] args)
        {
            var path = args.FirstOrDefault(a => !a.StartsWith("--") && !a.Contains("=")) ?? ExampleScripts;
            var processed = args.Contains("--processed");
            var given = args.Where(a => a.Contains("=")).Select(ParseField).ToList();
            foreach (var type in LoadScriptAssembly(path).GetTypes().Where(t => !t.IsAbstract))
            {
                var isDocument = typeof(DocumentValidationScript).IsAssignableFrom(type);
                if (!isDocument && !typeof(FolderValidationScript).IsAssignableFrom(type)) continue;
                var baseType = isDocument ? typeof(DocumentValidationScript) : typeof(FolderValidationScript);
                var kind = isDocument ? "Document" : "Folder";
                var script = CreateScript(type, baseType);
                var suppress = type.GetCustomAttribute<SuppressFieldEventsOnDocCloseAttribute>();
                Console.WriteLine(type.Name + ": suppress field events on close " + (suppress != null && suppress.SuppressFieldEventsOnDocClose));

                var batch = new Batch("Batch 1");
                Raise(script, baseType, "RaiseBatchLoadingEvent", batch);
                var host = isDocument ? (object)new Document() : new Folder();
                var pre = Raise(script, baseType, "Raise" + kind + "PreProcessingEvent", host, processed);
                var skip = (bool)pre.GetType().GetProperty("SaveAndSkip").GetValue(pre);
                Console.WriteLine(kind + ": save and skip " + skip);
                var accepted = true;
                if (!skip)
                {
                    foreach (var variable in type.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic))
                    {
                        var bound = variable.GetCustomAttribute<IndexFieldVariableAttribute>();
                        if (bound == null) continue;
                        var entry = given.FirstOrDefault(g => g.Key.Name == bound.Name);
                        var field = entry.Key ?? new IndexField(bound.Name, 12, "", 0, 0, 40);
                        var fieldScript = CreateFieldScript(variable.FieldType, field);
                        variable.SetValue(script, fieldScript);
                        accepted &= RunField(fieldScript, bound.Name, field, entry.Value ?? "");
                    }
                }
                try
                {
                    Raise(script, baseType, "Raise" + kind + "PostProcessingEvent", host, accepted);
                    Console.WriteLine(kind + ": " + (accepted ? "accepted" : "not accepted"));
                }
                catch (RejectAndSkipDocumentException e)
                {
                    Console.WriteLine(kind + ": reject and skip: " + e.Message);
                }
                catch (FatalErrorException e)
                {
                    Console.WriteLine(kind + ": fatal error: " + e.Message);
                }
                Raise(script, baseType, "RaiseBatchUnloadingEvent", batch);
            }
            return 0;
        }

        [Command("script-recognition", "[script.cs|.dll] Confidence SearchText Value   recognition scripts")]
        static int ScriptRecognition(string[] args)
        {
            var path = args.Length > 3 ? args[0] : ExampleScripts;
            args = args.Skip(args.Length > 3 ? 1 : 0).ToArray();
            foreach (var type in LoadScriptAssembly(path).GetTypes().Where(t => !t.IsAbstract && typeof(RecognitionScript).IsAssignableFrom(t)))
            {
                var script = Activator.CreateInstance(type);
                var required = (bool)Raise(script, typeof(RecognitionScript), "RaiseBatchLoadingEvent", true);
                Console.WriteLine(type.Name + ": image file required " + required);
                var pre = (PreRecognitionEventArgs)Raise(script, typeof(RecognitionScript), "RaiseRecognitionPreProcessingEvent",
                    int.Parse(args[0]), "page1.tif", 0, 0, false, args[1], "");
                Console.WriteLine("pre: confidence " + pre.Confidence + ", save and skip " + pre.SaveAndSkip);
                var post = (PostRecognitionEventArgs)Raise(script, typeof(RecognitionScript), "RaiseRecognitionPostProcessinggEvent",
                    pre.Confidence, pre.ImageFile, pre.RegistrationHorizBMU, pre.RegistrationVertBMU, pre.SearchText, args[2]);
                Console.WriteLine("post: confidence " + post.Confidence + ", value [" + post.Value + "]");
                Raise(script, typeof(RecognitionScript), "RaiseBatchUnloadingEvent");
            }
            return 0;
        }
    }
}
