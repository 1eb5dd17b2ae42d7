/*
 * Maps a relay model string to fixed cell addresses for the model number and the serial number,
 * and exposes a retrieved setting cell. Models are matched by substring in a fixed order, so the
 * first matching family decides. A model matching no family gets -1.
 */
using System;

namespace Studio.Data.Driver.File.Modbus
{
    #region AModbusSingleSettingProvider class
    public class AModbusSingleSettingProvider
    #region AModbusSingleSettingProvider class - implementation of interfaces
        #region AModbusSingleSettingProvider class - implementation of interface ASingleSettingProvider
        #endregion
    #endregion
    {//Start of AModbusSingleSettingProvider class
        #region AModbusSingleSettingProvider class - Member attributes()
        /// <summary>
        /// This field is exposed read-only through RetrievedCell.
        /// </summary>
        AModbusSetting retrievedCell ;
        #endregion
        #region AModbusSingleSettingProvider class - Public methods()
        public AModbusSingleSettingProvider()
        { // Start - constructor declaration
           
        }

        public int GetModelNumberCellAddress(String relayModel)
        {
            int ret = -1;

            // "P122-A", for example, matches the first family and gives 121. A null relayModel
            // makes Contains throw NullReferenceException.
            if (relayModel.Contains("P121") || relayModel.Contains("P122") || relayModel.Contains("P123"))
            {
                ret = 121;
            }
            else if (relayModel.Contains("P125") || relayModel.Contains("P126") || relayModel.Contains("P127"))
            {
                ret = 208;
            }
            else if (relayModel.Contains("P521"))
            {
                ret = 211;
            }
            else if (relayModel.Contains("P821"))
            {
                ret = 240;
            }
            return ret;
        }

        public int GetSerialNumberCellAddress(String relayModel)
        {
            int ret = -1;

            // Each serial-number address is the family's model-number address plus 8: 121→129,
            // 208→216, 211→219 and 240→248.
            if (relayModel.Contains("P121") || relayModel.Contains("P122") || relayModel.Contains("P123"))
            {
                ret = 129;
            }
            else if (relayModel.Contains("P125") || relayModel.Contains("P126") || relayModel.Contains("P127"))
            {
                ret = 216;
            }
            else if (relayModel.Contains("P521"))
            {
                 ret = 219;
            }
            else if (relayModel.Contains("P821"))
            {
                ret = 248;
            }
                       
            return ret;
        }
        #endregion

        #region AModbusSingleSettingProvider class - Property Methods from interface ASingleSettingProvider
        public virtual AModbusSetting RetrievedCell
        {
				get 
				{
					return( retrievedCell );
				}
        }
        #endregion
        #region AModbusSingleSettingProvider class - Destructor()
        #endregion
    }//End of AModbusSingleSettingProvider class
    #endregion
}//End of namespace
