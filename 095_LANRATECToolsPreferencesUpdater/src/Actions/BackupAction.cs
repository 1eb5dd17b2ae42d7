/*
 * Copies the configured preference directories into their backup locations. OnRunAction calls
 * BackupDir for each entry in Config.DirectoriesList; BackupDir resolves the source from the
 * entry's path for Config.WorkModeFrom and the target from its BackupPath, both through
 * Config.ProcessPath with Config.Username. It then replaces the target with an empty directory and
 * copies the source's files into it, skipping those marked DoNotCopy. Results are combined so a
 * single failed directory or file makes the action return false while the remaining items are
 * still attempted.
 */
using System;
using System.IO;

using LANRATEC.Tools.PreferencesUpdater.Helpers;

namespace LANRATEC.Tools.PreferencesUpdater.Actions
{
    class BackupAction : AbstractConfigurationAction
    {
        public BackupAction(CommandLineHelper cmd)
            : base(cmd)
        {
        }

        protected override bool OnRunAction()
        {
            ProgramLog.Log("Backup operation started.");
            ProgramLog.Log(string.Format("Application version: {0}, file version: {1}.",
                Config.AppAssemblyVersionFrom, Config.AppFileVersionFrom));

            // Starts true, so an empty DirectoriesList counts as a successful backup.
            bool all = true;

            try
            {
                bool res;
                foreach (ConfigurationDirectory dir in Config.DirectoriesList)
                {
                    res = BackupDir(dir);
                    // A failed directory only clears all; the loop still backs up the rest.
                    all &= res;
                }
            }
            catch (Exception ex)
            {
                all = false;
                ProgramLog.Error(string.Format("A problem occurred during backup. Exception message: {0}, exception type: {1}",
                    ex.Message, ex.GetType())); 
            }
            finally
            {
                ProgramLog.Log("Backup operation finished.");
            }
            
            return all;
        }

        #region Implementation

        private bool BackupDir(ConfigurationDirectory dir)
        {
            // get work dirs
            string srcPath = dir.GetWorkModeAppPath(Config.WorkModeFrom);
            string dstPath = dir.BackupPath;

            // process path
            srcPath = Config.ProcessPath(srcPath, false, Config.Username);
            dstPath = Config.ProcessPath(dstPath, false, Config.Username);

            ProgramLog.Log("Performing directory backup.");
            ProgramLog.Log(string.Format("Source dir: {0}.", srcPath));
            ProgramLog.Log(string.Format("Target dir: {0}.", dstPath));

            // A missing source fails this directory before anything is deleted, so an earlier
            // backup stays intact.
            if (!Directory.Exists(srcPath))
            {
                ProgramLog.Error("Source dir doesn't exist.");
                return false;
            }

            // Any previous backup is removed recursively, so the target ends up holding only the
            // files of this run.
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

            // Only files directly in the source are listed; subdirectories are not copied.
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
                    // A failed copy marks the directory as failed, but the loop goes on with the
                    // next file.
                    all = false;
                }
            }

            ProgramLog.Log("Directory backup finished.");

            return all;
        }

        #endregion
    }
}
