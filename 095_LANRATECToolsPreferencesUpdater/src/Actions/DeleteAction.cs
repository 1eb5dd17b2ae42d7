/*
 * Removes preference directories for one user or, when Config.Username is ALL, for every user in
 * the two lists from ConfigurationHelper. PerformDelete walks Config.DirectoriesList for a user,
 * and DeleteRestoreDir resolves each entry's path for Config.WorkModeFrom through
 * Config.ProcessPath with that user name before deleting it recursively. Failures are combined
 * with &=, so one failed directory or user makes the action return false while the other users are
 * still tried.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

using LANRATEC.Tools.PreferencesUpdater.Helpers;

namespace LANRATEC.Tools.PreferencesUpdater.Actions
{
    class DeleteAction : AbstractConfigurationAction
    {
        public DeleteAction(CommandLineHelper cmd)
            : base(cmd)
        {
        }

        protected override bool OnRunAction()
        {
            ProgramLog.Log("Delete preferences operation started.");
            ProgramLog.Log(string.Format("Application version: {0}, file version: {1}.",
                    Config.AppAssemblyVersionFrom, Config.AppFileVersionFrom));

            bool done;
            // Case is ignored, so all or All also select every user; a null Username does not
            // match and goes to PerformDelete as it is.
            if ("ALL".Equals(Config.Username, StringComparison.InvariantCultureIgnoreCase))
            {
                done = PerformDeleteAllUsers();
            }
            else
            {
                done = PerformDelete(Config.Username);
            }

            ProgramLog.Log("Preferences delete operation finished.");

            return done;
        }

        #region Implementation
        
        private bool PerformDeleteAllUsers()
        {
            bool all = true;
            string[] appDataUsers = ConfigurationHelper.GetAppDataUsers();
            string[] localAppDataUsers = ConfigurationHelper.GetLocalAppDataUsers();

            // Names from both lists are merged without duplicates in first-seen order, e.g. {a, b}
            // and {b, c} give a, b, c, so b is handled once; the check is case-sensitive.
            List<string> allUsers = new List<string>();
            foreach (string user in appDataUsers)
            {
                if (!allUsers.Contains(user)) { allUsers.Add(user); }
            }
            foreach (string user in localAppDataUsers)
            {
                if (!allUsers.Contains(user)) { allUsers.Add(user); }
            }

            // Every user is attempted even after an earlier one fails.
            foreach (string user in allUsers)
            {
                bool res = PerformDelete(user);
                all &= res; 
            }

	        return all;
        }

        private bool PerformDelete(string username)
        {
            bool all = true;

            try
            {	            
                bool res;

                foreach (ConfigurationDirectory dir in Config.DirectoriesList)
                {
                    // DeleteRestoreDir catches delete errors itself, so the catch below sees
                    // exceptions raised outside Directory.Delete, such as during path resolution.
                    res = DeleteRestoreDir(dir, username); 
                    all &= res;
                }                
            }
            catch(Exception ex)
            {
                // After an exception the remaining directories are skipped and all is
                // cleared, so the method returns false.
                all = false;
                ProgramLog.Error(string.Format("A problem occured during preferences delete process. Exception message: {0}, exception type: {1}.",
                    ex.Message, ex.GetType().ToString()));
            }

	        return all;
        }

        private bool DeleteRestoreDir(ConfigurationDirectory dir, string username)
        {
            // get dir path
            string path = dir.GetWorkModeAppPath(Config.WorkModeFrom);
            
            // process path
            path = Config.ProcessPath(path, false, username);

            ProgramLog.Log(string.Format("Deleting directory: '{0}'.", path));

            // An absent directory is only logged and counts as success, so running the delete
            // twice does not fail.
            if (Directory.Exists(path))
            {
                try
                {
                    Directory.Delete(path, true);
                }
                catch(Exception ex)
                {
                    ProgramLog.Error(string.Format("Directory cannot be deleted. Exception: '{0}'.", ex.Message));
                    return false;
                }

            }
            else { ProgramLog.Log("Folder not found."); }

            return true;
        }

        #endregion
    }
}
