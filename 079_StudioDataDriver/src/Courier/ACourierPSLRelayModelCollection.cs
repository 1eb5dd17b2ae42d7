/*
 * Lists the models of one PSL relay type by asking the bridge for a count under the parent type's
 * name, then for each model's name by index.
 */
namespace Studio.Data.Driver.Courier
{
    using Studio.Data.Driver.File;
    using System.Reflection;

    [DefaultMember("Item")]
    public class ACourierPSLRelayModelCollection : ARelayModelCollection
    {
        public ACourierPSLRelayModelCollection(ACourierPSLRelayType pParent) : base(pParent)
        {
        }

        /// <summary>
        /// Reads the models of the parent relay type from the PSL bridge; a model's ID is its
        /// index there.
        /// </summary>
        protected override unsafe bool LoadCollection()
        {
            if (base.Loaded)
                return true;
            if (null == base.Parent)
                return false;
            // An uninitialized bridge gives false and leaves Loaded unset, so a later call
            // retries.
            if (!DriverManager.GetInstance().PSLBridgeInitialized)
                return false;
            base.Clear();
            char* pType = Module1._Wcs(base.Parent.Name);
            // A count of zero or less adds no items, but the collection is still marked as loaded.
            int count = ACourierPSLDll.CFWGetDeviceModelsCount(pType, CFWFileType.CFW_MDB_DATAMODEL_FILE);
            Module1._FreeWcs(pType);
            for (int i = 0; i < count; i++)
            {
                int nLength = ACourierPSLDll.CFWGetDeviceModelNameLength(i, CFWFileType.CFW_MDB_DATAMODEL_FILE);
                // Allocates room for nLength characters plus a terminator; for example, nLength 5
                // gives 6 chars, which is 12 bytes. Math.Max stops a negative length from wrapping
                // the unsigned size, so a failed length query still gets a one-character buffer.
                char* pName = (char*)ACourierDll.CourierMemAlloc((uint)sizeof(char) * ((uint)System.Math.Max(nLength, 0) + 1));
                // Writing the terminator first makes the name an empty string if the bridge writes
                // nothing.
                pName[0] = '\0';
                ACourierPSLDll.CFWGetDeviceModelName(pName, i, CFWFileType.CFW_MDB_DATAMODEL_FILE);
                ACourierPSLRelayModel item = new ACourierPSLRelayModel((ACourierPSLRelayType)base.Parent);
                item.ID = i;
                item.Name = new string(pName);
                ACourierDll.CourierMemFree(pName);
                base.Add(item);
            }
            base.Loaded = true;
            return true;
        }
    }
}
