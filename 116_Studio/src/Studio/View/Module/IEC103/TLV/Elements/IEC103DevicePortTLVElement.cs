/*
 * Explorer tree node for an IEC 103 device port that adds no behavior of its own; all display and
 * actions come from the generic device-port node.
 */
using System.Windows.Forms;

using Studio.Data.Library;
using Studio.Data.Driver.Iec103;
using Studio.View.Library;

using Studio.View.Module.General.TLV.Elements.DevicePort;

namespace Studio.View.Module.IEC103.TLV.Elements
{
    public class IEC103DevicePortTLVElement : DevicePortTLVElement
    {
        #region Constructor

        public IEC103DevicePortTLVElement(Iec103DevicePortProxy el)
            : base(el)
        {
        }

        #endregion

        #region Buttons Methods
        #endregion
    }
}
