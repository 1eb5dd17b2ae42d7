using System;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Command.Courier
{
    /// <summary>
    /// Device property command for Courier relays; only Load reads from the relay, while the
    /// setters report failure or NotSupported.
    /// </summary>
    public class ACourierDeviceProperties : ACourierCommandControl
    {
        public ACourierDeviceProperties(Studio.Data.Library.Device.Connection.IConnectionProxy pConnection)
            : base(pConnection)
        {
        }

        #region private methods
        /// <summary>
        /// The goal of this method is to cleanup any leftover stuff from the last execution.
        /// This method should always be called in a finally block.
        /// </summary>
        private void CleanupOnExit()
        {
        }
        #endregion
        #region ADataAccessModule Members
        /// <summary>
        /// Reads the online information of the relay and loads its properties.
        /// </summary>
        /// <returns></returns>
        public override bool Load()
        {
            System.Diagnostics.Debug.Write(DateTime.Now.ToLongTimeString());
            System.Diagnostics.Debug.WriteLine(" Studio::Data::Driver::Command::Courier::ACourierDeviceProperties::Load()...");
            System.Diagnostics.Debug.Indent();

            // Without an initialised interface the native library is never called, and the load
            // fails straight away.
            if (!IsIntInit())
            {
                return false;
            }

            try
            {
                // A nonzero result from the native read means failure; both that and a thrown
                // exception end the load with false.
                if (0 != Studio.Data.Driver.Courier.ACourierFileDll.CFWReadOnlineInfo())
                {
                    System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierDeviceProperties::Load(): ACourierFileDll::CFWReadOnlineInfo() failed.");
                    return false;
                }
            }
            catch (Exception exp)
            {
                System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierDeviceProperties::Load(): ACourierFileDll::CFWReadOnlineInfo() failed.");
                System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierDeviceProperties::Load(): " + exp.Message);
                return false;
            }

            // Properties are loaded only after the online info was read without error.
            if (!LoadProperties())
            {
                System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierDeviceProperties::Load(): ACourierCommandControl::LoadProperties() failed.");
                return false;
            }
            return true;
        }

        /// <summary>
        /// System Date & Time functions
        /// </summary>
        public override bool SetDateTime(System.ValueType pDateTime)
        {
            // Setting date and time is not supported, so this always returns false.
            return false;
        }

        /// <summary>
        /// Set the communication address
        /// </summary>
        /// <param name="iAddress">Value of the new address</param>
        /// <returns>true if success, false otherwise</returns>
        public override bool SetRelayAddress(int iAddress)
        {
            return false;
        }

        /// <summary>
        /// Fetches all the relay's passwords and the current password level.
        /// </summary>
        /// <param name="piLevels"></param>
        /// <param name="piCurrentLevel"></param>
        /// <returns></returns>
        public virtual bool FetchRelayPasswordLevels(ref System.ValueType piLevels, ref System.ValueType piCurrentLevel)
        {
            // Returns true without filling in either reference argument.
            return true;
        }

        /// <summary>
        /// Set the level where the password is to take effect.
        /// </summary>
        /// <param name="iLevel"></param>
        /// <returns></returns>
        public override bool SetRelayPasswordControl(int iLevel)
        {
            return false;
        }

        /// <summary>
        /// Set or Change a relay pass word.
        /// </summary>
        /// <param name="iLevel"></param>
        /// <param name="strNewPassword"></param>
        /// <returns></returns>
        public override Studio.Data.Library.Device.Command.ChangePasswordEnum SetRelayPassword(int iLevel, System.String strNewPassword, bool defaultPasswordAllowed)
        {
            return Studio.Data.Library.Device.Command.ChangePasswordEnum.NotSupported;
        }
        /// <summary>
        /// Disposes unmanaged resources of the <see cref="ACourierDeviceProperties"/> instance.
        /// </summary>
        /// <param name="disposing">A <see cref="System.Boolean"/> that indicates whether managed resources will be disposed.</param>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            // The base class is disposed in both branches; on the managed path a finally makes
            // sure it still runs if cleanup throws.
            if (disposing)
            {
                // Get rid of managed resources.
                try
                {
                    CleanupOnExit();
                }
                // Always call the base class.
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }

        #endregion
    }
}
