/*
 * Resolves the default systems folder from settings and keeps a shared files manager for closing
 * open documents. GetDefaultDirectory uses the configured path, or falls back to the user's
 * Personal folder joined with the configured folder name. It creates the folder if needed and, if
 * that fails, logs the error and returns an empty string. CloseAllDocuments asks each modifiable
 * document to check for modifications, and a single refusal cancels the close before any form is
 * closed.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Studio.Data.Facade.FilesManagement;
using Studio.View.Library;
using System.ComponentModel;

namespace Studio.View.Module.General.Utils
{
    using System.IO;
    using Studio.Logger;
    using Studio.Settings.Properties;

    public class FileUtils
    {
        /// <summary>
        /// Static and shared by every caller; SetFilesManager must run before CloseAllDocuments
        /// reads OpenFiles.
        /// </summary>
        private static IFilesManager filesManager;

        public static void SetFilesManager(IFilesManager manager)
        {
            filesManager = manager;
        }

        public static string GetDefaultDirectory()
        {
            var directory = Settings.Default.SystemsDefaultPath;
            if (string.IsNullOrEmpty(directory))
            {
                // Example: an empty setting with folder name "Systems" gives "<Personal>\Systems".
                directory = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), Settings.Default.SystemsDefaultFolderName);
            }

	     try
            {
                if (!Directory.Exists(directory))
                {
                    Directory.CreateDirectory(directory);
                }
                return directory;
            }
            catch (Exception excp)
            {
                EventLogger.Instance.WriteException(excp);
            }

            return string.Empty;
        }

        private void CloseAllDocuments(CancelEventArgs e)
        {
            // A close that is already cancelled leaves every document untouched.
            if (e.Cancel)
            {
                return;
            }

            var frms = new List<Form>();

            foreach (var item in filesManager.OpenFiles)
            {
                var frm = item.Value as IModificableDocumentView;
                if (frm != null)
                {
                    if (!frm.CheckModification())
                    {
                        // Cancels and returns at the first refusal, so documents already checked
                        // stay open as well.
                        e.Cancel = true;
                        return;
                    }
                }

                frms.Add(item.Value);
            }

            // Forms are closed only after every document has passed the check.
            foreach (var frm in frms)
            {
                var modificableFrm = frm as IModificableDocumentView;
                if (modificableFrm != null)
                {
                    modificableFrm.StopCheckingModification();
                }

                frm.Close();
            }
        }
    }
}
