using WinFormsUI.Docking;
using Studio.Data.Library;

namespace Studio.Data.Facade.FilesManagement
{
    /// <summary>
    /// Interface to be implemented by file editors.
    /// </summary>
    public interface IFilesComparator
    {
        /// <summary>
        /// Gets regular expression signature for matching files.
        /// </summary>
        string MatchingExtensionRegex { get; }
        /// <summary>
        /// Gets files protocol.
        /// </summary>
        int ProtocolType { get; }
        /// <summary>
        /// Try to show comparation data interface.
        /// </summary>
        bool CompareFiles(DockPanel panel, IFileProxy proxyA, IFileProxy proxyB);
    }
}
