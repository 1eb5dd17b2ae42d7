using Studio.Data.Driver.File;
using System.Reflection;

namespace Studio.Data.Driver.File.Modbus
{
    /// <summary>
    /// Top-level collection of relay types for this protocol.
    /// </summary>
    [DefaultMember("Item")]
    public class AModbusRelayTypeCollection : ARelayTypeCollection
    {
        #region Public properties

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
