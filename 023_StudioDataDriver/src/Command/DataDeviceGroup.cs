/*
 * Marks a command as a group of commands, and each concrete group must report through IsActive
 * whether it is active; the constructor passes parent control, name and connection straight to
 * DataDeviceCommand.
 */
using Studio.Data.Driver.Command;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Command
{
    //==============================================================================
    // DataDeviceGroup
    //------------------------------------------------------------------------------
    /// <summary>
    ///		The <see cref="T:DataDeviceGroup"/> class implements the group of
    ///		commands.
    /// </summary>
    //==============================================================================
    public abstract class DataDeviceGroup : DataDeviceCommand
    {
        public abstract bool IsActive { get; }

        protected DataDeviceGroup(DataDeviceCommandControlBase pParent,
            string strName, IConnectionProxy pConnection) :
            base(pParent, strName, pConnection)
            {
            }
    }
}
