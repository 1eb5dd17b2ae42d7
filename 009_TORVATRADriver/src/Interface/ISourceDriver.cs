/*
 * A driver that works against a source at a Uri: besides listing, it downloads, installs and reads
 * compressed CDM files. Each of these raises a start event and an end event, and group data is
 * held in Groups.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Driver.Drivers;
using Melrovex.DescriptionReader.Data;

namespace TORVATRA.Driver.Interface
{
    public interface ISourceDriver : IDriver, IDisposable
    {
        event EventHandler<OperationEventArgs> StartDownloadEvent;
        event EventHandler<OperationEventArgs> EndDownloadEvent;
        event EventHandler<OperationEventArgs> StartInstallEvent;
        event EventHandler<OperationEventArgs> EndInstallEvent;
        event EventHandler<OperationEventArgs> StartReadCDMEvent;
        event EventHandler<OperationEventArgs> EndReadCDMEvent;
        Uri Location { get; set; }

        /// <summary>
        /// Adds a schema location; IDriver's one-argument StartList still exists alongside it.
        /// </summary>
        new void StartList(OperationDescription operation, string locationOfIndexSchema);        

        GroupContainer Groups { get; set; }

        /// <summary>
        /// The flag chooses between downloading all languages and only selected ones.
        /// </summary>
        void StartDownload(OperationDescription operation, List<IModelFile> elementList, bool isInstallAllLanguage);
        void StartInstall(OperationDescription operation, List<IModelFile> elementList);
        void StartReadCDM(OperationDescription operation, string compressedFileName);
    }
}
