/*
 * Reads a compressed data model file from a folder and then lists element versions from it. The
 * constructor records the root and file name, stores the name on ReadCDMContext and takes a
 * ListContext. OnDoWork reads the file through the common strategy on ReadCDMContext. It then runs
 * courier, IEC103 and Modbus strategies in turn on ListContext over the same element list, passing
 * each one the running counter as its offset. Failures are logged, the result is set to false and
 * the exception is rethrown; base.OnDoWork runs in every case.
 */
using System;
using System.IO;
using System.ComponentModel;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Workers.Interface.Context;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Workers.FolderDriver.Strategy;
using TORVATRA.Logger;
using System.Collections.Generic;
using TORVATRA.Driver.Interface;
using Melrovex.DescriptionReader.Data;

namespace TORVATRA.Driver.Workers.FolderDriver
{
    public class FolderDriverReadCDMWorker : BackgroundOperation
    {
        #region Fields
        private ReadCDMContext mContext;
        private ListContext mListContext;

        private string mRootPath;
        private string mFullName;

        #endregion

        #region Properties

        /// <summary>
        /// Throws DataModelDriverException when the combined path is empty, for example when both
        /// root and file name are empty.
        /// </summary>
        public string FullName
        {
            get
            {
                if (string.IsNullOrEmpty(mFullName))
                {
                    throw new DataModelDriverException("Full name is empty");
                }
                return this.mFullName;
            }
        }

        public GroupContainer Groups
        {
            get 
            {
                return this.mContext.Groups;
            }
        }

        public List<IElement> List
        {
            get
            {
                lock (this.thisLock)
                {
                    return this.mContext.ContextList;
                }
            }
        }

        public string IndexVersion
        {
            get 
            { 
                return mContext.IndexVersion; 
            }
        }

        public string UserComment
        {
            get
            {
                return mContext.UserComment;
            }
        }

        #endregion
        #region Constructors

        private object thisLock = new object();

        /// <summary>
        /// Constructor initializes instance of worker for folder driver
        /// </summary>
        /// <param name="rootPath">absolute path to query</param>
        /// <param name="compressedFileName">compressed file name</param>
        public FolderDriverReadCDMWorker(string rootPath, string compressedFileName)
        {
            this.mRootPath = rootPath;
            // Computed here and again in OnDoWork from the context's CompressedFilename, so the
            // value at run time comes from the context.
            this.mFullName = Path.Combine(rootPath, compressedFileName);

            this.mContext = ReadCDMContext.Instance();
            this.mContext.CompressedFilename = compressedFileName;

            //Initialize Instance of List
            //Context
            mListContext = ListContext.Instance();

        }

        #endregion
        #region Methods
        /// <summary>
        /// Worker routine
        /// </summary>
        /// <param name="e">event arguments of method</param>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                this.mFullName = Path.Combine(this.mRootPath, this.mContext.CompressedFilename);

                this.mContext.ContextList = e.Argument as List<IElement>;
                // call read CDM

                this.mContext.Strategy = new FolderDriverCommonStrategy(SourceTypeEnum.Folder, this.mRootPath, this.mFullName, this);

                // Reading the file must come before listing, because the list strategies work on
                // the same ContextList.
                this.mContext.ReadCDM();

                //Initialize Instance of List
                //Context
                this.mListContext.Strategy = new FolderDriverCourierStrategy(SourceTypeEnum.Folder, this.mRootPath, this.mFullName, this);
                // The count returned by each strategy becomes the next one's offset. For example,
                // 4 from courier makes IEC103 start at 4.
                int counter = this.mListContext.ListVersions(this.mContext.ContextList, 0);


                //Initialize Instance of List
                //Context
                this.mListContext.Strategy = new FolderDriverIEC103Strategy(SourceTypeEnum.Folder, this.mRootPath, this.mFullName, this);
                counter = counter + this.mListContext.ListVersions(this.mContext.ContextList, counter);

                //Initialize Instance of List
                //Context
                this.mListContext.Strategy = new FolderDriverModbusStrategy(SourceTypeEnum.Folder, this.mRootPath, this.mFullName, this);
                counter = counter + this.mListContext.ListVersions(this.mContext.ContextList, counter);


                e.Result = true;
            }
            catch (Exception ex)
            {
                // Any failure is logged, marked false and rethrown to the BackgroundOperation
                // base.
                TORVATRALog.Debug(ex.ToString());

                e.Result = false;
                throw;
            }
            finally
            {
                base.OnDoWork(e);
            }
        }
        #endregion
    }
}
