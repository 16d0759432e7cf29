/*
 * Entry point: passes the command-line arguments unchanged to MigrationHelpers.Execute.
 */
namespace Galtarix.MigrationUtil
{
    static class Program
    {
        static void Main(string[] args)
        {
            MigrationHelpers.Execute(args);
        }
    }
}
