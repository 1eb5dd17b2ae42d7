using System;
using System.IO;
using System.Reflection;
using System.Security.Principal;
using System.Text;

namespace ACLManipUtil
{
    internal class Program
    {
        /// <summary>
        /// Exit codes: positive means partial success, zero full success, negative means nothing
        /// was modified.
        /// </summary>
        private static readonly int RET_SUCCESS_WITH_WARN = 1;
        private static readonly int RET_SUCCESS = 0;
        private static readonly int RET_ERR_INVALID_CMDLINE_PARAMS = -1;
        private static readonly int RET_ERR_FAILURE_NO_ACL_MODIFIED = -2;
        private static readonly int RET_ERR_FAILURE_NO_ACL_MODIFIED_READ_LISTING_ISSUE = -3;

        /// <summary>
        /// Validation runs before the log is initialized, so command-line errors produce help text
        /// only and no log file.
        /// </summary>
        private static int Main(string[] args)
        {
            if (!ValidateInput(args))
            {
                PrintHelp();
                return Program.RET_ERR_INVALID_CMDLINE_PARAMS;
            }

            // init log first
            ProgramLog.Init(args[1]);

            // Exactly two arguments means a single path; three means the first argument is a
            // listing file.
            return args.Length == 2 ? ACLManipSingleEntry(args[0]) : ACLManipEntriesFromListingFile(args[0]);
        }

        /// <summary>
        /// Executes acl manipulation utility process on single entry (file/folder).
        /// </summary>
        /// <param name="entry">File or folder on which ACL will be modified.</param>
        /// <returns></returns>
        private static int ACLManipSingleEntry(string entry)
        {
            // The world SID is built fresh for each entry; a true result means the descriptor was
            // written back without error.
            if (Manipulator.PurgeExplicitAccessRules(entry, new SecurityIdentifier(WellKnownSidType.WorldSid, null)) == true)
            {
                ProgramLog.Log(string.Format("ACL manipulation successful for '{0}'.", entry));
                return Program.RET_SUCCESS;
            }

            ProgramLog.Warning(string.Format("ACL manipulation failed for '{0}'.", entry));
            return Program.RET_ERR_FAILURE_NO_ACL_MODIFIED;
        }

        /// <summary>
        /// Executes acl manipulation utility process on enties provided in listing file.
        /// </summary>
        /// <param name="pathToListingFile">File or folder on which ACL will be modified.</param>
        /// <returns></returns>
        private static int ACLManipEntriesFromListingFile(string pathToListingFile)
        {
            // read all entries (whole file is expected to list only single entries, no listings within)
            string[] entries;
            try
            {
                // The listing is read as UTF-16, so a file in another encoding yields garbled
                // paths that then fail validation one by one.
                entries = File.ReadAllLines(pathToListingFile, Encoding.Unicode);
            }
            catch (Exception ex)
            {
                ProgramLog.Error(String.Format("Unable to read content of the listing file. Path: '{0}', exception: '{1}'.", pathToListingFile, ex.ToString()));
                return Program.RET_ERR_FAILURE_NO_ACL_MODIFIED_READ_LISTING_ISSUE;
            }

            // process sigle entries
            bool success_there_was_one = false;
            bool failure_there_was_one = false;
            // Blank lines are processed too; each is rejected as an empty path and counts as a
            // failure.
            foreach (string entry in entries)
            {
                if (ACLManipSingleEntry(entry) == Program.RET_SUCCESS)
                {
                    success_there_was_one = true;
                }
                else
                {
                    failure_there_was_one = true;
                }
            }

            // success
            if (success_there_was_one)
            {
                // Any mix of successes and failures gives 1; an empty listing has neither and
                // falls through to -2.
                if (failure_there_was_one)
                {
                    return Program.RET_SUCCESS_WITH_WARN;
                }
                else
                {
                    return Program.RET_SUCCESS;
                }
            }

            // failure
            return Program.RET_ERR_FAILURE_NO_ACL_MODIFIED;
        }

        /// <summary>
        /// Validates command line parameters.
        /// </summary>
        /// <param name="args">Array of command line parameters where first item is Path to file or folder and second is path to log file.</param>
        /// <returns>True if input is valid, otherwise false.</returns>
        private static bool ValidateInput(string[] args)
        {
            // check input is consited of 2 parameters (LISTING as third optional parameter)
            if (args != null)
            {
                // args[1] is the log path; the LISTING keyword is matched case-insensitively and
                // any other third argument is rejected.
                if ((args.Length == 2 && !string.IsNullOrEmpty(args[0]) && !string.IsNullOrEmpty(args[1])) ||
                    (args.Length == 3 && !string.IsNullOrEmpty(args[0]) && !string.IsNullOrEmpty(args[1]) &&
                        string.Compare("LISTING", args[2], StringComparison.InvariantCultureIgnoreCase) == 0))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Displays help.
        /// </summary>
        private static void PrintHelp()
        {
            // CodeBase is a URI, and only its last segment is used as the program name in the
            // usage text.
            string app_name = Path.GetFileName(Assembly.GetExecutingAssembly().CodeBase);
            string text;
            text =
                "Zallanex Electric (R) ACL Manipulation Utility." + "\n" +
                "Copyright (C) Zallanex Electric 2015. All rights reserved." + "\n" + "\n" +
                "Usage:" + "\n" +
                string.Format("{0} <file/folder> <path_to_log_file>", app_name) + "\n" +
                string.Format("{0} <file/folder_listing_file> <path_to_log_file> LISTING", app_name) + "\n" + "\n" +

                "Examples:" + "\n" +
                string.Format("{0} \"SomeFile.txt\" \"log.txt\"", app_name) + "\n" +
                string.Format("{0} \"Folder\" \"log.txt\"", app_name) + "\n" +
                string.Format("{0} \"FilesAndFoldersList.txt\" \"log.txt\" LISTING", app_name);

            Console.Out.WriteLine(text);
        }
    }
}
