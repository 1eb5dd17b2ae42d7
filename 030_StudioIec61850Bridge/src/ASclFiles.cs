namespace Studio.Iec61850Bridge
{
    /// <summary>
    /// Scl file with instance counter.
    /// </summary>
    public class ASclFiles
    {
        /// <summary>
        /// Starts at 1 because creating the entry counts as the first use.
        /// </summary>
        private int counter;

        /// <summary>
        /// ASclFiles constructor.
        /// </summary>
        /// <param name="asclfile">ASclFile object.</param>
        public ASclFiles(ASclFile asclfile)
        {
            SclFile = asclfile;
            counter = 1;
        }

        /// <summary>
        /// Scl file.
        /// </summary>
        public ASclFile SclFile { get; }

        /// <summary>
        /// True if any instance of file is used, otherwise false.
        /// </summary>
        public bool IsAnyInstanceUsed
        {
            // Becomes false once every lock has been matched by a release, which is when the
            // wrapper removes the file.
            get
            {
                return counter > 0;
            }
        }

        /// <summary>
        /// Increment instance counter.
        /// </summary>
        public void LockInstance()
        {
            counter++;
        }

        /// <summary>
        /// Decrement instance counter.
        /// </summary>
        public void ReleaseInstance()
        {
            // There is no lower bound; calls beyond the matching locks take the counter below
            // zero.
            counter--;
        }
    }
}
