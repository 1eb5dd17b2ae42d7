using System;
using Studio.Data.Library.Device.Command;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Command
{
    //==============================================================================
    // DataDeviceCommand
    //------------------------------------------------------------------------------
    /// <summary>
    ///		The <see cref="T:DataDeviceCommand"/> class is the base of the commands a
    ///		<see cref="T:DataDeviceCommandControlBase"/> offers: a named command run
    ///		on the device over the control's connection.
    /// </summary>
    //==============================================================================
    public abstract class DataDeviceCommand : ICommand, IDisposable
    {
        protected DataDeviceCommand(DataDeviceCommandControlBase pParent,
            string strName, IConnectionProxy pConnection)
        {
            Parent = pParent;
            Name = strName;
            Connection = pConnection;
        }

        public DataDeviceCommandControlBase Parent { get; private set; }

        public string Name { get; private set; }

        public IConnectionProxy Connection { get; private set; }

        public abstract bool Execute(int iCommand);

        protected virtual void Dispose(bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
