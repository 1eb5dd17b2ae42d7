namespace Studio.Data.Driver.Utilities
{
    using System.IO;

    /// <summary>
    /// A class that holds a set of tools that aim help during language change
    /// </summary>
    public partial class ToolsLanguageChangeUtils
    {
        /// <summary>
        /// Method fully changes language for all required driver files
        /// </summary>
        /// <param name="language">Language selected from GUI</param>
        /// <param name="targetHelpFilePath">Output (destination) path of the target help file</param>
        /// <param name="targetResFilePath">Output (destination) path of the target resource file</param>
        /// <param name="srcHelpFileNamePrefix">Source help file name prefix (i.e. helpfile_ for helpfile_English.chm)</param>
        /// <param name="srcResFileNamePrefix">Source resource file name prefix (i.e. resfile_ for resfile_English.dll)</param>
        /// <param name="appName">The application name, for which the language switch was commenced</param>
        /// <param name="helpFileExt">Help file extension</param>
        public static void ChangeEditorLanguage(string language, 
            string targetHelpFilePath, 
            string targetResFilePath,
            string srcHelpFileNamePrefix,
            string srcResFileNamePrefix,
            string appName,
            string helpFileExt)
        {
            string strResFilename;              // Source Resource Filename
            string strHelpFilename;             // Source Help Filename
            string sourceHelpPath;              // Source help path
            string sourceResourcePath;          // Source resource path

            // Matching ignores case, e.g. "en-gb" selects English. A null language throws
            // NullReferenceException here.
            switch (language.ToUpper())
            {
            case "EN-GB":
                // E.g. prefix "studio_" with extension "chm" gives "studio_English.chm". The
                // extension must not include its own dot.
                strHelpFilename = string.Concat(srcHelpFileNamePrefix, "English.", helpFileExt);  //e.g. studio_English.chm
                strResFilename = string.Concat(srcResFileNamePrefix, "English.dll");            //e.g. studioUI_English.dll
                break;

            case "DE-DE":
                strHelpFilename = string.Concat(srcHelpFileNamePrefix, "Deutch.", helpFileExt);   //e.g. studio_Deuctch.chm
                strResFilename = string.Concat(srcResFileNamePrefix, "Deutch.dll");             //e.g. studioUI_Deuctch.dll
                break;

            case "ES-ES":
                strHelpFilename = string.Concat(srcHelpFileNamePrefix, "Espagnol.", helpFileExt);  //e.g. studio_Espagnol.chm
                strResFilename = string.Concat(srcResFileNamePrefix, "Espagnol.dll");           //e.g. studioUI_Espagnol.dll
                break;

            case "FR-FR":
                strHelpFilename = string.Concat(srcHelpFileNamePrefix, "Francais.", helpFileExt);  //e.g. studio_Francais.chm
                strResFilename = string.Concat(srcResFileNamePrefix, "Francais.dll");           //e.g. studioUI_Francais.dll
                break;

            case "RU-RU":
                strHelpFilename = string.Concat(srcHelpFileNamePrefix, "Russian.", helpFileExt);  //e.g. studio_Russian.chm
                strResFilename = string.Concat(srcResFileNamePrefix, "Russian.dll");            //e.g. studioUI_Russian.dll
                break;

            case "ZH-CN":
                strHelpFilename = string.Concat(srcHelpFileNamePrefix, "Chinese.", helpFileExt);  //e.g. studio_Chinese.chm
                strResFilename = string.Concat(srcResFileNamePrefix, "Chinese.dll");            //e.g. studioUI_Chinese.dll
                break;

            // An unlisted culture falls back to English and logs two warnings before any file
            // check.
            default:        // If selected language is unavailable pick English language
                strHelpFilename = string.Concat(srcHelpFileNamePrefix, "English.", helpFileExt);  //e.g. studio_English.chm
                strResFilename = string.Concat(srcResFileNamePrefix, "English.dll");            //e.g. studioUI_English.dll
                Studio.Logger.EventLogger.Instance.WriteWarning(
                    string.Format("Unable to change the language of the {0}. Cause: No resource file in the specified language available. English resource file will be used instead.",
                    appName));
                Studio.Logger.EventLogger.Instance.WriteWarning(
                    string.Format("Unable to change the language of the {0} help file. Cause: No help file in the specified language available. English help file will be used instead.",
                    appName));
                break;
            }


            // Join the working directory path with the selected resource file name
            sourceHelpPath = Path.Combine(Path.GetDirectoryName(targetHelpFilePath), strHelpFilename);

            // From selected file create a Source Resource file path string
            sourceResourcePath = Path.Combine(Path.GetDirectoryName(targetResFilePath), strResFilename);

            // If selected Resource file or selected Help file doesn't exist, fall back to English and pass a warning message to the Trace
            if (!File.Exists(sourceHelpPath) || !File.Exists(sourceResourcePath))
            {
                // If either file of the chosen language is missing, both files switch to English,
                // so help and resources always stay in the same language.
                strHelpFilename = string.Concat(srcHelpFileNamePrefix, "English.", helpFileExt);  //e.g. studio_English.chm
                strResFilename = string.Concat(srcResFileNamePrefix, "English.dll");            //e.g. studioUI_English.dll
                // Join the working directory path with the selected resource file name
                sourceHelpPath = Path.Combine(Path.GetDirectoryName(targetHelpFilePath), strHelpFilename);

                // From selected file create a Source Resource file path string
                sourceResourcePath = Path.Combine(Path.GetDirectoryName(targetResFilePath), strResFilename);

                Studio.Logger.EventLogger.Instance.WriteWarning(
                    string.Format("Unable to change the language of the {0}. Cause: Specified language is unavailable. English language will be used instead.",
                    appName));
            }

            // A missing English help file stops the change, and nothing is copied.
            if (!File.Exists(sourceHelpPath))
            {
                Studio.Logger.EventLogger.Instance.WriteWarning(
                    string.Format("Unable to change the language of the {0}. Cause: No help file in the specified language available ({1}).",
                    appName, sourceHelpPath));
            }
            else
            {
                // Reached only when the help file exists, so a missing resource file also stops
                // the change without copying.
                if (!File.Exists(sourceResourcePath))
                {
                    Studio.Logger.EventLogger.Instance.WriteWarning(
                        string.Format("Unable to change the language of the {0}. Cause: No resource file in the specified language available ({1}).",
                        appName, sourceResourcePath));
                }
                else
                {
                    // Check if selected files are accessible. Auxiliary Dlls are more likely to be locked for writing
                    if (!FileLocked(targetHelpFilePath) && !FileLocked(targetResFilePath))
                    {
                        // Copy files from selected directory(same as source files) to the working directory
                        if (!Copy(sourceHelpPath, targetHelpFilePath))
                        {
                            // A failed help copy is only logged; the resource copy below is still
                            // attempted.
                            Studio.Logger.EventLogger.Instance.WriteWarning(
                                string.Format("Unable to change the language of the {0} help file. Cause: Error during copying {1} to {2}.",
                                appName, sourceHelpPath, targetHelpFilePath));
                        }

                        // Copy files from selected directory(same as source files) to the working directory
                        if (!Copy(sourceResourcePath, targetResFilePath))
                        {
                            Studio.Logger.EventLogger.Instance.WriteWarning(
                                string.Format("Unable to change the language of the {0}. Cause: Error during copying {1} to {2}.",
                                appName, sourceResourcePath, targetResFilePath));
                        }
                    }
                    else
                    {
                        // If either target is locked, neither file is copied, which avoids
                        // switching only one of the pair.
                        Studio.Logger.EventLogger.Instance.WriteWarning(
                            string.Format("Unable to change the language of the {0}. Cause: {0} is probably in use.",
                            appName));
                    }
                }
            }
        }
    }
}
