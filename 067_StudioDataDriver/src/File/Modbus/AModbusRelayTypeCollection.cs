/*
 * Enumerates the device types the bridge reports, once per load, and gives each type its own
 * iterator copy. That copy is the starting point for reading the type's models.
 */
using Studio.Data.Driver.File;
using Studio.Data.Driver.Modbus;
using System.Reflection;

namespace Studio.Data.Driver.File.Modbus
{
    [DefaultMember("Item")]
    public class AModbusRelayTypeCollection : ARelayTypeCollection
    {
        #region Public properties

        /// <summary>
        /// A constant 1 for this collection.
        /// </summary>
        public override int FeatureId
        {
            get
            {
                return 1;
            }
        }
        #endregion

        #region Protected methods

        /// <summary>
        /// Reads the device types the bridge knows; each type keeps its own copy of the iterator
        /// for its models.
        /// </summary>
        protected override unsafe bool LoadCollection()
        {
            // The result is kept after the first full walk. Loaded stays false on failure, so the
            // next call retries.
            if (Loaded)
                return true;
            if (!DriverManager.GetInstance().ModbusBridgeInitialized)
                return false;
            Clear();
            ModbusDeviceIterator* pDevIter = null;
            // A nonzero create result is a failure and leaves the cleared list empty.
            if (0 != AModbusDll.ModbusDeviceIterCreate(&pDevIter))
                return false;
            for (AModbusDll.ModbusDeviceIterToFirst(pDevIter); 0 == AModbusDll.ModbusDeviceIterAtEnd(pDevIter); AModbusDll.ModbusDeviceIterNext(pDevIter))
            {
                ModbusDeviceIterator* pCopy = null;
                // Each type gets its own copy, because the walking iterator moves on and is
                // destroyed after the loop. The type's dispose destroys its copy.
                AModbusDll.ModbusDeviceIterCopy(pDevIter, &pCopy);
                AModbusRelayType item = new AModbusRelayType();
                item.Name = new string(AModbusDll.ModbusDeviceIterGetName(pDevIter));
                // The name and description are read from the walking iterator and copied into
                // managed strings.
                item.OptionalDescription = new string(AModbusDll.ModbusDeviceIterGetDesc(pDevIter));
                item.TypeIterator = pCopy;
                Add(item);
            }
            AModbusDll.ModbusDeviceIterDestroy(pDevIter);
            Loaded = true;
            return true;
        }

        /// <summary>
        /// Resets IsLoaded after the base has removed the items.
        /// </summary>
        protected override void ClearItems()
        {
            base.ClearItems();

            // Set the load status:
            IsLoaded = false;
        }

        #endregion
    }
}
