/*
 * A driver over the local store at LocalPath. Besides listing, it starts updates, description
 * updates, uninstalls, detail reading, CDM creation and template creation, each with a before and
 * an after event. Without a modifier the interface is internal to this assembly.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Driver.Drivers;
using Melrovex.DescriptionReader.Data;
using TORVATRA.Driver.ServiceClasses;

namespace TORVATRA.Driver.Interface
{
    interface IUserDriver : IDriver, IDisposable
    {
        event EventHandler<OperationEventArgs> Updating;
        event EventHandler<OperationEventArgs> Updated;
        event EventHandler<OperationEventArgs> DetailsGetting;
        event EventHandler<OperationEventArgs> DetailsGot;
        event EventHandler<OperationEventArgs> Uninstalling;
        event EventHandler<OperationEventArgs> Uninstalled;
        event EventHandler<OperationEventArgs> CDMCreating;
        event EventHandler<OperationEventArgs> CDMCreated;
        event EventHandler<OperationEventArgs> DMsTemplateCreating;
        event EventHandler<OperationEventArgs> DMsTemplateCreated;

        string LocalPath
        {
            get;
        }

        GroupContainer Groups { get; set; }

        /// <summary>
        /// Like ISourceDriver, this adds a schema location beside IDriver's StartList.
        /// </summary>
        new void StartList(OperationDescription operation, string locationOfIndexSchema);
        /// <summary>
        /// StartUpdate takes model files, while StartUpdateDescriptions works on general elements.
        /// </summary>
        void StartUpdate(OperationDescription operation, List<IModelFile> elementList);
        void StartUpdateDescriptions(OperationDescription operation, List<IElement> elementList);
        /// <summary>
        /// Takes a second list alongside the files to remove; the files in it are passed for
        /// dependency checking.
        /// </summary>
        void StartUninstall(OperationDescription operation, List<IModelFile> elementList, List<IModelFile> elementDependencyCheckList);
        void StartGetDetails(OperationDescription operation, List<IElement> elementList);
        /// <summary>
        /// The CDM file name and the compatibility flag are given per call, not held by the driver.
        /// </summary>
        void StartCreateCDM(OperationDescription operation, List<IModelFile> elementList, string cdmFileName, bool compatibleWithV32);
        void StartCreateDMsTemplate(OperationDescription operation, List<IModelFile> elementList, SourceData sourceData, string templatePhisicalName);
    }
}
