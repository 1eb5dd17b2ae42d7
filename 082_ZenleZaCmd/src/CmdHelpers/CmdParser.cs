/*
 * Parses the command line into a CmdConfig and a list of commands. Process handles the encrypt
 * option, which needs a string and only prints the result of Authorization.Encrypt. Otherwise it
 * calls Parse, which takes the first argument as the configuration file and hands the rest to
 * ParserOption. ParserOption groups each "--" option with the values that follow it and applies
 * the data model folder, language and log folder options at once to the shared static
 * mLocalConfig. Every other option is stored in mOptions, which GetCommandNum and GetCommand read,
 * so Process must have reached ParserOption before they are called.
 */
using ZenleZa.Data.Authorization;
using ZenleZa.Transfer.Common;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;

namespace ZenleZa.Cmd.CmdHelpers
{
    internal class CmdParser
    {
        /// <summary>
        /// Commands other than the folder and language options, in command-line order, each paired
        /// with its values; this list is rebuilt on each call to ParserOption.
        /// </summary>
        private static List<(string, List<string>)> mOptions;
        /// <summary>
        /// Filled while parsing; Process returns a copy of it rather than this instance.
        /// </summary>
        private static CmdConfig mLocalConfig { get; set; }

        static CmdParser()
        {
            mLocalConfig = new CmdConfig();
        }

        private static bool ParseEncrypt(string val)
        {
            // The caller returns null right after this call, so no command runs once encryption
            // has been requested.
            Console.WriteLine("Encrypted data: " + Authorization.Encrypt(val));
            return true;
        }

        /// <summary>
        /// Appends a backslash unless the path already ends with one, so "C:\logs" becomes
        /// "C:\logs\" and "C:\logs\" stays as it is.
        /// </summary>
        private static string DirSeparator(string s)
        {
            if (!s.EndsWith("\\"))
            {
                s += "\\";
            }

            return s;
        }

        private static void ProcessDataModel(List<string> list)
        {
            if (list == null)
            {
                return;
            }

            // An option given with no value, such as "--data_model_dir" followed by another option
            // or by nothing, throws; Process turns that into a logged error.
            if (list.Count < 1)
            {
                throw new Exception("Data model directory was not specified.");
            }

            // Only the first value is used; any further values after the option are ignored.
            Utils.CheckIfDirectoryExists(list[0]);
            mLocalConfig.DataModelsFolderPath = DirSeparator(list[0]);
        }

        private static void ProcessDataModelLang(List<string> list)
        {
            if (list == null)
            {
                return;
            }

            if (list.Count < 1)
            {
                throw new Exception("Preferred data model language was not specified.");
            }

            mLocalConfig.PreferredDataModelLanguage = list[0];
        }

        private static void ProcessLogDir(List<string> list)
        {
            if (list == null)
            {
                return;
            }

            if (list.Count < 1)
            {
                throw new Exception("Log folder directory was not specified.");
            }

            // Unlike the data model folder, a missing log folder is created with
            // Directory.CreateDirectory before Utils.CheckIfDirectoryExists runs on it.
            if (!Directory.Exists(list[0]))
            {
                Directory.CreateDirectory(list[0]);
            }

            Utils.CheckIfDirectoryExists(list[0]);
            mLocalConfig.LogFolderPath = DirSeparator(list[0]);
        }

        private static void ParserOption(string[] args)
        {
            mOptions = new List<(string, List<string>)>();

            if (args.Length == 0)
            {
                return;
            }

            // Tokens that come before the first "--" option are never read.
            for (int i = 0; i < args.Length; ++i)
            {
                if (args[i].StartsWith("--"))
                {
                    var opt = args[i];
                    // The inner loop collects values until the next "--" token; stepping i back
                    // before breaking lets the outer loop's increment land on that token. Example:
                    // "--send a.set --log_dir L" puts ("--send", [a.set]) in mOptions and sets L
                    // as the log folder.
                    i++;
                    var opts = new List<string>();
                    for (; i < args.Length; ++i)
                    {
                        if (args[i].StartsWith("--"))
                        {
                            i--;
                            break;
                        }

                        opts.Add(args[i]);
                    }

                    // Option names are matched exactly, including case.
                    switch (opt)
                    {
                        case "--data_model_dir":
                            ProcessDataModel(opts);
                            break;
                        case "--data_model_lang":
                            ProcessDataModelLang(opts);
                            break;
                        case "--log_dir":
                            ProcessLogDir(opts);
                            break;
                        default:
                            mOptions.Add((opt, opts));
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// The first argument is passed to Utils.CheckIfFileExists and stored as the configuration
        /// file name; options are only looked for after it.
        /// </summary>
        private static void Parse(string[] args)
        {
            if (args.Length == 0)
            {
                throw new Exception("Configuration file was not specified.");
            }

            Utils.CheckIfFileExists(args[0]);
            mLocalConfig.ConfigFileName = args[0];

            ParserOption(args.Skip(1).ToArray());
        }

        private static void ShowUsage()
        {
            StringBuilder usage = new StringBuilder();
            usage.AppendLine("The tool for transferring the settings from / to Courier IEDs");

            usage.AppendLine("Usage: " + Assembly.GetExecutingAssembly().GetName().Name + " <config_file> <options>");
            usage.AppendLine("\nOptions");
            usage.AppendLine("  --extract <setting_file_path>                                         Extract settings from Courier IED");
            usage.AppendLine("  --send <setting_file_path>                                            Send settings to Courier IED");
            usage.AppendLine("  --extractcell [0001] [...] --outcell <csv_file_path>                  Read values from specific cells and write to csv file");
            usage.AppendLine("                             --continueOnMissingCell");
            usage.AppendLine("  --extractcell <cell_file_path> --outcell <csv_file_path>              Read values from specific file path and write to csv file");
            usage.AppendLine("                                 --continueOnMissingCell");
            usage.AppendLine("  --sendCID <cid_file_path>                                             Send specific CID file to Courier IED");
            usage.AppendLine("  --sendMCL <mcl_file_path>                                             Send specific MCL file to Courier IED");
            usage.AppendLine("  --extractCID <cid_file_path>                                          Read inactive CID from Courier IED");
            usage.AppendLine("  --extractMCL <mcl_file_path>                                          Read inactive MCL from Courier IED");
            usage.AppendLine("  --extractActiveCID <cid_file_path>                                    Read active CID from Courier IED");
            usage.AppendLine("  --extractActiveMCL <mcl_file_path>                                    Read active MCL from Courier IED");
            usage.AppendLine("  --switchbanks                                                         Switch banks");
            usage.AppendLine("  --sendPSL <psl_file_path> --group <number>                            Send specific PSL file to Courier IED");
            usage.AppendLine("                            --crc [EnhancedLogic | Logic | Full]");
            usage.AppendLine("  --extractPSL <psl_file_path> --group <number>                         Read specific PSL file from Courier IED");
            usage.AppendLine("  --showDisturbances                                                    Show disturbance records");
            usage.AppendLine("  --extractDisturbances <directory_path> --comtradeFormat [1991 | 2001] Read disturbance records from Courier IED");
            usage.AppendLine("                        --disturbanceID [All | Latest <number> | 1,2-7]");
            usage.AppendLine("  --extractEvents <event_file_path> [--latest <number> |                Read events from Courier IED");
            usage.AppendLine("                                     --dateFrom dd.mm.yyyy hh:mm:ss");
            usage.AppendLine("                                     --dateTo dd.mm.yyyy hh:mm:ss]");
            usage.AppendLine("  -e --encrypt <string>                                                 Encrypt the authentication password");
            usage.AppendLine("\nOptional\n");
            usage.AppendLine("  --data_model_dir <dir>         Use the specified data models folder path");
            usage.AppendLine("  --data_model_lang lang         Preferred data model language");
            usage.AppendLine("  --log_dir <dir>                Log folder path");
            Logger.Info(usage.ToString(), false, false);
        }

        /// <summary>
        /// Returns null when usage is shown, after encryption, or when any step throws, in which
        /// case the message is logged; otherwise it returns a copy of the parsed settings.
        /// </summary>
        internal static CmdConfig Process(string[] args)
        {
            if (args.Length < 1)
            {
                ShowUsage();
                return null;
            }

            try
            {

                var firstParam = args[0];

                // "--encrypt" takes this path only as the first argument; further along it would
                // be stored in mOptions like any other option.
                switch (firstParam)
                {
                    case "-e":
                    case "--encrypt":
                        if (args.Length < 2)
                        {
                            throw new Exception("Invalid encryption command line.");
                        }

                        ParseEncrypt(args[1]);
                        return null;
                }

                Parse(args);
            }
            catch (Exception e)
            {
                Logger.Error(e.Message);
                return null;
            }

            // Returning a copy keeps later changes to the static mLocalConfig from reaching the
            // caller's object.
            return new CmdConfig(mLocalConfig);
        }

        public static int GetCommandNum()
        {
            return mOptions.Count;
        }

        public static (string, List<string>) GetCommand(int v)
        {
            // An out-of-range index yields an empty name with an empty value list instead of
            // throwing.
            if (v < 0 || v >= mOptions.Count()) return ("", new List<string>());

            return mOptions[v];
        }
    }
}
