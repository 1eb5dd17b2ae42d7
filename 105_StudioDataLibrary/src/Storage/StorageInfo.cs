/*
 * Holds fixed sizes for the device table's fields as compile-time constants, grouped in a nested
 * struct so callers read them as TblDevice.Name without creating any object.
 */
namespace Studio.Data.Library.Storage
{
    /// <summary>
    /// This class exist for storing storage informations (stored procedure usage, database field size, etc)
    /// </summary>
    public class StorageInfo
    {
        /// <summary>
        /// Being private, this constructor stops code outside the class from creating instances;
        /// the values are read through the nested struct instead.
        /// </summary>
        private StorageInfo()
        {
        }

        /// <summary>
        /// Defines the TblDevice field's size
        /// </summary>
        public struct TblDevice
        {
            /// <summary>
            /// Each value is a const, so it is copied into calling assemblies at compile time;
            /// after changing one, those callers must be rebuilt to see the new size.
            /// </summary>
            public const int Name = 50;
            public const int Description = 255;
            public const int Type = 50;
            public const int Model = 50;
            public const int ModelID = 50;
            public const int Serial = 50;
            public const int Language = 50;
            public const int DataModel = 255;
            public const int DevDescription = 50;
            public const int DevPlantReference = 50;
            public const int DevMinorSoftwareVersion = 255;
            public const int SclFileId = 255;
            public const int SclIedName = 255;
            public const int ModelIssue = 255;
            public const int Reserved1 = 255;
            public const int IdTemplate = 255;
            public const int Reserved3 = 255;
            public const int ExpectedDatamodelName = 50;
            public const int SafeRepositoryFields = 255;
            public const int ExtendedModel = 255;
            public const int FullSoftwareVersion = 255;
        }
    }
}
