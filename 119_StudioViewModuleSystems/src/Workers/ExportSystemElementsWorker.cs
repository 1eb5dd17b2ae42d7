using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.StorageManager;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Logger;
using Studio.View.Module.Systems.TLV;

namespace Studio.View.Module.Systems.Workers
{
    /// <summary>
    /// Writes the elements checked in the model to a new system archive: the system is copied to
    /// a temporary folder, everything not checked (and not above a checked element) is deleted
    /// from the copy, and the copy is packed like an exported system.
    /// </summary>
    public class ExportSystemElementsWorker : BackgroundOperation
    {
        private readonly SelectableTLVModel mModel;
        private readonly string mDstArchivePath;

        public ExportSystemElementsWorker(SelectableTLVModel model, string dstArchivePath)
        {
            mModel = model;
            mDstArchivePath = dstArchivePath;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Succeeded = false;

            StorageProxy storage = mModel.Root.Data as StorageProxy;
            List<IElement> selectedElements = mModel.GetSelectedElements();
            if (storage == null || selectedElements.Count == 0)
            {
                return;
            }

            HashSet<string> kept = new HashSet<string>(StringComparer.InvariantCultureIgnoreCase);
            foreach (IElement selected in selectedElements)
            {
                AddSubtree(selected, kept);
                for (IElement parent = selected.Parent; parent != null; parent = parent.Parent)
                {
                    kept.Add(NameBelowStorage(parent));
                }
            }

            string tempFolder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            StorageManager storageManager = null;
            try
            {
                string srcDatabasePath = Path.Combine(Path.GetDirectoryName(storage.Path), storage.DatabaseName);
                string databasePath = Path.Combine(tempFolder, storage.DatabaseName);
                string dataFolder = Path.Combine(tempFolder, StorageUtils.GetStorageDataFolderName(databasePath));
                Directory.CreateDirectory(tempFolder);
                System.IO.File.Copy(srcDatabasePath, databasePath);
                if (Directory.Exists(storage.Path))
                {
                    CopyDirectory(storage.Path, dataFolder);
                }
                if (Canceled) return;

                storageManager = new StorageManager(databasePath);
                if (!storageManager.InitializeConnection())
                {
                    ChangeMessage(string.Format("{0}.", LanguageResources.GetString("OperationFail")));
                    return;
                }

                DeleteNotKept(storageManager, storageManager.GetSystemStructure(), kept);
                storageManager.CloseConnection();
                storageManager = null;
                if (Canceled) return;

                ChangeMessage(string.Format("{0}: {1}...", LanguageResources.GetString("Export"), mDstArchivePath));
                Succeeded = StorageUtils.ZipStorage(mDstArchivePath, dataFolder, storage.DatabaseName);
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                ChangeMessage(ex.Message);
                ChangeMessage(string.Format("{0}.", LanguageResources.GetString("ExportFailed")));
            }
            finally
            {
                if (storageManager != null)
                {
                    storageManager.CloseConnection();
                }
                if (Directory.Exists(tempFolder))
                {
                    Directory.Delete(tempFolder, true);
                }
            }
        }

        private static void AddSubtree(IElement element, HashSet<string> kept)
        {
            kept.Add(NameBelowStorage(element));
            foreach (IElement child in element.Elements)
            {
                AddSubtree(child, kept);
            }
        }

        /// <summary>
        /// The element's full name without the storage's own name, which the copy does not share
        /// (the copy is named after the system's file).
        /// </summary>
        private static string NameBelowStorage(IElement element)
        {
            int index = element.FullName.IndexOf('\\');
            return index < 0 ? string.Empty : element.FullName.Substring(index + 1);
        }

        private void DeleteNotKept(StorageManager storageManager, IElement element, HashSet<string> kept)
        {
            foreach (IElement child in element.Elements.ToList())
            {
                if (kept.Contains(NameBelowStorage(child)))
                {
                    DeleteNotKept(storageManager, child, kept);
                }
                else
                {
                    storageManager.DeleteElement(child);
                }
            }
        }

        private static void CopyDirectory(string srcFolder, string dstFolder)
        {
            Directory.CreateDirectory(dstFolder);
            foreach (string file in Directory.GetFiles(srcFolder))
            {
                System.IO.File.Copy(file, Path.Combine(dstFolder, Path.GetFileName(file)));
            }
            foreach (string folder in Directory.GetDirectories(srcFolder))
            {
                CopyDirectory(folder, Path.Combine(dstFolder, Path.GetFileName(folder)));
            }
        }
    }
}
