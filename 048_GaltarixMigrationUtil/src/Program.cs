/*
 * Parses command-line switches into a case-insensitive key/value table, logs in through
 * AdminLogin, then runs one admin task on batch classes: export to a file, import from a file,
 * publish, or assign and unassign users, groups and remote-site profiles. Execute is the entry
 * path: Arguments splits the switches, a ParamValidation check and a help check run first, then
 * login, then one task branch, then a shared exit that waits for a key and logs out.
 * MigrationHelpers keeps the logged-in AdminLogin and the optional log-file path in static fields,
 * which every task method reads. Login must succeed before any task method runs, and
 * CleanUpAdminObject ends the session.
 */
using System;
using System.Collections;
using System.Linq;
using System.IO;
using System.Runtime.InteropServices;
using System.Reflection;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Text.RegularExpressions;
using Galtarix.MigrationUtil.Properties;

using Galtarix.Capture.AdminModule.InteropServices;
using Galtarix.Collection;

namespace Galtarix.MigrationUtil
{
    /// <summary>
    /// Turns an argv array into a StringDictionary of switch names and values; a switch with no
    /// value maps to null, and for a repeated switch only its first value is kept.
    /// </summary>
    class Arguments
    {
        // Variables
        private StringDictionary Parameters;

        // Constructor
        public Arguments(string[] Args)
        {
            // StringDictionary stores keys in lower case and matches them case-insensitively, so
            // "-U" and "-u" are the same switch; its Add throws on a duplicate key, which is why
            // every Add below is preceded by ContainsKey.
            Parameters = new StringDictionary();

            //class Regex	Represents an immutable, compiled regular expression. Also contains static methods that allow use 
            //of regular expressions without instantiating a Regex explicitly.
            //www.microsoft.com/.../system.text.regularexpressions.regex.aspx
            Regex Spliter = new Regex(@"^-{1,2}|^/|=|:",
                RegexOptions.IgnoreCase | RegexOptions.Compiled);

            // Remover keeps the text between one optional leading and one optional trailing quote,
            // e.g. "'abc'" or "\"abc\"" becomes abc; the lazy group plus the optional trailing
            // quote makes only one closing quote get stripped.
            Regex Remover = new Regex(@"^['""]?(.*?)['""]?$",
                RegexOptions.IgnoreCase | RegexOptions.Compiled);

            // Holds the name of a switch that was seen without an inline value and may take the
            // next token as its value; null means nothing is waiting.
            string Parameter = null;
            string[] Parts;

            // Valid parameters forms:
            // {-,/,--}param{ ,=,:}((",')value(",'))
            // Examples: 
            // -param1 value1 --param2 /param3:"Test-:-work" 
            //   /param4=happy -param5 '--=nice=--'
            foreach (string Txt in Args)
            {
                // Look for new parameters (-,/ or --) and a
                // possible enclosed value (=,:)
                Parts = Spliter.Split(Txt, 3);
                // Spliter cuts at a leading "-", "--" or "/" and at '=' or ':', with at most 3
                // pieces. "value1" gives 1 piece, "--param2" gives ["", "param2"], and
                // "/param3:x:y" gives ["", "param3", "x:y"], because the limit leaves later
                // separators in the value.
                switch (Parts.Length)
                {
                    // Found a value (for the last parameter 
                    // found (space separator))
                    case 1:
                        // A bare token is a value only while a switch is waiting for one;
                        // otherwise it is dropped.
                        if (Parameter != null)
                        {
                            // If this switch name was already stored, the later value is discarded
                            // but the waiting state is still cleared.
                            if (!Parameters.ContainsKey(Parameter))
                            {
                                // Quotes are stripped only from values; switch names are stored as
                                // they were split.
                                Parts[0] =
                                    Remover.Replace(Parts[0], "$1");
                                Parameters.Add(Parameter, Parts[0]);
                            }
                            // A switch takes at most one space-separated value, so "-a x y" stores
                            // a=x and drops y.
                            Parameter = null;
                        }
                        // else Error: no parameter waiting for a value (skipped)
                        break;

                    // Found just a parameter
                    case 2:
                        // The last parameter is still waiting. 
                        // With no value, add it without one.
                        if (Parameter != null)
                        {
                            // A new switch arrived while the previous one still waited, so the
                            // previous one is stored with a null value, which lets a flag such as
                            // -userprofile be tested with ContainsKey.
                            if (!Parameters.ContainsKey(Parameter))
                                Parameters.Add(Parameter, null);
                        }
                        // This switch now waits for a possible value in the next token.
                        Parameter = Parts[1];
                        break;

                    // Parameter with enclosed value
                    case 3:
                        // The last parameter is still waiting. 
                        // With no value, add it without one.
                        if (Parameter != null)
                        {
                            // Same flush as in the two-piece case: a switch still waiting for a
                            // value is stored as a null-valued flag before the inline pair is
                            // handled.
                            if (!Parameters.ContainsKey(Parameter))
                                Parameters.Add(Parameter, null);
                        }

                        // In "-p=x" or "-p:x" the name and value come in one token, so nothing is
                        // left waiting afterwards.
                        Parameter = Parts[1];

                        // Remove possible enclosing characters (",')
                        if (!Parameters.ContainsKey(Parameter))
                        {
                            // Quotes are removed from the inline value, e.g. /param3:"Test-:-work"
                            // stores Test-:-work.
                            Parts[2] = Remover.Replace(Parts[2], "$1");
                            Parameters.Add(Parameter, Parts[2]);
                        }

                        // Clearing here keeps the next bare token from being taken as this
                        // switch's value.
                        Parameter = null;
                        break;
                }
            }
            // In case a parameter is still waiting
            if (Parameter != null)
            {
                // A switch at the very end of argv never met a value, so it is stored as a
                // null-valued flag.
                if (!Parameters.ContainsKey(Parameter))
                    Parameters.Add(Parameter, null);
            }
        }

        // Retrieve a parameter value if it exists 
        // (overriding C# indexer property)
        public string this[string Param]
        {
            get
            {
                // StringDictionary returns null for an absent key, so a missing switch and a flag
                // without a value read the same here.
                return (Parameters[Param]);
            }
        }

        /// <summary>
        /// Returns the live dictionary, not a copy; Execute reads all switches through it.
        /// </summary>
        public StringDictionary GetParameters()
        {
            return Parameters;
        }
    }

    /// <summary>
    /// Holds the process-wide session and log state, plus the task methods that drive the
    /// AdminLogin API for Execute.
    /// </summary>
    static class MigrationHelpers
    {

        /// <summary>
        /// Lock object that serialises appends to the log file in InsertLogLine.
        /// </summary>
        private static readonly object sm_oLock = new object();

        /// <summary>
        /// Logged-in session set by Login and released by CleanUpAdminObject; every task method
        /// reads ActiveApplication through it, so it must be set before they run.
        /// </summary>
        private static AdminLogin sm_oLoginApi;

        /// <summary>
        /// Log-file path, set only by the -l switch in Execute; while it is null or empty, WriteLog
        /// writes to the console only.
        /// </summary>
        private static string sm_sLogFile;

        private static ParamValidation m_oParamValidation = new ParamValidation();

        /// <summary>
        /// Appends one line to the log file, opening and closing the file each call; the lock keeps
        /// concurrent callers from interleaving writes.
        /// </summary>
        private static void InsertLogLine(string sLog)
        {
            lock (sm_oLock)
            {
                try
                {
                    // Create an instance of StreamWriter to write text to a file.
                    // The using statement also closes the StreamWriter.
                    using (StreamWriter sw = new StreamWriter(sm_sLogFile, true))
                    {
                        // Write log
                        string sLine = string.Format("{0},\t{1}",
                            DateTime.Now.ToString("yyyy-MM-dd H:mm:ss"),
                            sLog);
                        // Each line is a timestamp in yyyy-MM-dd H:mm:ss form, then a comma and a
                        // tab, then the message.
                        sw.WriteLine(sLine);
                    }
                }
                catch (Exception ex)
                {
                    // A failed file write goes only to the console, so logging never stops the
                    // task that called it.
                    Console.WriteLine("Write to log file error. {0}", ex.Message);
                }

            }

        }

        /// <summary>
        /// Every message goes to the console; it also goes to the file once -l has set sm_sLogFile,
        /// so messages logged before that point, such as the conflict message in Execute, reach the
        /// console only.
        /// </summary>
        public static void WriteLog(string sLog)
        {
            Console.WriteLine(sLog);

            if (!String.IsNullOrEmpty(sm_sLogFile))
            {
                InsertLogLine(sLog);
            }
        }

        /// <summary>
        /// Opens the admin session and returns true on success; on any exception it logs the
        /// message and returns false.
        /// </summary>
        public static bool Login(string sUsername, string sPassword)
        {
            try
            {
                // Null credentials are turned into empty strings before they reach the API, e.g.
                // when no -u switch was given at all.
                if (sPassword == null) sPassword = "";
                if (sUsername == null) sUsername = "";
                WriteLog("Logging-in to the KC system ...");

                // The new AdminLogin is stored in the static field before Login is called, so the
                // catch block can dispose it if Login throws.
                sm_oLoginApi = new AdminLogin();
                sm_oLoginApi.Login(sUsername, sPassword);

                WriteLog("Login to KC system successfully.");
            }
            catch (Exception e)
            {
                WriteLog(String.Format("Login error: {0}", e.Message));

                // Login error, unintialize and free object
                if (sm_oLoginApi != null)
                {
                    // On failure the object is disposed but the field keeps its reference, and
                    // Execute calls CleanUpAdminObject on this path.
                    sm_oLoginApi.Dispose();
                }
                return false;
            }
            return true;
        }

        /// <summary>
        /// Ends the session by logging out and disposing, then nulls the field so a second call
        /// does nothing.
        /// </summary>
        public static void CleanUpAdminObject()
        {
            try
            {
                if (sm_oLoginApi != null)
                {
                    // Logout runs before Dispose because it needs the live object.
                    sm_oLoginApi.Logout();
                    sm_oLoginApi.Dispose();
                    sm_oLoginApi = null;
                }
            }
            catch (Exception e)
            {
                // Cleanup errors go only to the console, not through WriteLog, so they never reach
                // the log file.
                Console.WriteLine(e.Message);
            }
        }

        /// <summary>
        /// Reads a line from the console without echoing it, printing one '*' per key, until Enter
        /// is pressed.
        /// </summary>
        public static string ReadPassword()
        {
            //Creating String str  
            string str = "";
            //Creating Key info object Accessing the key object from the console  
            ConsoleKeyInfo key = Console.ReadKey(true);
            //running the loop until return is pressed  
            while (key.Key != ConsoleKey.Enter)
            {
                //Checking the input key  
                if (key.Key != ConsoleKey.Backspace)
                    //for the key pressed other than backspace  
                {
                    //Printing Character in Console  
                    Console.Write("*");
                    //Appending character in string  
                    str = str + key.KeyChar;
                }
                else if (key.Key == ConsoleKey.Backspace)
                    //for the backspace pressed  
                {
                    //checking the string is empty or not  
                    if (!string.IsNullOrEmpty(str))
                    {
                        //removing charcter at last index  
                        str = str.Substring(0, str.Length - 1);
                        //fetching out the co-ordinate of cursor  
                        int pos = Console.CursorLeft;
                        //setting the cursor in one position behind  
                        Console.SetCursorPosition(pos - 1, Console.CursorTop);
                        //setting empty space in place of previous character  
                        Console.Write(" ");
                        //setting the cursor in one position behind the current one  
                        Console.SetCursorPosition(pos - 1, Console.CursorTop);
                    }
                }
                // ReadKey(true) suppresses the echo, so the only thing shown is the '*' written
                // above. Any key other than Enter or Backspace is appended through its KeyChar.
                // Backspace on an empty string does nothing.
                key = Console.ReadKey(true);
            }
            //getting out of loop  
            //as return is pressed means password input successfuly  
            Console.WriteLine();


            // Returns the collected text, which is empty if Enter was the first key.
            return str;
        }

        /// <summary>
        /// Maps the -kcns text for import: empty or null gives NoImport, "Skip" or "Replace" in any
        /// case gives the matching mode, and anything else throws ArgumentException.
        /// </summary>
        public static DorvolinApiKCNSProfilesImportMode ParseKCNSModeValue(string sKCNSMode)
        {
            // A bare -kcns switch stores a null value, so on import it reads as NoImport, the same
            // as leaving the switch out.
            if (String.IsNullOrEmpty(sKCNSMode))
            {
                return DorvolinApiKCNSProfilesImportMode.DorvolinApiKCNSPIMPNoImport;
            }

            // String.Compare with ignoreCase true, so "skip", "SKIP" and "Skip" all match.
            if (String.Compare(sKCNSMode, "Skip", true) == 0)
            {
                return DorvolinApiKCNSProfilesImportMode.DorvolinApiKCNSPIMPSkip;
            }
            else if (String.Compare(sKCNSMode, "Replace", true) == 0)
            {
                return DorvolinApiKCNSProfilesImportMode.DorvolinApiKCNSPIMPReplace;
            }
            else
            {
                throw new ArgumentException("kcnsprofile param just accepts one of following values: \n\t1. Skip\n\t2.Replace");
            }
        }

        /// <summary>
        /// Maps the -transfermode text: empty or null gives Rename, "Ignore", "Rename" or "Replace"
        /// in any case gives the matching mode, and any other text throws ArgumentException.
        /// </summary>
        public static DorvolinApiTransferMode ParseTransferModeValue(string sTransferMode)
        {
            if (String.IsNullOrEmpty(sTransferMode))
            {
                // Rename is the default, and it matches the initial value Execute sets before it
                // calls this method.
                return DorvolinApiTransferMode.DorvolinApiTMRename;
            }

            if (String.Compare(sTransferMode, "Ignore", true) == 0)
            {
                return DorvolinApiTransferMode.DorvolinApiTMIgnore;
            }
            else if (String.Compare(sTransferMode, "Rename", true) == 0)
            {
                return DorvolinApiTransferMode.DorvolinApiTMRename;
            }
            else if (String.Compare(sTransferMode, "Replace", true) == 0)
            {
                return DorvolinApiTransferMode.DorvolinApiTMReplace;
            }
            else
            {
                throw new ArgumentException("transfermode param just accepts one of following values:\n1.Ignore\n2.Rename\n3.Replace");
            }
        }


        /// <summary>
        /// Walks the whole enumerator from the start and disposes every item that implements
        /// IDisposable; the task methods call it after a loop to release each batch-class object it
        /// handed out.
        /// </summary>
        public static void CleanIEnum(IEnumerator oEnum)
        {
            // Reset makes the walk cover every item even if the caller stopped early, as
            // PusblishBatch does after a break; the enumerator must support Reset.
            oEnum.Reset();
            while (oEnum.MoveNext())
            {
                if (oEnum.Current is IDisposable)
                {
                    // The empty using block exists only so that Dispose is called on the item.
                    using (IDisposable disposableItem = (IDisposable)oEnum.Current)
                    {

                    }
                }
            }
        }

        /// <summary>
        /// Builds a DorvolinCollection from comma-separated text, one item per piece, with no
        /// trimming; "A,B" gives two items, "A, B" gives "A" and " B", and "A,,B" includes an empty
        /// item.
        /// </summary>
        public static DorvolinCollection GenerateDorvolinCollection(string sList)
        {
            DorvolinCollection oCollection = new DorvolinCollection();
            // Null or empty text gives an empty collection, which Execute's Count checks catch for
            // -values.
            if (String.IsNullOrEmpty(sList)) return oCollection;
            string[] aArray = sList.Split(new char[] { ',' });
            foreach (string sItem in aArray)
            {
                // Missing.Value is passed as the second argument, which is how an omitted optional
                // argument is passed to a COM method from C#.
                oCollection.Add(sItem, System.Reflection.Missing.Value);

            }
            return oCollection;

        }

        /// <summary>
        /// Returns only the first line of the file; a read error is logged and yields the initial
        /// empty string, and an empty file yields null from ReadLine.
        /// </summary>
        public static string GetValuesFromFile(string sFilePath)
        {
            string sReadLine = "";
            try
            {
                using (StreamReader sr = new StreamReader(sFilePath))
                {
                    // Only this first line is used, so a list file must hold all of its
                    // comma-separated names on one line.
                    sReadLine = sr.ReadLine();
                }
            }
            catch (Exception e)
            {
                WriteLog("GenerateDorvolinCollectionFromFile Error: " + e.Message);
            }

            return sReadLine;
        }

        /// <summary>
        /// Resolves a switch value that is either inline text or a rooted path to a list file; it
        /// returns false only when the path is rooted but no file exists there.
        /// </summary>
        public static bool ValidateParamValue(string sParamValue, out string sValidValue)
        {
            // A relative path is not treated as a file, so a relative file name is used as literal
            // text.
            if (Path.IsPathRooted(sParamValue))
            {
                if (!File.Exists(sParamValue))
                {
                    sValidValue = String.Empty;
                    return false;
                }

                // Holds the file's first line, e.g. a file whose first line is "Class1,Class2"
                // yields "Class1,Class2"; a read failure still returns true here.
                sValidValue = GetValuesFromFile(sParamValue);
            }
            else
            {
                sValidValue = sParamValue;
            }
            return true;
        }


        /// <summary>
        /// Reads "yes" or "1" as true and "no" or "0" as false, in any case; other text goes to
        /// Boolean.TryParse, which yields false for input it cannot parse.
        /// </summary>
        public static bool TryParseBool(string value)
        {
            bool bReturn = false;
            if (String.Compare(value, "yes", true) == 0 || String.Compare(value, "1", true) == 0)
            {
                bReturn = true;
            }
            else if (String.Compare(value, "no", true) == 0 || String.Compare(value, "0", true) == 0)
            {
                bReturn = false;
            }
            else
                Boolean.TryParse(value, out bReturn);
            return bReturn;
        }


        /// <summary>
        /// Runs one invocation: parses argv, checks for conflicting switches, then shows help or
        /// logs in and dispatches on the first of -e, -i or -publish, or else runs -a and -ua; both
        /// -a and -ua run if both are present.
        /// </summary>
        public static void Execute(string[] strArgs)
        {

            // Retrieve arguments
            Arguments CommandLine = new Arguments(strArgs);

            // Access to parameters
            StringDictionary oParams = CommandLine.GetParameters();

            // The factory instance is used for the conflict check, not the static
            // m_oParamValidation field.
            ParamValidation oValidation = ParamValidation.CreateParamValidation();
            if (oParams.Count > 0)
            {
                string[] arrKeys = new string[oParams.Count];
                oParams.Keys.CopyTo(arrKeys, 0);

                // The run stops here, before any login, when IsConflict returns false for the
                // lower-cased switch names.
                if (!oValidation.IsConflict(arrKeys))
                {
                    WriteLog("There are conflict paramters");
                    Console.WriteLine(Resources.StringHelp);
                    return;
                }
            }

            // No switches, or -?, shows help and skips login, so this path also skips the EndExec
            // wait and the logout.
            if ((oParams.Count == 0) || oParams.ContainsKey("?"))
            {
                // Show help 
                Console.WriteLine(Resources.StringHelp);
            }
            else
            {

                // -l must have a value to take effect; a bare -l leaves logging on the console
                // only.
                if (oParams.ContainsKey("l"))
                {
                    if (!String.IsNullOrEmpty(oParams["l"]))
                    {
                        sm_sLogFile = oParams["l"];
                    }
                }

                string sUserName = "";
                string sPassword = "";

                // Without -u, both credentials stay empty and Login is still tried with them.
                if (oParams.ContainsKey("u"))
                {
                    sUserName = oParams["u"];
                    // Check has password
                    if (!oParams.ContainsKey("p"))
                    {
                        // With -u but no -p, the password is typed at a hidden prompt.
                        Console.Write("Please input password:");
                        sPassword = ReadPassword();
                    }
                    else
                    {
                        sPassword = oParams["p"];
                    }
                }

                // A failed login cleans up and returns at once, without the "press any key" pause
                // at EndExec.
                if (!Login(sUserName, sPassword))
                {
                    CleanUpAdminObject();
                    return;
                }

                // Check command Export Batch Class
                if (oParams.ContainsKey("e"))
                {
                    if (!oParams.ContainsKey("path"))
                    {
                        WriteLog("Please input file path(.cab file).");
                    }
                    else
                    {
                        // The export target path; it must include an existing folder.
                        string sFileName = oParams["path"];
                        bool bUserProfile = oParams.ContainsKey("userprofile");
                        bool bKCNSProfile = oParams.ContainsKey("kcns");

                        DorvolinCollection oClasses = null;

                        // For a bare file name such as "out.cab", GetDirectoryName returns an
                        // empty string, Directory.Exists returns false, and the export is refused.
                        if (!Directory.Exists(Path.GetDirectoryName(sFileName)))
                        {
                            WriteLog(string.Format("Error: The folder '{0}' isn't existed.", Path.GetDirectoryName(sFileName)));
                        }
                        else
                        {
                            // With no -class, an empty collection is passed to the export.
                            if (!oParams.ContainsKey("class"))
                            {
                                oClasses = new DorvolinCollection();
                            }
                            else
                            {
                                string sClassList = string.Empty;
                                // -class may be inline names or a rooted path to a file whose
                                // first line lists them; a rooted path with no file ends the run
                                // at EndExec.
                                if (!ValidateParamValue(oParams["class"], out sClassList))
                                {
                                    WriteLog(string.Format("Parameter -class: Invalid file path {0}.", oParams["class"]));
                                    goto EndExec;
                                }

                                // Check exist batchclass name
                                if (!String.IsNullOrEmpty(sClassList))
                                {
                                    // Each requested name must exactly match an existing
                                    // batch-class name, case included, because List.Contains uses
                                    // ordinal equality; the first unknown name ends the run.
                                    List<string> arrBCName = GetAllBatchClassesName();
                                    string[] arrClassName = sClassList.Split(',');
                                    foreach (string sClassName in arrClassName)
                                    {
                                        if (!arrBCName.Contains(sClassName))
                                        {
                                            WriteLog(string.Format("Error: The batch class {0} is not in the system.", sClassName));
                                            goto EndExec;
                                        }
                                    }
                                }

                                // The same text that passed the name check becomes the collection
                                // handed to ExportBatchClass.
                                oClasses = GenerateDorvolinCollection(sClassList);
                            }
                            ExportBatchClass(sFileName, oClasses, bUserProfile, bKCNSProfile);
                            // The collection is released only if it is a COM object, once the
                            // export has used it.
                            if (Marshal.IsComObject(oClasses)) Marshal.ReleaseComObject(oClasses);
                        }
                    }

                }
                // Check command Import BatchClass
                else if (oParams.ContainsKey("i"))
                {
                    // Check file path (-path) is provide
                    if (!oParams.ContainsKey("path"))
                    {
                        WriteLog("Please input file path(.cab file).");
                    }
                    else
                    {
                        // Import needs -path to name an existing file; relative paths are resolved
                        // against the current directory by File.Exists.
                        string sFileName = oParams["path"];
                        // Check file (-path) is exist or not
                        if (!File.Exists(sFileName))
                        {
                            WriteLog(string.Format("Parameter -path: Invalid file path {0}.", sFileName));
                        }
                        else
                        {
                            // With no -class, sClasses stays empty and an empty collection is
                            // passed to the import.
                            string sClasses = string.Empty;
                            if (oParams.ContainsKey("class"))
                            {
                                if (!ValidateParamValue(oParams["class"], out sClasses))
                                {
                                    WriteLog(string.Format("Parameter -class: Invalid file path {0}.", oParams["class"]));
                                    goto EndExec;
                                }
                            }
                            // Always false, so assignments are never requested from
                            // ImportBatchClass by this path.
                            bool bTransferFlags = false;
                            bool bUserProfile = oParams.ContainsKey("userprofile");
                            DorvolinApiTransferMode eTransferMode = DorvolinApiTransferMode.DorvolinApiTMRename;
                            try
                            {
                                // An absent -transfermode passes an empty string, which gives
                                // Rename; an unknown value is caught here, logged, and ends the
                                // run.
                                eTransferMode = ParseTransferModeValue((oParams.ContainsKey("transfermode") ? oParams["transfermode"] : string.Empty));
                            }
                            catch
                            {
                                WriteLog("Parameter -transfermode: Invalid parameter value.");
                                goto EndExec;
                            }

                            DorvolinApiKCNSProfilesImportMode KCNSMode = DorvolinApiKCNSProfilesImportMode.DorvolinApiKCNSPIMPNoImport;
                            try
                            {
                                // On import -kcns takes a value (Skip or Replace), while on export
                                // only its presence matters.
                                KCNSMode = ParseKCNSModeValue((oParams.ContainsKey("kcns") ? oParams["kcns"] : string.Empty));
                            }
                            catch
                            {
                                WriteLog("Parameter -kcns: Invalid parameter value.");
                                goto EndExec;
                            }

                            DorvolinCollection oClasses = null;
                            // Names in the import collection are not checked against the system,
                            // unlike on export.
                            oClasses = GenerateDorvolinCollection(sClasses);
                            ImportBatchClass(sFileName, oClasses, eTransferMode, bUserProfile, bTransferFlags, KCNSMode);
                            if (Marshal.IsComObject(oClasses)) Marshal.ReleaseComObject(oClasses);
                        }
                    }
                }
                // Check command publish batch
                else if (oParams.ContainsKey("publish"))
                {
                    // -publish takes the class name as its own value, e.g. "-publish MyClass"; a
                    // bare -publish stores null and is refused.
                    string sClass = oParams["publish"];
                    if (String.IsNullOrEmpty(sClass))
                    {
                        WriteLog("Please specify batch class name.");
                    }
                    else
                    {
                        PusblishBatch(sClass);
                    }
                }
                else
                {
                    // Check "A" and "UA" operator

                    if (oParams.ContainsKey("a"))
                    {
                        // Check values and class params 
                        if (oParams.ContainsKey("class") && oParams.ContainsKey("values"))
                        {
                            // -values is resolved the same way as -class: inline text or a rooted
                            // list file.
                            string sValues = string.Empty;
                            if (!ValidateParamValue(oParams["values"], out sValues))
                            {
                                WriteLog(string.Format("Parameter -values: Invalid file path {0}.", oParams["values"]));
                                goto EndExec;
                            }

                            DorvolinCollection oExternal = GenerateDorvolinCollection(sValues);
                            // An empty user, group or profile list ends the run; each early exit
                            // from here on releases oExternal first, because goto skips the
                            // release at the end of this block.
                            if (oExternal.Count == 0)
                            {
                                WriteLog("Parameter -values: The values param cann't be empty.");
                                if (Marshal.IsComObject(oExternal)) Marshal.ReleaseComObject(oExternal);
                                goto EndExec;
                            }

                            string sClasses = string.Empty;
                            // -class is resolved after -values, so a bad values path is reported
                            // first.
                            if (!ValidateParamValue(oParams["class"], out sClasses))
                            {
                                WriteLog(string.Format("Parameter -class: Invalid file path {0}.", oParams["class"]));
                                if (Marshal.IsComObject(oExternal)) Marshal.ReleaseComObject(oExternal);
                                goto EndExec;
                            }

                            // A list file whose first line is empty, or an empty file, gives empty
                            // or null text here and is refused.
                            if (String.IsNullOrEmpty(sClasses))
                            {
                                WriteLog("Parameter -class: The class param cann't be empty.");
                                if (Marshal.IsComObject(oExternal)) Marshal.ReleaseComObject(oExternal);
                                goto EndExec;
                            }

                            // The -a value chooses the kind of assignment, compared
                            // case-insensitively: user, group or RemoteProfile.
                            if (String.Compare(oParams["a"], "user", true) == 0)
                            {

                                AssignUser(sClasses, oExternal);
                            }
                            else if (String.Compare(oParams["a"], "group", true) == 0)
                            {
                                AssignGroup(sClasses, oExternal);
                            }
                            else if (String.Compare(oParams["a"], "RemoteProfile", true) == 0)
                            {
                                try
                                {
                                    // Remote-site profiles are passed as a plain string array, so
                                    // the -values text is resolved and split again here instead of
                                    // using oExternal.
                                    string sRemoteSitePath = Path.IsPathRooted(oParams["values"]) ? GetValuesFromFile(oParams["values"]) : oParams["values"];
                                    string[] sRemotSiteArray = sRemoteSitePath.Split(new char[] { ',' });
                                    AssignRemoteSiteProfile(sClasses, sRemotSiteArray);
                                }
                                catch (System.Exception e)
                                {
                                    WriteLog("Assign Remote Site Profile error: " + e.Message);
                                }


                            }
                            else
                            {
                                // Invalid value of param -a
                                WriteLog(string.Format(Resources.StringInvalidParamValue, "-a"));
                            }
                            // Releases the collection after any of the -a branches, including the
                            // invalid-value one.
                            if (Marshal.IsComObject(oExternal)) Marshal.ReleaseComObject(oExternal);
                        }
                        else
                        {
                            WriteLog(Resources.StringInvalidParamters);
                        }
                    }
                    // This is an independent if, not an else, so a command line holding both -a
                    // and -ua runs the assignment first and the unassignment second.
                    if (oParams.ContainsKey("ua"))
                    {
                        // Check values and class params 
                        if (oParams.ContainsKey("class") && oParams.ContainsKey("values"))
                        {
                            string sValues = string.Empty;
                            // The -ua branch uses nested else branches instead of goto, so every
                            // failure still falls through to EndExec.
                            if (!ValidateParamValue(oParams["values"], out sValues))
                            {
                                WriteLog(string.Format("Parameter -values: Invalid file path {0}.", oParams["values"]));
                            }
                            else
                            {
                                DorvolinCollection oExternal = GenerateDorvolinCollection(sValues);
                                // Each failure branch releases oExternal itself, because the
                                // release at the end only runs on the success path.
                                if (oExternal.Count == 0)
                                {
                                    WriteLog("Parameter -values: The values param cann't be empty.");
                                    if (Marshal.IsComObject(oExternal)) Marshal.ReleaseComObject(oExternal);
                                }
                                else
                                {
                                    string sClasses = string.Empty;
                                    if (!ValidateParamValue(oParams["class"], out sClasses))
                                    {
                                        WriteLog(string.Format("Parameter -class: Invalid file path {0}.", oParams["class"]));
                                        if (Marshal.IsComObject(oExternal)) Marshal.ReleaseComObject(oExternal);
                                    }
                                    else if (String.IsNullOrEmpty(sClasses))
                                    {
                                        WriteLog("Parameter -class: The class param cann't be empty.");
                                        if (Marshal.IsComObject(oExternal)) Marshal.ReleaseComObject(oExternal);
                                    }
                                    else
                                    {
                                        if (String.Compare(oParams["ua"], "user", true) == 0)
                                        {
                                            UnAssignUser(sClasses, oExternal);
                                        }
                                        else if (String.Compare(oParams["ua"], "group", true) == 0)
                                        {
                                            UnAssignGroup(sClasses, oExternal);
                                        }
                                        else if (String.Compare(oParams["ua"], "RemoteProfile", true) == 0)
                                        {
                                            // As with -a, profiles are split from the -values
                                            // text; oExternal's non-zero Count above means the
                                            // text is not empty here.
                                            string sRemoteSitePath = Path.IsPathRooted(oParams["values"]) ? GetValuesFromFile(oParams["values"]) : oParams["values"];

                                            string[] sRemotSiteArray = sRemoteSitePath.Split(new char[] { ',' });
                                            UnAssignRemoteSiteProfile(sClasses, sRemotSiteArray);
                                        }
                                        else
                                        {
                                            // Invalid value of param -ua
                                            WriteLog(string.Format(Resources.StringInvalidParamValue, "-ua"));
                                        }

                                        if (Marshal.IsComObject(oExternal)) Marshal.ReleaseComObject(oExternal);
                                    }
                                }
                            }

                        }
                        else
                        {
                            WriteLog(Resources.StringInvalidParamters);
                        }
                    }
                }
            // Every task path that passes login ends here, directly or by goto: it waits for a
            // key, then logs out and disposes the session.
            EndExec:
                Console.WriteLine("Press any key to exit program....");
                Console.ReadKey();
                CleanUpAdminObject();
            }


        }


        /// <summary>
        /// Exports the given classes and their optional user and KCNS profiles to sFileName through
        /// the session; API errors are logged, not thrown, so Execute carries on to its exit.
        /// </summary>
        public static void ExportBatchClass(string sFileName, DorvolinCollection oClasses, bool bExportUserProfile, bool bExportKCNSProfile)
        {
            try
            {
                WriteLog(string.Format("Exporting BatchClass ..."));
                // Needs a successful Login, because sm_oLoginApi is read without a null check; the
                // last argument is always false.
                sm_oLoginApi.ActiveApplication.ExportBatchClasses(oClasses, bExportUserProfile, bExportKCNSProfile, sFileName, false);
                WriteLog(String.Format("Export BatchClass completely"));
            }
            catch (Exception e)
            {
                WriteLog("ExportBatchClass Error: " + e.Message);
            }
        }

        /// <summary>
        /// Imports classes from the file with the chosen transfer and KCNS modes; errors are logged
        /// and swallowed.
        /// </summary>
        public static void ImportBatchClass(string sFileName, DorvolinCollection oClasses, DorvolinApiTransferMode eTransferMode, bool bImportUserProfile, bool bImportAssignments, DorvolinApiKCNSProfilesImportMode eKCNSMode)
        {
            try
            {
                WriteLog("Importing batch class ...");
                // The API takes the assignments flag before the user-profile flag, the reverse of
                // this method's own parameter order.
                sm_oLoginApi.ActiveApplication.ImportBatchClasses(sFileName, oClasses, eTransferMode, bImportAssignments, bImportUserProfile, eKCNSMode, false);
                WriteLog(String.Format("Import batch class completely"));
            }
            catch (Exception e)
            {
                WriteLog("ImportBatchClass Error: " + e.Message);
            }
        }

        /// <summary>
        /// Lists every batch-class name in the system for the export name check; exceptions are not
        /// caught here and so propagate to the caller.
        /// </summary>
        public static List<string> GetAllBatchClassesName()
        {
            List<string> arrBCName = new List<string>();
            // The collection and each class object are disposed by their using blocks as the loop
            // goes, so no CleanIEnum pass is needed.
            using (BatchClasses oBCList = sm_oLoginApi.ActiveApplication.BatchClasses)
            {
                IEnumerator oEnum = oBCList.GetEnumerator();
                BatchClass oBC = null;
                while (oEnum.MoveNext())
                {
                    // The name is copied out before the object is disposed at the end of this
                    // block.
                    using (oBC = (BatchClass)oEnum.Current)
                    {
                        arrBCName.Add(oBC.Name);
                    }
                }
            }

            return arrBCName;
        }

        /// <summary>
        /// Finds the first class whose name matches case-insensitively, publishes it, and logs the
        /// status and every warning and error; any exception is logged as a publish error.
        /// </summary>
        public static void PusblishBatch(string sClassName)
        {
            try
            {
                // Find specify batch class
                BatchClasses oBCList = sm_oLoginApi.ActiveApplication.BatchClasses;
                IEnumerator oEnum = oBCList.GetEnumerator();
                BatchClass oBC = null;
                bool bClassFound = false;
                // After the break, oBC still refers to the matched class, which the publish step
                // below uses.
                while (oEnum.MoveNext())
                {
                    oBC = (BatchClass)oEnum.Current;
                    if (String.Compare(sClassName, oBC.Name, true) == 0)
                    {
                        bClassFound = true;
                        break;
                    }
                }

                // Publish for specific class
                if (bClassFound)
                {
                    WriteLog(string.Format("Publishing: {0} ...", sClassName));
                    WriteLog("Validating batch integrity...");
                    // Publish must run before the warning, error and status properties are read,
                    // because those describe the publish just made.
                    oBC.Publish();
                    // Either list may be null; the count is then logged as 0 and the loop skipped.
                    DorvolinCollection oWarnings = (DorvolinCollection)oBC.PublishWarnings;
                    DorvolinCollection oErrors = (DorvolinCollection)oBC.PublishErrors;
                    WriteLog(String.Format("Publish result: {0}", oBC.PublishStatus));
                    WriteLog(string.Format("Warning Message: {0}", ((null != oWarnings) ? oWarnings.Count : 0)));
                    if (null != oWarnings)
                    {
                        foreach (var oWarning in oWarnings)
                        {
                            WriteLog(" - " + oWarning.ToString());
                        }
                    }
                    WriteLog(string.Format("Error Message: {0}", ((null != oErrors) ? oErrors.Count : 0)));
                    if (null != oErrors)
                    {
                        foreach (var oError in oErrors)
                        {
                            WriteLog(" - " + oError.ToString());
                        }
                    }
                    // The final message follows PublishStatus, and publish warnings alone do not
                    // change it.
                    if (oBC.PublishStatus)
                    {
                        WriteLog(string.Format("Publishing successful: {0}", sClassName));
                    }
                    else
                    {
                        WriteLog(string.Format("Publishing aborted: {0}", sClassName));
                    }
                }
                else
                {
                    WriteLog(string.Format("Publish Error: There isn't batch class named {0}", sClassName));
                }

                // The enumerator is cleaned after the last use of oBC because it also disposes the
                // matched class; the collection itself is disposed after its items.
                CleanIEnum(oEnum);
                oBCList.Dispose();
            }
            catch (Exception e)
            {
                WriteLog("Publish Error: " + e.Message);
            }
        }

        /// <summary>
        /// Assigns the given users to every batch class whose name is in the comma-separated list,
        /// matched case-insensitively, and logs whether any class matched; errors are logged.
        /// </summary>
        public static void AssignUser(string sClasses, DorvolinCollection oUsersName)
        {
            try
            {
                WriteLog("Assigning users to batch classes ...");
                // Both sides are lower-cased for the match, but names are not trimmed, so "A, B"
                // looks for "a" and " b".
                string[] arrClasses = sClasses.ToLower().Split(new char[] { ',' });
                bool bFoundBatchClass = false;
                using (BatchClasses oBCList = sm_oLoginApi.ActiveApplication.BatchClasses)
                {
                    IEnumerator oEnum = oBCList.GetEnumerator();
                    while (oEnum.MoveNext())
                    {
                        BatchClass oBC = (BatchClass)oEnum.Current;
                        // Every matching class gets the same user collection, and a name listed
                        // twice is still handled once, since each class is visited once.
                        if (arrClasses.Contains(oBC.Name.ToLower()))
                        {
                            oBC.AssignUsers(oUsersName);
                            bFoundBatchClass = true;
                        }
                    }

                    // Called inside the using so each class object is disposed before the
                    // collection is.
                    CleanIEnum(oEnum);
                    if (bFoundBatchClass)
                    {
                        WriteLog(String.Format("Assign Users to batch class completely"));
                    }
                    else
                    {
                        WriteLog(string.Format("Not found any of batch classes name: {0}", sClasses));
                    }
                }
            }
            catch (Exception e)
            {
                WriteLog("AssignUser error: " + e.Message);
            }
        }

        /// <summary>
        /// Unassigns the given users from every listed class, with the same matching and logging as
        /// AssignUser; the collection is disposed explicitly after CleanIEnum instead of through a
        /// using block.
        /// </summary>
        public static void UnAssignUser(string sClasses, DorvolinCollection oUsersName)
        {
            try
            {
                WriteLog("Unassigning users to batch classes ...");
                string[] arrClasses = sClasses.ToLower().Split(new char[] { ',' });
                // Needs a live session: a null sm_oLoginApi throws here and the exception is
                // logged.
                BatchClasses oBCList = sm_oLoginApi.ActiveApplication.BatchClasses;
                IEnumerator oEnum = oBCList.GetEnumerator();
                bool bFoundBatchClass = false;
                while (oEnum.MoveNext())
                {
                    BatchClass oBC = (BatchClass)oEnum.Current;
                    if (arrClasses.Contains(oBC.Name.ToLower()))
                    {
                        oBC.UnassignUsers(oUsersName);
                        bFoundBatchClass = true;
                    }
                }
                // Item cleanup comes before the collection's own Dispose, the same order as in
                // AssignUser.
                CleanIEnum(oEnum);
                oBCList.Dispose();

                if (bFoundBatchClass)
                {
                    WriteLog(String.Format("Unassign Users to batch class completely"));
                }
                else
                {
                    WriteLog(string.Format("Not found any of batch classes name: {0}", sClasses));
                }
            }
            catch (Exception e)
            {
                WriteLog("UnAssignUser User error: " + e.Message);
            }
        }

        /// <summary>
        /// Assigns the given groups to every listed class, matched case-insensitively without
        /// trimming, and reports whether any class matched.
        /// </summary>
        public static void AssignGroup(string sClasses, DorvolinCollection oGroupsName)
        {
            try
            {
                WriteLog("Assigning Groups to batch classes ...");
                string[] arrClasses = sClasses.ToLower().Split(new char[] { ',' });
                // The collection is disposed explicitly after CleanIEnum, as in UnAssignUser.
                BatchClasses oBCList = sm_oLoginApi.ActiveApplication.BatchClasses;
                IEnumerator oEnum = oBCList.GetEnumerator();
                bool bFoundBatchClass = false;
                while (oEnum.MoveNext())
                {
                    BatchClass oBC = (BatchClass)oEnum.Current;
                    if (arrClasses.Contains(oBC.Name.ToLower()))
                    {
                        oBC.AssignGroups(oGroupsName);
                        bFoundBatchClass = true;
                    }
                }
                CleanIEnum(oEnum);
                oBCList.Dispose();

                if (bFoundBatchClass)
                {
                    WriteLog(String.Format("Assign Groups to batch class completely"));
                }
                else
                {
                    WriteLog(string.Format("Not found any of batch classes name: {0}", sClasses));
                }
            }
            catch (Exception e)
            {
                WriteLog("Assign Groups error: " + e.Message);
            }
        }

        /// <summary>
        /// Unassigns the given groups from every listed class; matching, cleanup order and logging
        /// are the same as in AssignGroup.
        /// </summary>
        public static void UnAssignGroup(string sClasses, DorvolinCollection oGroupsName)
        {
            try
            {
                WriteLog("Unassigning Groups to batch classes ...");
                string[] arrClasses = sClasses.ToLower().Split(new char[] { ',' });
                BatchClasses oBCList = sm_oLoginApi.ActiveApplication.BatchClasses;
                IEnumerator oEnum = oBCList.GetEnumerator();
                bool bFoundBatchClass = false;
                while (oEnum.MoveNext())
                {
                    BatchClass oBC = (BatchClass)oEnum.Current;

                    if (arrClasses.Contains(oBC.Name.ToLower()))
                    {
                        oBC.UnassignGroups(oGroupsName);
                        bFoundBatchClass = true;
                    }
                }
                CleanIEnum(oEnum);
                oBCList.Dispose();

                if (bFoundBatchClass)
                {
                    WriteLog(String.Format("Unassign Groups to batch class completely"));
                }
                else
                {
                    WriteLog(string.Format("Not found any of batch classes name: {0}", sClasses));
                }
            }
            catch (Exception e)
            {
                WriteLog("UnAssignGroup error: " + e.Message);
            }
        }

        /// <summary>
        /// Assigns each profile name, one call each, to every listed class; the profile names come
        /// from a raw split and are not trimmed.
        /// </summary>
        public static void AssignRemoteSiteProfile(string sClasses, string[] sRemoteSiteProfiles)
        {
            try
            {
                WriteLog("Assigning Remotesite Profile to batch classes ...");
                string[] arrClasses = sClasses.ToLower().Split(new char[] { ',' });
                BatchClasses oBCList = sm_oLoginApi.ActiveApplication.BatchClasses;
                IEnumerator oEnum = oBCList.GetEnumerator();
                bool bFoundBatchClass = false;
                while (oEnum.MoveNext())
                {
                    BatchClass oBC = (BatchClass)oEnum.Current;
                    if (arrClasses.Contains(oBC.Name.ToLower()))
                    {
                        // The found flag is set inside this loop, but Split always returns at
                        // least one element, so any matched class sets it.
                        foreach (var sRemoteSite in sRemoteSiteProfiles)
                        {
                            oBC.AssignRemoteSiteProfile(sRemoteSite);
                            bFoundBatchClass = true;
                        }
                    }
                }
                CleanIEnum(oEnum);
                oBCList.Dispose();

                if (bFoundBatchClass)
                {
                    WriteLog(String.Format("Assign Remote Site Profile to batch class completely"));
                }
                else
                {
                    WriteLog(string.Format("Not found any of batch classes name: {0}", sClasses));
                }
            }
            catch (Exception e)
            {
                WriteLog("Assign Remote Site Profile error: " + e.Message);
            }
        }

        /// <summary>
        /// Unassigns each profile name from every listed class, mirroring AssignRemoteSiteProfile
        /// in its matching and cleanup.
        /// </summary>
        public static void UnAssignRemoteSiteProfile(string sClasses, string[] sRemoteSiteProfiles)
        {
            try
            {
                WriteLog("Unassigning Remotesite Profile to batch classes ...");
                string[] arrClasses = sClasses.ToLower().Split(new char[] { ',' });
                BatchClasses oBCList = sm_oLoginApi.ActiveApplication.BatchClasses;
                IEnumerator oEnum = oBCList.GetEnumerator();
                bool bFoundBatchClass = false;
                while (oEnum.MoveNext())
                {
                    BatchClass oBC = (BatchClass)oEnum.Current;
                    if (arrClasses.Contains(oBC.Name.ToLower()))
                    {
                        // Profiles are removed one call per name, in the order given on the
                        // command line.
                        foreach (string sRemoteSite in sRemoteSiteProfiles)
                        {
                            oBC.UnassignRemoteSiteProfile(sRemoteSite);
                            bFoundBatchClass = true;
                        }
                    }
                }
                CleanIEnum(oEnum);
                oBCList.Dispose();

                if (bFoundBatchClass)
                {
                    WriteLog(String.Format("Unassign Remote Site Profile to batch class completely"));
                }
                else
                {
                    WriteLog(string.Format("Not found any of batch classes name: {0}", sClasses));
                }
            }
            catch (Exception e)
            {
                WriteLog("UnAssignRemoteSiteProfile error: " + e.Message);
            }
        }
    }
}
