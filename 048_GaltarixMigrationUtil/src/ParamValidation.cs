using System;
using System.Linq;

namespace Galtarix.MigrationUtil
{
    /// <summary>
    /// The command switches exclude each other: one of -e, -i, -publish, or the assignment
    /// switches -a and -ua (which may go together).
    /// </summary>
    class ParamValidation
    {
        private static readonly string[][] sm_aCommands = { new[] { "e" }, new[] { "i" }, new[] { "publish" }, new[] { "a", "ua" } };

        public static ParamValidation CreateParamValidation()
        {
            return new ParamValidation();
        }

        /// <summary>True when the keys name at most one command, that is when there is no conflict.</summary>
        public bool IsConflict(string[] arrKeys)
        {
            return sm_aCommands.Count(aCommand => aCommand.Any(s => arrKeys.Contains(s, StringComparer.OrdinalIgnoreCase))) <= 1;
        }
    }
}
