/*
 * Supplies a default device command control that subclasses specialize. It holds the device
 * connection given at construction and loads groups, commands, SCL commands, properties, password
 * levels, breakers and ports in a fixed order through Load. It can also close, reopen and test
 * that connection through Reconnect. Most load and query methods here only clear the matching list
 * or return a fixed result, so device access has to come from overrides and from the abstract
 * password, address and date-time setters. Load checks Canceled before each step and stops at the
 * first step that returns false.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Threading;
using System.Linq;

using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Driver.File;
using Studio.Data.Library.Device.Command;
using Studio.Data.Library.Device.Connection;
using Studio.Logger;

namespace Studio.Data.Driver.Command
{
    //==============================================================================
    // DataDeviceCommandControlBase
    //------------------------------------------------------------------------------
    /// <summary>
    ///		The <see cref="T:DataDeviceCommandControlBase"/> class implements the sbase 
    ///		of the command controls to be used with <see cref="T:CClient"/>.
    /// </summary>
    //==============================================================================
    public abstract class DataDeviceCommandControlBase : AbstractCommandControl, IDisposable
    {
        /// <summary>
        /// Starts at AFileTyped.MODEL_ID_VALUE, and the ModelID setter never stores a value below
        /// that floor as it stands at the time of the set.
        /// </summary>
        private int             m_ModelID = AFileTyped.MODEL_ID_VALUE;
        #region static
        /// <summary>
        /// Key names for the active and inactive configuration name and revision, exposed to
        /// derived classes; nothing in this class reads them.
        /// </summary>
        protected static string sActiveConfName = "ActiveConfName";
        protected static string sActiveConfRev  = "ActiveConfRev";
        protected static string sInactConfName  = "InactConfName";
        protected static string sInactConfRev   = "InactConfRev";

        /// <summary>
        /// Retry count used by the parameterless Reconnect; being static, it is shared by every
        /// instance.
        /// </summary>
        private static int m_reconnectAttempts = 5;
        #endregion

        #region constructors, destructor
        //--------------------------------------------------------------------------
        protected DataDeviceCommandControlBase(IConnectionProxy pConnection, ABreakerList breakers)
            : base(breakers)
        {
            // Runs after the base constructor has taken the breaker list, so a null connection is
            // rejected only once base initialization is done.
            InitConnection(pConnection);
        }
        //--------------------------------------------------------------------------
        private void InitConnection(IConnectionProxy pConnection)
        {
            // The assert only stops debug builds; the throw below is what rejects a null
            // connection in release builds, so no instance is created without a connection.
            Debug.Assert(null != pConnection);
            if (null == pConnection)
            {
                throw new Exception(
                    "DataDeviceCommandControlBase(): Can't create object (parameter invalid).");
            }
            // The connection is kept for the life of the control; Load, TestConnection and
            // Reconnect all read it.
            Connection = pConnection;
        }
        #endregion

        #region overriding method of CommandControl
        //--------------------------------------------------------------------------
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Load()
        {
            // These asserts only fire in debug builds; in release only the null-connection check
            // below returns early, and the base load steps call Clear on these lists directly.
            Debug.Assert(null != Connection);
            Debug.Assert(null != Commands);
            Debug.Assert(null != SclCommands);
            Debug.Assert(null != Properties);
            Debug.Assert(null != Breakers);
            Debug.Assert(null != DevicePorts);
            Debug.Assert(null != ControlInputsCommands);
            if (null == Connection)
            {
                Debug.WriteLine("DataDeviceCommandControlBase::Load(): The connection is null.");
                return false;
            }
            // Once Canceled is set, every later step is skipped; a cancel or a false result from
            // any step returns false at once and leaves the later lists as they were. The order is
            // groups, commands, SCL commands, properties, password levels, breakers, ports.
            if (Canceled || !LoadGroups())
            {
                Debug.WriteLine(
                    "Studio::Data::Driver::Command::DataDeviceCommandControlBase::Load(): " +
                    "LoadGroups() failed.");
                return false;
            }
            if (Canceled || !LoadCommands())
            {
                Debug.WriteLine(
                    "Studio::Data::Driver::Command::DataDeviceCommandControlBase::Load(): " +
                    "LoadCommands() failed.");
                return false;
            }
            if (Canceled || !LoadSclCommands())
            {
                Debug.WriteLine(
                    "Studio::Data::Driver::Command::DataDeviceCommandControlBase::Load(): " +
                    "LoadMclBanks() failed.");
                return false;
            }
            if (Canceled || !LoadProperties())
            {
                Debug.WriteLine(
                    "Studio::Data::Driver::Command::DataDeviceCommandControlBase::Load(): " +
                    "LoadProperties() failed.");
                return false;
            }
            // FetchRelayPasswordLevels is abstract, so this is the one step whose behavior always
            // comes from the derived class.
            if (Canceled || !FetchRelayPasswordLevels())
            {
                Debug.WriteLine(
                    "Studio::Data::Driver::Command::DataDeviceCommandControlBase::Load(): " +
                    "FetchRelayPasswordLevels() failed.");
                return false;
            }
            if (Canceled || !LoadBreakers())
            {
                Debug.WriteLine(
                    "Studio::Data::Driver::Command::DataDeviceCommandControlBase::Load(): " +
                    "LoadBreakers() failed.");
                return false;
            }
            if (Canceled || !LoadPorts())
            {
                Debug.WriteLine(
                    "Studio::Data::Driver::Command::DataDeviceCommandControlBase::Load(): " +
                    "LoadPorts() failed.");
                return false;
            }
            return true;
        }
        //--------------------------------------------------------------------------
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public virtual bool TestConnection()
        {
            // Returns false instead of throwing when no connection is set; otherwise the answer is
            // whatever Connection.Test reports.
            if (null == Connection)
            {
                Debug.WriteLine(
                    "Studio::Data::Driver::Command::DataDeviceCommandControlBase::TestConnection(): " +
                    "Connection object is null.");
                return false;
            }
            return Connection.Test();
        }

        /// <summary>
        /// The base version does nothing with the device and returns -1.
        /// </summary>
        public virtual int LogOffDevice()
        {
            return -1;
        }

        /// <summary>
        /// Reconnect Connection with Device
        /// Overideable
        /// </summary>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Reconnect()
        {
            // Uses the shared count of 5 attempts, so a device that never answers blocks the
            // caller for about 10 seconds of sleeps plus the time spent in Close, Open and Test.
            return Reconnect(m_reconnectAttempts);
        }
        /// <summary>
        /// Specify a number of un-successfull iterations to reconnect
        /// </summary>
        /// <param name="attempts">number of reconnects</param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Reconnect(Int32 attempts)
        {
            // With no connection there is nothing to retry, so false comes back without any sleep.
            if (null == Connection)
                return false;

            Debug.WriteLine("Studio::Data::Driver::Command::DataDeviceCommandControlBase::Reconnect(): " +
                "Reconnect()");

            Boolean result = false;
            // The loop condition only checks that attempts is positive, and attempts never
            // changes, so a value of 0 or less skips the loop and returns false. For positive
            // values the break on i >= attempts - 1 ends the loop. With attempts = 3, tries run at
            // i = 0, 1 and 2, and the third failure breaks out.
            for (int i = 0; 0 < attempts; i = (i + 1))
            {
                Debug.WriteLine("Studio::Data::Driver::Command::DataDeviceCommandControlBase::Reconnect(): " +
                    "Reconnect(): Close connection...");

                // Each try closes and reopens the connection, pausing one second after each call
                // before the test.
                Connection.Close();
                Thread.Sleep(1000);

                Debug.WriteLine("Studio::Data::Driver::Command::DataDeviceCommandControlBase::Reconnect(): " +
                    "Reconnect(): Open connection...");

                Connection.Open();
                Thread.Sleep(1000);
                Debug.WriteLine("Studio::Data::Driver::Command::DataDeviceCommandControlBase::Reconnect(): " +
                    "Reconnect(): Test connection...");

                // Goes through the virtual TestConnection, so an override changes what counts as a
                // successful reconnect.
                result = TestConnection();
                if (result)
                    break;

                if (i >= (attempts - 1))
                    break;
            }
            // True only when the last test succeeded.
            return result;
        }
        //--------------------------------------------------------------------------
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public virtual bool ExtractCurrentDateTime(ref DateTime dateTime)
        {
            // The base leaves dateTime unchanged and reports success, so callers get back the
            // value they passed in.
            Debug.WriteLine(
                "Studio::Data::Driver::Command::DataDeviceCommandControlBase::ExtractCurrentDateTime(): " +
                "DataDeviceCommandControlBase::ExtractCurrentDateTime called");
            return true;
        }

        /// <summary>
        /// The base rejects every request by returning false without touching the ports list.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool SetRelayPortsStates(IList<PortsListItem> listOfPorts)
        {
            Debug.WriteLine(
                "Studio::Data::Driver::Command::DataDeviceCommandControlBase::SetRelayPortsStates(): " +
                "DataDeviceCommandControlBase::SetRelayPortsStates called, " +
                "SetRelayPortsStates not overriden for this ComandControl");
            return false;
        }
        #endregion

        #region implementing pure virtual member functions

        public override OnlineOperations OnlineInactiveFeatures =>
            // no online inactive features in Base we implemented only for derived classes
            default(OnlineOperations);

        /// <summary>
        /// Always an empty string in the base, matching the empty OnlineInactiveFeatures set.
        /// </summary>
        public override String GetReasonOfOnlineInactiveFeatures(OnlineOperations operation)
        {
            return string.Empty;
        }

        #region load bits from file
        /// <summary>
        /// Each base load step below clears its list and returns true. Load on a bare base
        /// therefore succeeds and leaves every list empty, and any content must come from
        /// overrides.
        /// </summary>
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        protected override bool LoadProperties()
        {
            Properties.Clear();
            Debug.WriteLine(
                "Studio::Data::Driver::Command::DataDeviceCommandControlBase::LoadProperties(): " +
                "The Properties List cleared.");
            return true;
        }
        //--------------------------------------------------------------------------
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        protected override bool LoadGroups()
        {
            Groups.Clear();
            Debug.WriteLine(
                "Studio::Data::Driver::Command::DataDeviceCommandControlBase::LoadGroups(): " +
                "The Groups List cleared.");
            return true;
        }
        //--------------------------------------------------------------------------
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public override bool LoadCommands()
        {
            Commands.Clear();
            Debug.WriteLine(
                "Studio::Data::Driver::Command::DataDeviceCommandControlBase::LoadCommands(): " +
                "The Commands List cleared.");
            return true;
        }

        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public override bool LoadSclCommands()
        {
            SclCommands.Clear();
            Debug.WriteLine(
                "Studio::Data::Driver::Command::DataDeviceCommandControlBase::LoadSclCommands(): " +
                "The Scl Commands List cleared.");
            return true;
        }
        //--------------------------------------------------------------------------
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public virtual bool LoadSclDetails()
        {
            // Load does not call this step, so the SCL details list is cleared only when a caller
            // invokes it directly.
            SclDetails.Clear();
            Debug.WriteLine(
                "Studio::Data::Driver::Command::DataDeviceCommandControlBase::LoadSclDetails(): " +
                "The Scl Details List cleared.");
            return true;
        }
        //--------------------------------------------------------------------------
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public override bool LoadBreakers()
        {
            Breakers.Clear();
            Debug.WriteLine(
                "Studio::Data::Driver::Command::DataDeviceCommandControlBase::LoadBreakers(): " +
                "The Breakers List cleared.");
            return true;
        }
        //--------------------------------------------------------------------------
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public override bool LoadPorts()
        {
            DevicePorts.Clear();
            Debug.WriteLine(
                "Studio::Data::Driver::Command::DataDeviceCommandControlBase::LoadPorts(): " +
                "The Ports List cleared.");
            return true;
        }


        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public override bool LoadControlInputsCommands()
        {
            // Like LoadSclDetails, this step is outside the Load sequence.
            ControlInputsCommands.Clear();
            Debug.WriteLine(
                "Studio::Data::Driver::Command::DataDeviceCommandControlBase::LoadControlInputsCommands(): " +
                "The Control Inputs Commands List cleared.");
            return true;
        }
        #endregion
        #region CS related
        /// <summary>
        /// Determine maximum length of 
        /// a settings and communications password
        /// </summary>
        /// <param name="passwordLength">password length</param>
        /// <returns>true - method is succeeded, false - otherwise</returns>
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public override bool DetermineCSPasswordMaxLength(ref Int32 passwordLength)
        {
            // The base leaves passwordLength unchanged and returns true, so a caller sees its own
            // initial value as the maximum.
            Debug.WriteLine(
            "Studio::Data::Driver::Command::DataDeviceCommandControlBase::DetermineCSPasswordMaxLength(): " +
            "DataDeviceCommandControlBase::DetermineCSPasswordMaxLength called");
            return true;
        }
        /// <summary>
        /// Determine maximum length of 
        /// an username for communications
        /// </summary>
        /// <param name="usernameLength">username length</param>
        /// <returns>true - method is succeeded, false - otherwise</returns>
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public override bool DetermineCSUsernameMaxLength(ref Int32 usernameLength)
        {
            // usernameLength keeps its incoming value; true here does not mean a length was
            // determined.
            Debug.WriteLine(
            "Studio::Data::Driver::Command::DataDeviceCommandControlBase::DetermineCSUsernameMaxLength(): " +
            "DataDeviceCommandControlBase::DetermineCSUsernameMaxLength called");
            return true;
        }
        /// <summary>
        /// Exctract all available usernames on device
        /// for communications
        /// </summary>
        /// <param name="availableUsernames">list of all of available names</param>
        /// <returns>true - method is succeeded, false - otherwise</returns>
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public override bool ExtractCSAvailableUsernames(List<String> availableUsernames)
        {
            // Only a null list counts as failure; otherwise the list comes back unchanged with
            // true, so an empty list means no usernames were added.
            if (availableUsernames == null)
            {
                Debug.WriteLine(
                "Studio::Data::Driver::Command::DataDeviceCommandControlBase::ExtractCSAvailableUsernames(): " +
                "DataDeviceCommandControlBase::ExtractCSAvailableUsernames called, parameter availableUsernames is null");
                return false;
            }
            Debug.WriteLine(
                "Studio::Data::Driver::Command::DataDeviceCommandControlBase::ExtractCSAvailableUsernames(): " +
                "DataDeviceCommandControlBase::ExtractCSAvailableUsernames called");
            return true;
        }
        /// <summary>
        /// Extract cs version from device
        /// </summary>
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public override bool ExtractCSVersion(ref Int32 csVersion)
        {
            // csVersion keeps its incoming value; true here does not mean a version was read.
            Debug.WriteLine(
            "Studio::Data::Driver::Command::DataDeviceCommandControlBase::ExtractCSVersion(): " +
            "DataDeviceCommandControlBase::ExtractCSVersion called");
            return true;
        }
        /// <summary>
        /// Determine whether SAT is supported for cs version on device
        /// </summary>
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public override bool DetermineCSSATSupported(ref bool isSATSupported)
        {
            // isSATSupported is left as passed in.
            Debug.WriteLine(
            "Studio::Data::Driver::Command::DataDeviceCommandControlBase::DetermineCSSATSupported(): " +
            "DataDeviceCommandControlBase::DetermineCSSATSupported called");
            return true;
        }
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public override bool ExtractCSCurrentlyLoggedInUsername(
            ref String username, [MarshalAs(UnmanagedType.U1)] bool defaultPasswordAllowed)
        {
            // username is left unchanged and defaultPasswordAllowed is ignored.
            Debug.WriteLine(
            "Studio::Data::Driver::Command::DataDeviceCommandControlBase::ExtractCSCurrentlyLoggedInUsername(): " +
            "DataDeviceCommandControlBase::ExtractCurrentlyLoggedInUsername called");
            return true;
        }
        /// <summary>
        /// Clear List containing relay breakers.
        /// </summary>
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public override bool RefreshBreakers()
        {
            // Same effect as LoadBreakers in the base: the breaker list is emptied and true
            // returned.
            Breakers.Clear();
            Debug.WriteLine(
                "Studio::Data::Driver::Command::DataDeviceCommandControlBase::RefreshBreakers(): " +
                "The Breakers List cleared.");
            return true;
        }
        #endregion

        #region other device commands

        /// <summary>
        /// Set relay date and time
        /// </summary>
        /// <param name="pDateTime">DateTime value to set</param>
        /// <returns>true - method is succeeded, false - otherwise</returns>
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public abstract bool SetDateTime(ValueType pDateTime);
        /// <summary>
        /// Set relay address
        /// </summary>
        /// <param name="iAddress">Relay address</param>
        /// <returns>true - method is succeeded, false - otherwise</returns>
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public abstract bool SetRelayAddress(Int32 iAddress);
        /// <summary>
        /// Fetch password levels enabled on terminal and their controls
        /// </summary>
        /// <returns>true - method is succeeded, false - otherwise</returns>
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public abstract bool FetchRelayPasswordLevels();
        /// <summary>
        /// Set password control
        /// </summary>
        /// <param name="iLevel">level</param>
        /// <returns>true - method is succeeded, false - otherwise</returns>
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public abstract bool SetRelayPasswordControl(Int32 iLevel);
        /// <summary>
        /// Change relay password. SETTINGS_PASSWORD has to be used for communication.
        /// </summary>
        /// <param name="iLevel">level</param>
        /// <param name="strNewPassword">New password</param>
        /// <param name="defaultPasswordAllowed">Support for default password value</param>
        /// <returns>
        /// CHANGE_PASSWORD_SUCCESS - method is succeeded <br/>
        /// CHANGE_PASSWORD_INVALID_OLD - method is old password is invalid <br/>
        /// CHANGE_PASSWORD_INVALID_NEW - method is new password is invalid <br/>
        /// CHANGE_PASSWORD_FAILED - method failed, otherwise
        /// </returns>
        public abstract ChangePasswordEnum SetRelayPassword(Int32 iLevel, String strNewPassword,
            [MarshalAsAttribute(UnmanagedType.U1)]bool defaultPasswordAllowed);
        /// <summary>
        /// Change CS|ED3 (CS-3.1 or ED-3.1 and newer) relay password.
        /// SETTINGS_PASSWORD has to be used for communication.
        /// </summary>
        /// <param name="username">Username</param>
        /// <param name="strNewPassword">New password</param>
        /// <param name="passwordDisabled">Password disabled flag</param>
        /// <returns>CHANGE_PASSWORD_SUCCESS - method is succeeded
        /// CHANGE_PASSWORD_INVALID_OLD - method is old password is invalid
        /// CHANGE_PASSWORD_INVALID_NEW - method is new password is invalid
        /// CHANGE_PASSWORD_FAILED - method failed, otherwise</returns>
        public abstract ChangePasswordEnum SetRelayPasswordForCSEd3(String username, String strNewPassword,
            [MarshalAsAttribute(UnmanagedType.U1)]bool passwordDisabled);
        #endregion
        #endregion

        #region public interface
        public virtual int ModelID
        {
            get { return m_ModelID; }
            set
            {
                // Values at or below MODEL_ID_VALUE are pulled up to it. With the floor at 0,
                // setting 7 stores 7, while setting -3 or 0 stores 0.
                m_ModelID = (value > AFileTyped.MODEL_ID_VALUE) ? value : AFileTyped.MODEL_ID_VALUE;
            }
        }

        #endregion

        #region IDisposable Members
        //---------------------------------------------------------------------------
        private void ReleaseManagedResources()
        {
        }
        //---------------------------------------------------------------------------
        /// <summary>
        /// The Dispose(bool disposing) executes in two distinct scenarios.
        /// If disposing equals true, the method has been called directly
        /// or indirectly by a user's code. Managed and unmanaged resources
        /// can be disposed.
        /// If disposing equals false, the method has been called by the
        /// runtime from inside the finalizer and you should not reference
        /// other objects. Only unmanaged resources can be disposed.
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)]bool disposing)
        {
            // Only the explicit Dispose path reaches ReleaseManagedResources, which does nothing
            // in this class; the connection is not closed here.
            if (disposing)
            {
                ReleaseManagedResources();
            }
        }
        //---------------------------------------------------------------------------
        public void Dispose()
        {
            Dispose(true);
            // Stops any finalizer a subclass declares from running after an explicit Dispose; this
            // class declares none itself.
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
