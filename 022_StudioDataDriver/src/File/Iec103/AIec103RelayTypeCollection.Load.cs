namespace Studio.Data.Driver.File.Iec103
{
    public partial class AIec103RelayTypeCollection
    {
        /// <summary>
        /// As its model and language collections, the IEC 103 type collection holds no entries:
        /// the data models are found by type, model and language through the bridge
        /// (AIec103File.GetDataModelFullName).
        /// </summary>
        protected override bool LoadCollection()
        {
            Loaded = true;

            return true;
        }
    }
}
