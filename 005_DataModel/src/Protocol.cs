namespace DataModel
{
    public class Protocol
    {
        /// <summary>
        /// Protocol error codes.
        /// </summary>
        public enum ErrorCode
        {
            /// <summary>
            /// No error
            /// </summary>
            OK,
            /// <summary>
            /// A software programming bug
            /// </summary>
            InternalError,
            /// <summary>
            /// A user requested function is not implemented
            /// </summary>
            NotImplemented,
            /// <summary>
            /// The request is not supported by the protocol
            /// </summary>
            NotSupported,
            /// <summary>
            /// Protocol oparetion is not allowed
            /// </summary>
            InvalidState,
            /// <summary>
            /// Protocol parameter given as an argument is invalid
            /// </summary>
            InvalidArgument,
            Error
        }

        /// <summary>
        /// Length of m_Version; index 0 is major, 1 minor, 2 release and 3 build.
        /// </summary>
        public const int VERSION_LEVELS = 4; // major.minor.release.build

        public Protocol()
        {
            // All levels start at 0 until SetVersion is called.
            m_Version = new int[VERSION_LEVELS];
        }

        /// <summary>
        /// The protocol name
        /// </summary>
        protected string m_Name;

        public string Name { get { return m_Name; } set { m_Name = value; } }

        protected int[] m_Version;

        /// <summary>
        /// Returns the protocol name
        /// </summary>
        /// <returns>The protocol name</returns>
        public string GetName()
        {
            return m_Name;
        }

        /// <summary>
        /// Returns the protocol version
        /// </summary>
        /// <returns>A int[VERSION_LEVELS], where index0 is the major level,
        /// index1 is the minor level, index2 is the release level and index3 is
        /// the build</returns>
        public int[] GetVersion()
        {
            // The internal array is returned, so writes by the caller change this protocol's
            // version.
            return m_Version;
        }

        /// <summary>
        /// Sets the protocol version
        /// </summary>
        /// <param name="version">A int[VERSION_LEVELS], where index0 is the
        /// major level, index1 is the minor level, index2 is the release level
        /// and index3 is the build</param>
        public void SetVersion(int[] version)
        {
            // Max copy to ourself
            int copyCount = m_Version.Length;
            // Copies min(4, version.Length) entries. For example, {2,1} sets major 2 and minor 1
            // and keeps the old release and build. A null argument throws.
            if (copyCount > version.Length)
                copyCount = version.Length;
            for (int i = 0; i < copyCount; i++)
                m_Version[i] = version[i];
        }

        /// <summary>
        /// Driver class doesn't need to cast to other driver classes in code.
        /// It can just use Driver interface implementation to do driver operations.
        /// </summary>
        protected G5.IDriver m_Driver;

        /// <summary>
        /// Returns the driver this protocol uses for device communication
        /// </summary>
        /// <returns>The driver class or null if no driver is in use</returns>
        public G5.IDriver Driver { get { return m_Driver; } set { m_Driver = value; } }
    }
}
