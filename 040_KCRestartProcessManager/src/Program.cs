/*
 * Configures a process manager from the command line and returns DoWork's result as the exit code.
 */
namespace KCRestartProcessManager
{
    static class Program
    {
        static int Main(string[] args)
        {
            ProcessManager oProcessManager = new ProcessManager();
            oProcessManager.InitializeFromCommandLineArgs(args);
            return oProcessManager.DoWork();
        }
    }
}
