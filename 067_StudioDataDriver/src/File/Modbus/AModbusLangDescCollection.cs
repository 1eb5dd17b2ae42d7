using Studio.Data.Driver.File;
using System.Reflection;

namespace Studio.Data.Driver.File.Modbus
{
    /// <summary>
    /// Language collection belonging to a model of this protocol.
    /// </summary>
    [DefaultMember("Item")]
    public class AModbusLangDescCollection : ALangDescCollection
    {
        /// <summary>
        /// The class constructor.
        /// </summary>
        /// <param name="pParent">A pointer to the parent model object.</param>
        public AModbusLangDescCollection(AModbusRelayModel pParent)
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
