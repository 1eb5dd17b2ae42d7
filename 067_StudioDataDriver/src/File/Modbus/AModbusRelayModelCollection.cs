using Studio.Data.Driver.Modbus;
using Studio.Data.Driver.File;
using System.Reflection;

namespace Studio.Data.Driver.File.Modbus
{
    /// <summary>
    /// Model collection belonging to a relay type of this protocol.
    /// </summary>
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
        /// IsLoaded is reset after clearing, so an emptied collection reads as not loaded.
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
