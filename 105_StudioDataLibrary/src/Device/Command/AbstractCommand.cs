using System;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Library.Device.Command
{
    /// <summary>
    /// Base command bound to one device and a non-empty name, both fixed at construction.
    /// </summary>
    public abstract class AbstractCommand : ICommand
    {
        #region Abstract functions
        /// <summary>
        /// Execute The_Command
        /// </summary>
        /// <param name="commandId">Command ID to be executed</param>
        /// <returns>return true in case of success</returns>
        public abstract bool Execute(int commandId);
        #endregion
        
        #region Properties
        protected IDeviceProxy Device { get; private set; }
        public string Name { get; private set; }
        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="device">Device onto which to apply the command</param>
        /// <param name="name">Name of the command</param>
        protected AbstractCommand(IDeviceProxy device, string name)
        {
            // A null device or a null/empty name is rejected with ArgumentNullException.
            if (device == null)
                throw new ArgumentNullException("device");

            if (string.IsNullOrEmpty(name))
                throw new ArgumentNullException("name");

            this.Device = device;
            this.Name = name;
        }
    }
}
