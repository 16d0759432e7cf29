// Stand-in for the suite's host modules (administration, validation, workflow, services).
// Each hosted job has one short sub-command, a static method marked [Command] in a
// Commands*.cs file of this folder: it creates the part's class as the host would, hands it
// the host objects, calls it and prints what came back.
using System;
using System.Linq;
using System.Reflection;

namespace CaptureHost
{
    [AttributeUsage(AttributeTargets.Method)]
    public class CommandAttribute : Attribute
    {
        public CommandAttribute(string name, string usage) { Name = name; Usage = usage; }
        public string Name { get; }
        public string Usage { get; }
    }

    public static partial class Program
    {
        public static int Main(string[] args)
        {
            var commands = typeof(Program).GetMethods(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic)
                .Select(m => new { Method = m, Info = m.GetCustomAttribute<CommandAttribute>() })
                .Where(c => c.Info != null).OrderBy(c => c.Info.Name).ToList();
            var command = args.Length == 0 ? null : commands.FirstOrDefault(c => c.Info.Name == args[0]);
            if (command == null)
            {
                Console.WriteLine("usage: CaptureHost <command> [args]");
                foreach (var c in commands)
                    Console.WriteLine("  " + c.Info.Name + " " + c.Info.Usage);
                return 2;
            }
            return (int)command.Method.Invoke(null, new object[] { args.Skip(1).ToArray() });
        }
    }
}
