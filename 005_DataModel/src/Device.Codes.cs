namespace DataModel
{
    public abstract partial class Device
    {
        /// <summary>
        /// Why a driver connection ended or failed.
        /// </summary>
        public enum ErrorCode
        {
            OK,
            ConnectionFailed,
            ConnectionLost,
            AccessDenied
        }

        /// <summary>
        /// What a reported driver problem is about.
        /// </summary>
        public enum Topic
        {
            Connection,
            Read,
            Write
        }

        /// <summary>
        /// The protocol driver the device talks through.
        /// </summary>
        public G5.IDriver Driver { get; set; }
    }
}
