/*
 * Explorer tree node for an IEC 103 device; it only passes the device proxy on to the generic
 * device node, and its constructor and button regions add no behavior.
 */
using System.Windows.Forms;

using Studio.Data.Driver.Iec103;
using Studio.View.Library;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Facade.Workers;
using Studio.Data.Model.Configuration;

using Studio.View.Module.IEC103.Workers;
using Studio.View.Module.General.TLV.Elements.Device;

namespace Studio.View.Module.IEC103.TLV.Elements
{
    public class IEC103DeviceTLVElement : DeviceTLVElement
    {
        #region Constructor

        public IEC103DeviceTLVElement(Studio.Data.Library.Device.IDeviceProxy el)
            : base(el)
        {
        }

        #endregion
        #region Buttons Methods
        #endregion
    }
}
