/*
 * Association helper for Modbus devices. It compares offline model names with model IDs and
 * returns the stored online serial, extended model and model ID. It also tells callers to ignore
 * serial numbers.
 */
using System;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Library;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Modbus
{
    partial class ModbusAssociationHelper : AbstractAssociationHelper
    {
        private String mOnlineModelId;

        /// <summary>
        /// Null and empty strings are treated alike, so ("", null) counts as a match. When both
        /// sides have text, they match only if the culture-sensitive CompareTo returns 0.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected override bool CompareModels(String offlineModel, String offlineModelId)
        {
            // If both are NULL, return true;
            if (String.IsNullOrEmpty(offlineModel) && String.IsNullOrEmpty(offlineModelId))
            {
                return (true);
            }
            // If both are not NULL, compare values;
            else
                if (!String.IsNullOrEmpty(offlineModel) && !String.IsNullOrEmpty(offlineModelId))
                {
                    return (0 == offlineModel.CompareTo(offlineModelId));
                }
            // else one is NULL and the other is a string -> return false;
            return (false);

        }

        public ModbusAssociationHelper( IConnectionProxy parent ) : base(parent)
        {
        }

        public override String Serial()
        {
            return(mOnlineSerialNumber);
        }

        public String ExtendedModel()
        {
            return (mOnlineExtendedModel);
        }

        public String ModelId()
        {
            return (mOnlineModelId);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IgnoreSerial()
        {
            // Returns true unconditionally, while Serial still returns the stored online serial
            // number.
            return true;
        }
    }
}
