using Studio.Data.Driver.File;

namespace Studio.Data.Driver.VelraBex
{
    /// <summary>
    /// An inert file wrapper: transfers and reads perform no work and report zero, and the file
    /// never reports itself as opened.
    /// </summary>
    internal class EProFile : AFileTyped
    {
        #region Constructors

        public EProFile()
        {
        }

        #endregion

        #region Methods

        /// <summary>
        /// Does nothing.
        /// </summary>
        /// <returns>Always return 0.</returns>
        public override int Download()
        {
            return 0;
        }

        public override bool IsOpened()
        {
            // Always false because this wrapper never opens the underlying file.
            return false;
        }

        /// <summary>
        /// Does nothing.
        /// </summary>
        /// <returns>Always return 0.</returns>
        public override int Read()
        {
            return 0;
        }

        public override void ReleaseDescriptor()
        {
            // Nothing needs to be done here.
        }


        /// <summary>
        /// Does nothing.
        /// </summary>
        /// <returns>Always return 0.</returns>
        public override int Upload()
        {
            return 0;
        }

        /// <summary>
        /// Does nothing.
        /// </summary>
        /// <returns>Always return 0.</returns>
        public override int Write()
        {
            return 0;
        }

        #endregion
    }
}
