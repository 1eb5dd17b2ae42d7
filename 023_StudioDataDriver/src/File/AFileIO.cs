using System.Runtime.InteropServices;

//==============================================================================
// Studio.Data.Driver.File namespace
//==============================================================================
namespace Studio.Data.Driver.File
{
    //==============================================================================
    // AFileIO
    //------------------------------------------------------------------------------
    /// <summary>
    ///		The <see cref="T:AFileIO"/> class implements the file I/O.
    /// </summary>
    //==============================================================================
    public abstract class AFileIO : AFileProgressed 
    {
        /// <summary>
        /// Result of Read and Write: the file libraries return 0 on success.
        /// </summary>
        public enum tagError
        {
            ERR_OK = 0
        }

        protected AFileIO() {}
        // Read data from file
        public abstract int Read();
        // Write data into file and download to device
        public abstract int Write();

        /// <summary>
        /// By default the same as Write(); derived files override it when a forced write should
        /// behave differently.
        /// </summary>
        public virtual int ForceWrite()
        {
            return Write();
        }
        // Download file to device
        public abstract int Download();
        // Upload file from device and assign it local descriptor (use Read method to read content).
        public abstract  int Upload();
        // Helps release resources that would otherwise be leaked if the instance were garbage collected without calling Dispose()
        public abstract void ReleaseDescriptor();
        // Check if AFile object was successfully opened to read or write (use Dispose method to close after used)
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public abstract bool IsOpened();
    }
}
