/*
 * Keeps one shared set of inputs for building a data-model template: target name, model file list,
 * source data and groups. It forwards them to an ICreateDMsTemplateStrategy. Callers fill the
 * properties on the Instance() object, then call CreateDMsTemplate, or call
 * CancelCreateDMsTemplate to pass a cancel to the same strategy.
 */
using System.Collections.Generic;
using Melrovex.DescriptionReader.Data;

namespace TORVATRA.Driver.Workers.Interface.Context
{
    using TORVATRA.Driver.Interface;
    using TORVATRA.Driver.Workers.Interface.Strategy;
    using TORVATRA.Driver.ServiceClasses;

    public class CreateDMsTemplateContext : IContext<IModelFile>
    {
        private static CreateDMsTemplateContext mInstance;
        private static object classLock = new object();
        private GroupContainer mGroups;
        private List<IModelFile> mList;
        private SourceData sourceData;
        private ICreateDMsTemplateStrategy mStrategy;
        private string mTemplatePhysicalName;

        protected CreateDMsTemplateContext() { }

        public GroupContainer Groups
        {
            get { return mGroups; }
            set { mGroups = value; }
        }

        public List<IModelFile> ContextList
        {
            get { return mList; }
            set { mList = value; }
        }

        public SourceData SourceData
        {
            set { sourceData = value; }
            get { return sourceData; }
        }

        public IStrategy Strategy
        {
            get { return mStrategy; }
            // A strategy of another interface type is stored as null.
            set { mStrategy = value as ICreateDMsTemplateStrategy; }
        }

        public string TemplatePhysicalName
        {
            get { return mTemplatePhysicalName; }
            set { mTemplatePhysicalName = value; }
        }

        /// <summary>
        /// Nothing is validated here. With no suitable strategy set, the cast yields null and the
        /// call throws NullReferenceException; null properties go to the strategy as they are.
        /// </summary>
        public void CreateDMsTemplate()
        {
            (Strategy as ICreateDMsTemplateStrategy).CreateDMsTemplate(TemplatePhysicalName, ContextList, SourceData, Groups);
        }

        public void CancelCreateDMsTemplate()
        {
            (Strategy as ICreateDMsTemplateStrategy).CancelCreateDMsTemplate();
        }

        /// <summary>
        /// Created lazily under a class-wide lock, with a second null check inside the lock, so
        /// only one instance is made.
        /// </summary>
        public static CreateDMsTemplateContext Instance()
        {
            if (mInstance == null)
            {
                lock (classLock)
                {
                    if (mInstance == null)
                        mInstance = new CreateDMsTemplateContext();
                }
            }

            return mInstance;
        }
    }
}
