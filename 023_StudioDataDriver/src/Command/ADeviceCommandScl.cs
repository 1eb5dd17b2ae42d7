using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Command
{
    //==============================================================================
    // ADeviceCommandScl
    //------------------------------------------------------------------------------
    /// <summary>
    ///		The <see cref="T:ADeviceCommandScl"/> class is the base of the SCL
    ///		commands (configuration bank switch) a driver's command control puts in
    ///		its SclCommands list.
    /// </summary>
    //==============================================================================
    public abstract class ADeviceCommandScl : DataDeviceCommand
    {
        protected ADeviceCommandScl(DataDeviceCommandControlBase pParent,
            string strName, IConnectionProxy pConnection)
            : base(pParent, strName, pConnection)
        {
        }
    }
}
