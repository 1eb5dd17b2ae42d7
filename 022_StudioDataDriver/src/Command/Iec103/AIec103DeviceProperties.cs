using System;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Library.Device.Command;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using System.Runtime.ExceptionServices;
using System.Runtime.CompilerServices;
using Melrovex.Globalization;
using Studio.Globalization;


namespace Studio.Data.Driver.Command.Iec103
{
    /// <summary>
    /// Command control for the device Properties of IEC103 devices.
    /// </summary>
    public class AIec103DeviceProperties : AIec103CommandControl
    {
        #region Constructors
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="pConnection"></param>
        public AIec103DeviceProperties(IConnectionProxy pConnection)
            : base(pConnection)
        {
        }
        #endregion

        #region Private Methods

        private void DestructAIec103DeviceProperties()
        {
        }

        #endregion

        #region Public Methods
        /// <summary>
        /// Loads the device Properties.
        /// </summary>
        /// <returns></returns>
        public override bool Load()
        {
            // Fails only when the base load fails; this class adds no loading of its own.
            bool bRetVal = base.Load();

            if (!bRetVal)
            {
                // The failure goes to the debug output only, and the caller sees just the false
                // result.
                System.Diagnostics.Debug.WriteLine(String.Format("{0}::{1}(): {2}", 
                    "Studio::Data::Driver::Command::Iec103::AIec103DeviceProperties",
                    "Load", "ADeviceCommandControlBase::Load() failed."));
                
                return false;
            }

            return true;
        }
        #endregion

        #region Command Functions

        /// <summary>
        /// This function sets the device Date and time
        /// </summary>
        /// <param name="pDateTime"></param>
        /// <returns></returns>
        public override bool SetDateTime(ValueType pDateTime)
        {
            // Always reports failure, because setting the date and time is not done by this
            // command control.
            return false;
        }

        /// <summary>
        /// This function sets the device address
        /// </summary>
        /// <param name="iAddress"></param>
        /// <returns></returns>
        public override bool SetRelayAddress(int iAddress)
        {
            // Always reports failure, because the relay address cannot be changed through this
            // command control.
            return false;
        }

        /// <summary>
        /// The device does not have Low High password, so this function returns true, 
        /// so that the UI will use this information to presnet UI changes
        /// </summary>
        /// <returns></returns>
        public override bool FetchRelayPasswordLevels()
        {
            // Returning true tells the UI there are no low and high password levels to fetch, so
            // it can adapt its display.
            return true;
        }

        /// <summary>
        /// Sets the IED password level
        /// </summary>
        /// <param name="iLevel"></param>
        /// <returns></returns>
        public override bool SetRelayPasswordControl(int iLevel)
        {
            // Always reports failure, since the device has no password levels to switch between.
            return false;
        }

        /// <summary>
        /// This function attempts to set the New password for the device
        /// In the case of IED, since it does not support any Low High password level, this
        /// implementation just returns the opeartion not supported error.
        /// </summary>
        /// <param name="iLevel"></param>
        /// <param name="strNewPassword"></param>
        /// <param name="defaultPasswordAllowed"></param>
        /// <returns></returns>
        public override ChangePasswordEnum SetRelayPassword(int iLevel, string strNewPassword, bool defaultPasswordAllowed)
        {
            // The UI gets a distinct "not supported" result here rather than a plain failure.
            return ChangePasswordEnum.NotSupported;
        }

        #endregion

        #region Dispose And Finalizer

        /// <summary>
        /// Dispose.
        /// </summary>
        /// <param name="disposing"></param>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            // Managed cleanup runs only on an explicit dispose; the finalizer path goes straight
            // to the base class.
            if (disposing)
            {
                try
                {
                    DestructAIec103DeviceProperties();
                }
                finally
                {
                    // The finally makes the base dispose run even if the local cleanup throws.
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
