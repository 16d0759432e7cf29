/*
 * Command-line entry point that passes its five arguments (old and new server paths, a flag, an
 * error message) to the registry update and reports the result as the exit code, writing the given
 * exception text and details to standard error on failure.
 */
namespace ACDeployUtil64Helper
{
    using System;
    using Galtarix.ACDeployUtil;

    public class ACDeployUtil64
    {
        static void Main(string[] args)
        {
            // Any other argument count returns silently, leaving the exit code at its default.
            if(args.Length != 5)
            {
                return;
            }

            string prevServerPath = args[0];
            string serverPath = args[1];
            bool userSpecifiedPrevPath;
            // An unparsable flag, such as "yes", counts as false.
            if(!bool.TryParse(args[2], out userSpecifiedPrevPath))
            {
                userSpecifiedPrevPath = false;
            }
            string errorMsg = args[3];

            string exceptionMsg = args[4];

            try
            {
                WindowsInstallerUtil.UpdateKCWindowsInstallerRegistry(prevServerPath, serverPath, userSpecifiedPrevPath, errorMsg);
                Environment.ExitCode = 0;
            }
            catch (Exception ex)
            {
                Environment.ExitCode = -1;
                Console.Error.WriteLine(exceptionMsg);
                Console.Error.WriteLine(ex.Message);
                Console.Error.WriteLine(ex.StackTrace);
                Console.Error.WriteLine(string.Empty);
            }
        }
    }
}
