/*
 * The top-level list of PSL relay types, reported as feature id 4 with feature name "psl", filled
 * from the bridge the first time it loads.
 */
namespace Studio.Data.Driver.Courier
{
    using Studio.Data.Driver.File;
    using System.Reflection;

    [DefaultMember("Item")]
    public class ACourierPSLRelayTypeCollection : ARelayTypeCollection
    {
        public override int FeatureId
        {
            get
            {
                return 4;
            }
        }

        /// <summary>
        /// Reads the relay types the PSL bridge knows.
        /// </summary>
        protected override unsafe bool LoadCollection()
        {
            if (base.Loaded)
                return true;
            // An uninitialized bridge gives false and leaves Loaded unset, so the load can be
            // retried.
            if (!DriverManager.GetInstance().PSLBridgeInitialized)
                return false;
            base.Clear();
            int count = ACourierPSLDll.CFWGetDeviceTypesCount(CFWFileType.CFW_MDB_DATAMODEL_FILE);
            for (int i = 0; i < count; i++)
            {
                int nLength = ACourierPSLDll.CFWGetDeviceTypeNameLength(i, CFWFileType.CFW_MDB_DATAMODEL_FILE);
                // Sized as in the model collection: the name length plus a terminator, with a
                // negative length clamped to zero.
                char* pName = (char*)ACourierDll.CourierMemAlloc((uint)sizeof(char) * ((uint)System.Math.Max(nLength, 0) + 1));
                pName[0] = '\0';
                ACourierPSLDll.CFWGetDeviceTypeName(pName, i, CFWFileType.CFW_MDB_DATAMODEL_FILE);
                ACourierPSLRelayType item = new ACourierPSLRelayType();
                // Types are not given their index, so the name alone identifies each one; the
                // model collection later passes that name to the bridge to count its models.
                item.Name = new string(pName);
                ACourierDll.CourierMemFree(pName);
                base.Add(item);
            }
            base.Loaded = true;
            return true;
        }

        public virtual string FeatureName
        {
            get
            {
                return "psl";
            }
        }
    }
}
