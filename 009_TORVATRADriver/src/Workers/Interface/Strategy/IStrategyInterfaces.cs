/*
 * Declares one strategy interface for each driver operation: CDM and template creation, download,
 * details, indexing, install, listing, CDM reading, uninstall and description update. Each extends
 * IStrategy, so its implementation can reach its owning BackgroundOperation for progress and
 * cancellation.
 */
using System.Collections.Generic;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using System.Collections.ObjectModel;
using Melrovex.DescriptionReader.Data;
using TORVATRA.Driver.ServiceClasses;

namespace TORVATRA.Driver.Workers.Interface.Strategy
{
    public interface ICreateCDMStrategy : IStrategy
    {
        void CreateCDM(List<IModelFile> sourceFolderNames,
            string compressedFileName, bool compatibleWithV32, GroupContainer groups);
    }

	/// <summary>
	/// This is the only strategy besides CDM reading with its own cancel method.
	/// </summary>
	public interface ICreateDMsTemplateStrategy : IStrategy
	{
		void CreateDMsTemplate(string folderName, List<IModelFile> sourceFolderNames,
            SourceData sourceData, GroupContainer groups);

	    void CancelCreateDMsTemplate();
	}
	
    public interface IDownloadStrategy : IStrategy
    {
        void Download(List<IModelFile> modelFiles, bool compressed, bool isInstallAllLanguage);
    }

    public interface IGetDetailsStrategy : IStrategy
    {
        void GetDetails(ReadOnlyCollection<IElement> elementList);
    }

    public interface IIndexStrategy : IStrategy
    {
        void Index(string filename, string indexId, string indexVersion, ReadOnlyCollection<IElement> elementList);
    }

    /// <summary>
    /// Install returns a WorkerEndState, so callers can tell success from cancellation; most other
    /// strategies return nothing.
    /// </summary>
    public interface IInstallStrategy : IStrategy
    {
        WorkerEndState Install(ReadOnlyCollection<IModelFile> modelFiles);
    }
    
    public interface IListStrategy : IStrategy
    {
        /// <summary>
        /// Index version and id come back through out parameters, and the validation schema is
        /// passed last.
        /// </summary>
        void List(List<IElement> elementList, GroupContainer group, out string indexVersion, out string indexId, string validationSchema);
    }

    public interface IReadCDMStrategy : IStrategy
    {
        /// <summary>
        /// ReadDMA and ReadCDM give the same three outputs: a group container, an index version and
        /// a user comment.
        /// </summary>
        void ReadDMA(List<IElement> elementList, string compressedFileName, out GroupContainer container, out string indexVersion, out string userComment);
        void ReadCDM(List<IElement> elementList, string compressedFileNamem, out GroupContainer container, out string indexVersion, out string userComment);
        void Cancel();
    }

    public interface IUninstallStrategy : IStrategy
    {
        /// <summary>
        /// Uninstall, like Install, reports success or cancellation through WorkerEndState.
        /// </summary>
        WorkerEndState Uninstall(ReadOnlyCollection<IModelFile> elementList);
    }

    public interface IUpdateDescriptionsStrategy : IStrategy
    {
        void UpdateDescriptions(List<IElement> list, GroupContainer container);
    }
}
