namespace Studio.Data.Driver
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A class that describes the interface needed by all specific driver classes that want to support procesing of
    /// the Export IDriverFileExport interface
    /// </summary>
    public interface IFileExport
    {
        #region Methods

        /// <summary>
        /// Command API to export file
        /// </summary>
        /// <returns>True - success, False - fail</returns>
        [return: MarshalAs(UnmanagedType.U1)] bool Export();

        #endregion Methods
    }
}
