/*
 * Holds, as one process-wide instance, the inputs for building a compressed data-model file, and
 * hands them to an ICreateCDMStrategy. Callers get the instance through Instance(). They set
 * Strategy, ContextList and Groups, plus the file name and compatibility flag as needed, and then
 * call CreateCDMFile. Because the instance is shared, values set by one caller stay in place for
 * the next.
 */
using System;
using System.Collections.Generic;
using Melrovex.DescriptionReader.Data;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;

namespace TORVATRA.Driver.Workers.Interface.Context
{
    public class CreateCDMContext : IContext<IModelFile>
    {
        private static CreateCDMContext mInstance;
        private static object classLock = new object();
        private List<IModelFile> mList;
        private ICreateCDMStrategy mStrategy;
        private string mCompressedFileName;
        private bool mCompatibleWithV32;
        private GroupContainer mGroups;

        /// <summary>
        /// Held for callers only; CreateCDMFile does not pass it to the strategy.
        /// </summary>
        private List<IElement> mDatamodelsList;

        /// <summary>
        /// Protected so code outside the class and its subclasses must go through Instance().
        /// </summary>
        protected CreateCDMContext() { }

        public GroupContainer Groups
        {
            get { return mGroups; }
            set { mGroups = value; }
        }

        public List<IElement> DatamodelsList
        {
            set { mDatamodelsList = value; }
            get { return mDatamodelsList; }
        }

        public List<IModelFile> ContextList
        {
            get { return mList; }
            set { mList = value; }
        }

        public IStrategy Strategy
        {
            get { return mStrategy; }
            // Any object that does not implement ICreateCDMStrategy is stored as null, and
            // CreateCDMFile then reports "strategy not set".
            set { mStrategy = value as ICreateCDMStrategy; }
        }

        public string CompressedFileName
        {
            get { return mCompressedFileName; }
            set { mCompressedFileName = value; }
        }

        public bool CompatibleWithV32
        {
            get { return mCompatibleWithV32; }
            set { mCompatibleWithV32 = value; }
        }

        /// <summary>
        /// Strategy, list and groups must be set, or InvalidOperationException is thrown.
        /// CompressedFileName is not checked and goes to the strategy as it is, including null.
        /// </summary>
        public void CreateCDMFile()
        {
            if (mStrategy == null)
                throw new InvalidOperationException("strategy not set");

            if (mList == null)
                throw new InvalidOperationException("list not set");

            if (mGroups == null)
                throw new InvalidOperationException("groups not set");

            mStrategy.CreateCDM(mList, mCompressedFileName, mCompatibleWithV32, mGroups);
        }

        /// <summary>
        /// Throws when no strategy is set; otherwise it performs no further step.
        /// </summary>
        public void CancelCreateCDM()
        {
            if (mStrategy == null)
                throw new InvalidOperationException("strategy not set");
        }

        /// <summary>
        /// Double-checked locking: the lock is taken only while no instance exists, and the second
        /// check stops two racing threads from creating two.
        /// </summary>
        public static CreateCDMContext Instance()
        {
            if (mInstance == null)
            {
                lock (classLock)
                {
                    if (mInstance == null)
                        mInstance = new CreateCDMContext();
                }
            }

            return mInstance;
        }
    }
}
