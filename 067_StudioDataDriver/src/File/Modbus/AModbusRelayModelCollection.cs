/*
 * Lists the models of one Modbus relay type by walking a bridge model iterator created from the
 * type's TypeIterator. At each position it copies the iterator, names a new model from the current
 * position and hands the copy to that model. Once the loop ends, it destroys the walking iterator.
 */
using Studio.Data.Driver.Modbus;
using Studio.Data.Driver.File;
using System.Reflection;

namespace Studio.Data.Driver.File.Modbus
{
    [DefaultMember("Item")]
    public class AModbusRelayModelCollection : ARelayModelCollection
    {
        /// <summary>
        /// The class constructor.
        /// </summary>
        /// <param name="pParent">A pointer to the parent type object.</param>
        public AModbusRelayModelCollection(AModbusRelayType pParent)
            : base(pParent)
        {
        }

        #region Protected methods

        /// <summary>
        /// Reads the models of the parent device type from the bridge.
        /// </summary>
        protected override unsafe bool LoadCollection()
        {
            // Returns true at once when already loaded. Loaded is set only after a complete walk,
            // so a failed create is retried on the next call.
            if (Loaded)
                return true;
            AModbusRelayType type = Parent as AModbusRelayType;
            // The parent must be an AModbusRelayType, because its TypeIterator seeds the model
            // iterator.
            if (null == type || !DriverManager.GetInstance().ModbusBridgeInitialized)
                return false;
            Clear();
            ModbusModelIterator* pModelIter = null;
            // A nonzero create result means failure, and the list stays empty after the Clear
            // above.
            if (0 != AModbusDll.ModbusModelIterCreate(type.TypeIterator, &pModelIter))
                return false;
            // The loop continues while ModbusModelIterAtEnd returns 0.
            for (AModbusDll.ModbusModelIterToFirst(pModelIter); 0 == AModbusDll.ModbusModelIterAtEnd(pModelIter); AModbusDll.ModbusModelIterNext(pModelIter))
            {
                ModbusModelIterator* pCopy = null;
                // Each model gets its own copy, because the walking iterator moves on and is
                // destroyed after the loop. The model's dispose later destroys the copy.
                AModbusDll.ModbusModelIterCopy(pModelIter, &pCopy);
                AModbusRelayModel item = new AModbusRelayModel(type);
                item.Name = new string(AModbusDll.ModbusModelIterGetName(pModelIter));
                item.ModelIterator = pCopy;
                Add(item);
            }
            AModbusDll.ModbusModelIterDestroy(pModelIter);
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
