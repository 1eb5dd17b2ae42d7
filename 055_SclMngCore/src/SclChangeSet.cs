namespace SclMng.Core 
{
    /// <summary> 
    /// Describe a set of modifications performed in the XML configuration file. This allows to revert the XML. 
    /// </summary> 
    public class SclChangeSet 
    {
        /// <summary> 
        /// Name of the modification 
        /// </summary> 
        private string Name_; 
        /// <summary> 
        /// Number of the modification 
        /// </summary> 
        private int No; 
        public static readonly string DefaultChangeSetName = "default";

        public SclChangeSet(string name)
        {
            this.Name_ = name;
            // A new set starts at 0, so the first GetAndIncNo returns 1.
            No = 0;
        }

        /// <summary> 
        /// Name of the set of modifications. Setting it resets the modification number 
        /// </summary> 
        public string Name
        { 
            get { return Name_; }
            set
            {
                // Renaming starts the numbering again, so numbers are unique only within one name.
                No = 0;
                Name_ = value;
            }
        }

        public int GetAndIncNo()
        {
            // Pre-increment: increments first and then returns the new value, so with No at 0 the
            // calls return 1, 2, 3.
            return ++No;
        }

        public int GetNo()
        {
            return No;
        }
    }
}
