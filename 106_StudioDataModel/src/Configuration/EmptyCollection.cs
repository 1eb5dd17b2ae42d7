namespace Studio.Data.Model.Configuration
{
    /// <summary>
    /// Represents a class which provides a empty collection.
    /// </summary>
    public sealed class EmptyCollection : AbstractElementCollection
    {
        /// <summary>
        /// One shared instance is used by every element that takes no children.
        /// </summary>
        private static object lockObject = typeof(EmptyCollection);
        private static EmptyCollection mInstance = null;

        /// <summary>
        /// The instance.
        /// </summary>
        /// <value>The instance.</value>
        public static EmptyCollection Instance
        {
            get
            {
                // Double-checked lazy creation. The inner check stops two threads that both saw
                // null from building two instances.
                if (mInstance == null)
                {
                    lock (lockObject)
                    {
                        if (mInstance == null)
                        {
                            mInstance = new EmptyCollection();
                        }
                    }
                }

                return mInstance;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="EmptyCollection"/> class.
        /// </summary>
        private EmptyCollection()
            : base()
        {
            // Its visitor refuses every addition, so the shared instance stays empty.
            this.CollectionVisitor = new Studio.Data.Model.ElementCollectionVisitors.EmptyCollectionVisitor();
        }  
    }
}
