/*
 * Puts backed-up preference directories back and, when the application version changes, upgrades
 * certain copied files for the new version. OnRunAction calls RestoreDir for each entry in
 * Config.DirectoriesList; RestoreDir resolves the source from the entry's BackupPath and the
 * target from its path for Config.WorkModeTo, both through Config.ProcessPath with
 * Config.Username, recreates the target empty and copies the top-level files except those marked
 * DoNotCopy. Each copied file is then checked against the special-file kinds, and at most one
 * upgrade edits it in place through XmlDocument, ConnectionsUpdater or ExternalEditorsUpdater.
 * Results are combined so one failure makes the action return false while later files and
 * directories are still processed.
 */
using System;
using System.Linq;
using System.IO;
using System.Xml;

using LANRATEC.Tools.PreferencesUpdater.Helpers;

namespace LANRATEC.Tools.PreferencesUpdater.Actions
{
    class RestoreAction : AbstractConfigurationAction
    {
        public RestoreAction(CommandLineHelper cmd)
            : base(cmd)
        {
        }

        protected override bool OnRunAction()
        {
            // Starts true, so an empty DirectoriesList gives a successful restore.
            bool all = true;
            ProgramLog.Log("Restore operation started.");
            // Both version pairs are logged because the upgrade step in RestoreDir depends on
            // whether they differ.
            ProgramLog.Log(string.Format("Application version (from): {0}, file version (from): {1}, brand (from): {2}, application version (to): {3}, file version (to): {4}, brand (to): {5}.",
                Config.AppAssemblyVersionFrom, Config.AppFileVersionFrom, Config.AppCompanyNameFrom,
                Config.AppAssemblyVersionTo, Config.AppFileVersionTo, Config.AppCompanyNameTo));

            try
            {	            
                bool res;

                foreach (ConfigurationDirectory dir in Config.DirectoriesList)
                {
                    res = RestoreDir(dir); 
                    // A failed directory only clears all; the remaining directories are still
                    // restored.
                    all &= res;
                }
            }
            catch(Exception ex)
            {
                // As in the backup action, an exception here clears all, so the method
                // returns false.
                all = false;
                ProgramLog.Error(string.Format("A problem occured during restore. Exception message: {0}, exception type: {1}.",
                    ex.Message, ex.GetType().ToString()));
            }
            finally
            {
                // Written whether or not an exception occurred.
                ProgramLog.Log("Restore operation finished.");
            }
            
            return all;
        }

        #region Implementation

        private bool RestoreDir(ConfigurationDirectory dir)
        {
            // get work dirs
            string srcPath = dir.BackupPath;
            // The source is the backup and the target comes from WorkModeTo, so files saved from
            // one work mode's location can land in another's.
            string dstPath = dir.GetWorkModeAppPath(Config.WorkModeTo);

            // process path
            srcPath = Config.ProcessPath(srcPath, false, Config.Username);
            // The target path is processed with true as the second argument, while the source here
            // and both paths in the backup action use false.
            dstPath = Config.ProcessPath(dstPath, true, Config.Username);

            ProgramLog.Log("Performing directory restore.");
            ProgramLog.Log(string.Format("Source dir: {0}.", srcPath));
            ProgramLog.Log(string.Format("Target dir: {0}.", dstPath));

            // A missing backup fails this directory before the target is deleted, so the current
            // preferences stay in place.
            if (!Directory.Exists(srcPath))
            {
                ProgramLog.Error("Source dir doesn't exist.");
                return false;
            }

            // Current target preferences are removed entirely; files there that the backup lacks
            // are not kept.
            if (Directory.Exists(dstPath))
            {
                try
                {
                    Directory.Delete(dstPath, true);
                }
                catch
                {
                    ProgramLog.Error("Destination directory cannot be deleted.");
                    return false;
                }
            }
            try
            {
                Directory.CreateDirectory(dstPath);
            }
            catch
            {
                ProgramLog.Error("Destination directory cannot be created.");
                return false;
            }

            ProgramLog.Log("Copying directory files.");

            // Only top-level files are restored; subdirectories of the backup are skipped.
            string[] srcFiles = Directory.GetFiles(srcPath);
            bool all = true;
            string srcFileName;
            string dstFileName;

            foreach (string srcFile in srcFiles)
            {
                srcFileName = Path.GetFileName(srcFile);
                dstFileName = Path.Combine(dstPath, srcFileName);

                // check if this file is the file to ignore
                if (dir.IsSpecialFile(srcFileName, SpecialFileTreatment.DoNotCopy))
                {
                    ProgramLog.Log(string.Format("Ignoring file: {0}.", srcFile));
                    continue;
                }

                ProgramLog.Log(string.Format("Source file: {0}.", srcFile));
                ProgramLog.Log(string.Format("Target file: {0}.", dstFileName));

                try
                {
                    File.Copy(srcFile, dstFileName, true);
                }
                catch
                {
                    ProgramLog.Error("File cannot be copied.");
                    // The upgrade checks below still run for this file even when its copy failed.
                    all = false;
                }

                // if either file version or file assembly version is different, update the copied preferences file
                if (Config.AppAssemblyVersionFrom.CompareTo(Config.AppAssemblyVersionTo) != 0 || 
                    Config.AppFileVersionFrom.CompareTo(Config.AppFileVersionTo) != 0)
                {
                    if (dir.IsSpecialFile(srcFileName, SpecialFileTreatment.UserConfig))
                    {
                        ProgramLog.Log(string.Format("User config upgrade started for the file: {0}.", dstFileName));
                        bool ok = UpgradeUserConfigFile(dstFileName);
                        // A failed upgrade marks the directory as failed but leaves the copied
                        // file in the target.
                        all &= ok;
                        ProgramLog.Log("User config upgrade finished.");
                    }
                    else if (dir.IsSpecialFile(srcFileName, SpecialFileTreatment.DefaultConnection))
                    {
                        ProgramLog.Log(string.Format("Default connections upgrade started for the file: {0}.", dstFileName));
                        bool ok = UpgradeDefaultConnections(dstFileName);
                        all &= ok;
                        ProgramLog.Log("Default connections upgrade finished.");
                    }
                    else if (dir.IsSpecialFile(srcFileName, SpecialFileTreatment.PredefinedConnection))
                    {
                        ProgramLog.Log(string.Format("Predefined connections upgrade started for the file: {0}.", dstFileName));
                        bool ok = UpgradePredefinedConnections(dstFileName);
                        all &= ok;
                        ProgramLog.Log("Predefined connections upgrade finished.");
                    }
                    else if (dir.IsSpecialFile(srcFileName, SpecialFileTreatment.ScanNetworkConnection))
                    {
                        ProgramLog.Log(string.Format("Scan network connections upgrade started for the file: {0}.", dstFileName));
                        bool ok = UpgradeScanNetworkConnections(dstFileName);
                        all &= ok;
                        ProgramLog.Log("Scan network connections upgrade finished.");
                    }
                    else if (dir.IsSpecialFile(srcFileName, SpecialFileTreatment.ExternalEditor))
                    {
                        ProgramLog.Log(string.Format("External editors upgrade started for the file: {0}.", dstFileName));
                        bool ok = UpgradeExternalEditors(dstFileName);
                        all &= ok;
                        ProgramLog.Log("External editors upgrade finished.");
                    }                    
                }
            }

            ProgramLog.Log("Directory restore finished.");

            return all;
        }

        /// <summary>
        /// Loads the copied user config as XML, forces two settings, drops a deprecated settings
        /// section and saves over the same file; a load or save failure logs and returns false.
        /// </summary>
        private static bool UpgradeUserConfigFile(string userConfigFilePath)
        {
            XmlDocument doc = new XmlDocument();
            // A null resolver keeps the loader from fetching external resources, such as DTDs or
            // entities, that the file refers to.
            doc.XmlResolver = null;
            try
            {
                doc.Load(userConfigFilePath);
            }
            catch
            {
                ProgramLog.Error(string.Format("Unable to load Xml file: {0}.", userConfigFilePath));
                return false;
            }

            string xPath;
            XmlNodeList nodes;

            // change the "PromptMigrateAppPreferences" preference to "True"
            xPath = "/configuration/userSettings/Studio.Settings.Properties.Settings/setting[@name='PromptMigrateAppPreferences']/value";
            // SelectNodes gives an empty list when a setting is absent, so a missing setting is
            // left missing, not added.
            nodes = doc.SelectNodes(xPath);
            foreach (XmlNode node in nodes) { node.InnerText = "True"; }

            // change the "SafeRepositoryEnabled" preference to "False"
            xPath = "/configuration/userSettings/Studio.Settings.Properties.Settings/setting[@name='SafeRepositoryEnabled']/value";
            nodes = doc.SelectNodes(xPath);
            foreach (XmlNode node in nodes) { node.InnerText = "False"; }
            
            // remove the deprecated preferences
            xPath = "/configuration/userSettings/Studio.Properties.Settings";
            {
                XmlNodeList fileNodes = doc.SelectNodes(xPath);
                // The whole Studio.Properties.Settings element goes, with every setting inside it.
                foreach (XmlNode fileNode in fileNodes) { fileNode.ParentNode.RemoveChild(fileNode); }
            }
            
            try
            {
                // The edits exist only in memory until this save.
                doc.Save(userConfigFilePath);
            }
            catch(Exception ex)
            {
                ProgramLog.Error(string.Format("Unable to save Xml file: {0}, exception: {1}.", userConfigFilePath, ex.Message));
                return false;
            }

            return true;
        }

        /// <summary>
        /// The connection upgrades share one shape: confirm the copied file exists, then let
        /// ConnectionsUpdater rewrite it, passing the same path as input and output.
        /// </summary>
        private static bool UpgradeDefaultConnections(string filePath)
        {
            if (!File.Exists(filePath))
            {
                ProgramLog.Error(string.Format("File: {0} doesn't exist.", filePath));
                return false;
            }

            return ConnectionsUpdater.UpdateDefaultConnections(filePath, filePath);
        }

        private static bool UpgradePredefinedConnections(string filePath)
        {
            if (!File.Exists(filePath))
            {
                ProgramLog.Error(string.Format("File: {0} doesn't exist.", filePath));
                return false;
            }

            return ConnectionsUpdater.UpdatePredefinedConnections(filePath, filePath);
        }

        private static bool UpgradeScanNetworkConnections(string filePath)
        {
            if (!File.Exists(filePath))
            {
                ProgramLog.Error(string.Format("File: {0} doesn't exist.", filePath));
                return false;
            }

            return ConnectionsUpdater.UpdateScanNetworkConnections(filePath, filePath);
        }

        /// <summary>
        /// An instance method, unlike the connection upgrades, because ExternalEditorsUpdater is
        /// built from Config.
        /// </summary>
        private bool UpgradeExternalEditors(string filePath)
        {
            if (!File.Exists(filePath))
            {
                ProgramLog.Error(string.Format("File: {0} doesn't exist.", filePath));
                return false;
            }

            // A new updater is created for each file that is upgraded.
            ExternalEditorsUpdater updater = new ExternalEditorsUpdater(Config);
            return updater.UpdateExternalEditors(filePath, filePath);
        }

        #endregion
    }
}
