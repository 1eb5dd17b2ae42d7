/*
 * Builds an index of the model files under a root folder as a low-priority background operation
 * and can pack the result into two archives. The element list arrives as the work argument and is
 * handed to the shared IndexContext. That context runs the indexing through a
 * FileIndexerCommonStrategy owned by this worker, and List exposes the context's list to callers.
 */
using TORVATRA.Driver.Workers.Interface;
using Melrovex.Globalization;
using TORVATRA.Driver.Exceptions;
using System.IO.Compression;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Threading;
using System.Linq;
using TORVATRA.Driver.Common;

namespace TORVATRA.Driver.Workers.FileIndexer
{
    public class FileIndexerIndexWorker : BackgroundOperation
    {
        private Workers.Interface.Context.IndexContext mContext;

        private string mRootPath;
        private string mFileName;
        private string mIndexId;
        private string mIndexVersion;
        private bool mZipIndex;

        private object thisLock = new object();

        /// <summary>
        /// Read under thisLock. Returns the context's list, or null when no IndexContext was
        /// obtained.
        /// </summary>
        public List<TORVATRA.Driver.Interface.IElement> List
        {
            get
            {
                lock (this.thisLock)
                {
                    if (this.mContext != null)
                    {
                        return this.mContext.ContextList;
                    }

                    return null;
                }
            }
        }

        public FileIndexerIndexWorker(string rootPath, string filename, string indexId, string indexVersion, bool zipIndex = false)
        {
            this.mRootPath = rootPath;
            this.mFileName = filename;
            this.mIndexId = indexId;
            this.mIndexVersion = indexVersion;
            this.mZipIndex = zipIndex;
            this.mContext = Workers.Interface.Context.IndexContext.Instance();
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            // Without an IndexContext nothing runs. This return comes before the try, so
            // base.OnDoWork is not called and Result is never set.
            if (this.mContext == null)
            {
                return;
            }

            try
            {
                Thread.CurrentThread.Priority = ThreadPriority.Lowest;

                System.Diagnostics.Trace.WriteLine("Indexer start index.");

                // The argument must be a List<IElement>; anything else leaves the context with a
                // null list.
                this.mContext.ContextList = e.Argument as List<TORVATRA.Driver.Interface.IElement>;

                mContext.Strategy = new FileIndexer.Strategy.FileIndexerCommonStrategy(mRootPath, this);
                mContext.FileName = mFileName;
                mContext.IndexId = mIndexId;
                mContext.IndexVersion = mIndexVersion;

                this.mContext.Index();

                if (this.mZipIndex)
                {
                    string dir = Path.GetDirectoryName(mFileName);
                    string indexFile = Path.Combine(mRootPath, Commons.CompressedIndexFileName);
                    string totalFile = Path.Combine(mRootPath, Commons.CompressedDataModelsFileName);
                    // Old archives are deleted first because ZipFile.CreateFromDirectory fails
                    // when its target file already exists.
                    if (File.Exists(indexFile))
                    {
                        File.Delete(indexFile);
                    }

                    if (File.Exists(totalFile))
                    {
                        File.Delete(totalFile);
                    }

                    // Get the subdirectories for the specified directory.
                    string[] subdirectoryEntries = Directory.GetDirectories(mRootPath);

                    // Get the files in the directory and add the path.
                    string[] fileEntries = Directory.GetFiles(mRootPath);

                    ReportProgress(-1, string.Format("{0} {1}", LanguageResources.GetString("CompressingFile"), Commons.CompressedIndexFileName));
                    // This archive holds only the folder that contains the index file, not the
                    // whole root.
                    ZipFile.CreateFromDirectory(dir, indexFile);

                    ReportProgress(-1, string.Format("{0} {1}", LanguageResources.GetString("CompressingFile"), Commons.CompressedDataModelsFileName));
                    SevenZipHelper.CompressFiles(totalFile, subdirectoryEntries.Union(fileEntries).ToList());
                }

                e.Result = true;
            }
            catch (Exception ex)
            {
                // The failure is logged and rethrown with Result set to false, and base.OnDoWork
                // still runs in finally.
                e.Result = false;
                Logger.TORVATRALog.Debug(ex.ToString());
                throw;
            }
            finally
            {
                base.OnDoWork(e);
            }
        }
    }
}
