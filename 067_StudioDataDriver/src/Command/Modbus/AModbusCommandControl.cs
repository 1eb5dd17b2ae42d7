/*
 * Drives a Modbus relay through the AModbusDll bridge: it loads the device, sets its clock,
 * address and password, and keeps a command-group collection that is built on demand. Load,
 * SetDateTime, SetRelayAddress and SetRelayPassword first check DriverManager's
 * ModbusBridgeInitialized flag and return a failure value before any bridge call when it is off.
 * Exceptions from bridge calls are caught and written to the debug log. A bridge return of either
 * ModbusBool bTrue or bFalse counts as success; any other code, including the -1 left when the
 * call threw, counts as failure. The constructor creates the groups collection, explicit dispose
 * drops it, and the Groups getter re-creates it when it is missing.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using Studio.Globalization;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Library.Device.Command;
using Studio.Data.Driver.Command;
using Studio.Data.Driver.Modbus;

namespace Studio.Data.Driver.Command.Modbus
{
    public class AModbusCommandControl : DataDeviceCommandControlBase
    {
        #region Private members

        /// <summary>
        /// Command groups held by this control. The field is null only before the constructor's
        /// CreateGroupsInstance call or after an explicit dispose, and the Groups getter rebuilds
        /// it whenever it finds it null.
        /// </summary>
        AModbusCommandGroupsCollection m_pGroups;

        bool m_bBreakersLoaded;

        private static string m_strDeviceName = "DeviceName";
        private static string m_strModelName = "ModelName";
        private static string m_strModelId = "ModelId";
        private static string m_strPlantReference = "DevicePlantReference";
        private static string m_strSoftwareVersion = "SoftwareVersion";
        private static string m_strExtendedModel = "ExtendedModel";

        private static string m_strSerialNumber = "SerialNumber";
 
        #endregion
        /// <summary>
        /// The DTOR
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool bDisposing)
        {
            // Explicit dispose (bDisposing true) drops the managed groups collection and then runs
            // the unmanaged step. The finalizer path runs only the unmanaged step, because managed
            // objects may already be finalized by then. In both paths base.Dispose runs in a
            // finally, so it still happens when the local cleanup throws.
            if (bDisposing)
            {
                try
                {
                    ReleaseResources();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    this.CleanUpUnmanagedResources();
                }
                finally
                {
                    base.Dispose(false);
                }
            }

        }

        #region Private methods

        /// <summary>
        /// Copies the field to a local before testing it. It then clears the field, so a later
        /// Groups call starts from a new empty collection. The unmanaged step runs whether or not a
        /// collection existed.
        /// </summary>
        private void ReleaseResources()
        {
            AModbusCommandGroupsCollection pGroups = m_pGroups;
            if (null != pGroups)
            {
                IDisposable pDisposable = pGroups as IDisposable;
                if (null != pDisposable)
                {
                    pDisposable.Dispose();
                }
                m_pGroups = null;
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::~AModbusCommandControl(): the m_pGroups object released.");
            }
            // Called here as well, so the unmanaged cleanup also happens on an explicit
            // Dispose(true) and not only on finalization.
            CleanUpUnmanagedResources();
        }

        void CleanUpUnmanagedResources()
        {
        }
        #endregion

        public enum Error
        {
            OK,

            OperationNotSupported,

            Internal,

            LibraryNotInitialized
        };

        /// <summary>
        /// The base receives a new AModbusBreakerList. bThrew becomes true only after
        /// CreateGroupsInstance returns. The finally therefore calls base.Dispose(true) only when
        /// group creation threw, and the exception still propagates to the caller.
        /// </summary>
        public AModbusCommandControl(IConnectionProxy pConnection)
            : base(pConnection, new AModbusBreakerList())
        {
            bool bThrew = false;
            try
            {
                CreateGroupsInstance();
                bThrew = true;
            }
            finally
            {
                if (!bThrew)
                {
                    // In the case of CTOR exception we must release the unmanaged resources directly (not from DTOR):
                    base.Dispose(true);
                }
            }

        }

		#region Public Methods
		/// <summary>
		/// Returns false without touching the bridge when the bridge is not initialized. Otherwise,
		/// on every call, it sends ModbusSetReleaseModbusDlls with bFalse and then runs the base
		/// load. An exception from either call is logged and leaves bRes false, so the method
		/// reports failure instead of throwing. Each exit path unindents and flushes, which keeps
		/// the debug Indent at the top balanced.
		/// </summary>
		public override bool Load()
        {
            Debug.Write (DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::Load()...");
            Debug.Indent();

            if (!DriverManager.GetInstance().ModbusBridgeInitialized)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::Load(): ModbusBridge library is not initialized.");
                Debug.Unindent();
                Debug.Write (DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::Load() end.");
                Debug.Flush();

                return (false);
            }

            bool bRes = false;
            try
            {
                AModbusDll.ModbusSetReleaseModbusDlls(ModbusBool.EnumType.bFalse);
                bRes = base.Load();
            }
            catch (Exception excp)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::Load(): " + excp.Message);
            }
            finally
            {
            }

            // bRes is false in two cases: base.Load returned false, or an exception was caught
            // above.
            if (!bRes)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::Load(): " + "ADeviceCommandControlBase::Load() failed.");
                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::Load() end.");
                Debug.Flush();

                return false;
            }
            /////////////////////////////////////////////////////////////////////////////
            Debug.Unindent();
            Debug.Write (DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::Load() end.");
            Debug.Flush();

            return true;
        }

        public override bool Close()
        {
            // nothing to do
            return true;
        }

        /// <summary>
        /// Sets the device's date and time; pDateTime is a DateTime.
        /// </summary>
        public override unsafe bool SetDateTime(ValueType pDateTime)
        {
            if (!DriverManager.GetInstance().ModbusBridgeInitialized)
            {
                return false;
            }
            // The unboxing cast throws InvalidCastException when pDateTime is not a DateTime. The
            // cast sits outside the try, so that exception reaches the caller.
            DateTime dateTime = (DateTime)pDateTime;
            tm devTime = new tm();
            devTime.tm_sec = dateTime.Second;
            devTime.tm_min = dateTime.Minute;
            devTime.tm_hour = dateTime.Hour;
            devTime.tm_mday = dateTime.Day;
            // The C tm layout counts months from 0 and years from 1900. So Month 3 becomes 2, and
            // a Year of Y becomes Y - 1900. tm_yday is also 0-based, so DayOfYear 1 becomes 0.
            devTime.tm_mon = dateTime.Month - 1;
            devTime.tm_year = dateTime.Year - 1900;
            // DayOfWeek numbers Sunday as 0, which matches tm_wday's range of 0 to 6, so a plain
            // cast is enough.
            devTime.tm_wday = (int)dateTime.DayOfWeek;
            devTime.tm_yday = dateTime.DayOfYear - 1;
            // By the C convention, -1 in tm_isdst means the daylight-saving status is unknown.
            devTime.tm_isdst = -1;

            int iRet1 = -1;
            try
            {
                // devTime lives on this method's stack, so its address is valid only for the
                // length of this synchronous call.
                iRet1 = AModbusDll.ModbusDeviceSetDateTime(&devTime, null); // wait for OK response
            }
            catch (Exception excp)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetDateTime(): " + excp.Message);
            }
            // Returns true for a bTrue or bFalse result. It returns false for -1 (left after a
            // caught exception) or for any other code.
            return (int)ModbusBool.EnumType.bTrue == iRet1 || (int)ModbusBool.EnumType.bFalse == iRet1;
        }

        public override unsafe bool SetRelayAddress(int iAddress)
        {
            Debug.Write (DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayAddress()...");
            Debug.Indent();

            if (!DriverManager.GetInstance().ModbusBridgeInitialized)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayAddress(): ModbusBridge library is not initialized.");
                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayAddress() end.");
                Debug.Flush();

                return (false);
            }

            // Only addresses 1 to 254 pass: 0 and 255 are rejected, and 247 is accepted. The check
            // also ensures that the uint cast below never receives a negative value.
            if ((iAddress < 1) || (iAddress > 254))
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayAddress(): " +
                                "" + "Invalid address parameter (" + iAddress + ").");
                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayAddress() end.");
                Debug.Flush();

                return false;
            }

            int iRet1 = -1;

            try
            {
                iRet1 = AModbusDll.ModbusDeviceSetAddress((uint)iAddress, null); // wait for OK response
            }
            catch (Exception excp)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayAddress(): " +
                                    excp.Message);
            }
            // Uses the same success rule as SetDateTime. Any code other than bTrue or bFalse,
            // including the -1 kept after an exception, is logged and returns false.
            if ((int)ModbusBool.EnumType.bTrue != iRet1 && (int)ModbusBool.EnumType.bFalse != iRet1)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayAddress(): " +
                                "" + "AModbusDll::" + "ModbusDeviceSetAddress(iAddress, 0)" + " failed [" + iRet1 + "].");
                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayAddress() end.");
                Debug.Flush();

                return false;
            }
            /////////////////////////////////////////////////////////////////////////////
            Debug.Unindent();
            Debug.Write(DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayAddress() end.");
            Debug.Flush();

            return true;
        }

        /// <summary>
        /// Level 2 is the only level IsValidPasswordLevel accepts, so SetRelayPassword works only
        /// with the level reported here.
        /// </summary>
        public override bool FetchRelayPasswordLevels()
        {
            // The device has fixed password level 2:
            CurrentControlLevel = 2;
            ControlLevelsList.Add(2);

            return true;
        }


        public override bool SetRelayPasswordControl(int iLevel)
        {
            return(false); // Modbus relays have fixed access levels and do not allow this method.
        }

        /// <summary>
        /// If the bridge is not initialized, or the level is anything other than 2, it returns
        /// unknownErrorDuringChange without any bridge call. A null password is replaced by an
        /// empty string, so the buffer below is always built from a string.
        /// </summary>
        public override unsafe ChangePasswordEnum SetRelayPassword(int iLevel, string strNewPassword, bool defaultPasswordAllowed)
        {
            Debug.Write (DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayPassword()...");
            Debug.Indent();

            if (!DriverManager.GetInstance().ModbusBridgeInitialized)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayPassword(): ModbusBridge library is not initialized.");
                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayPassword() end.");
                Debug.Flush();

                return ChangePasswordEnum.unknownErrorDuringChange;
            }

            if (!IsValidPasswordLevel(iLevel))
            {
                Debug.Unindent();
                Debug.Write (DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayPassword() end.");
                Debug.Flush();

                return ChangePasswordEnum.unknownErrorDuringChange;
            }

            // Get the converted reset password and the password length:
            if (null == strNewPassword)
            {
                strNewPassword = String.Empty;
            }

            // GetSbytePassword returns an unmanaged buffer. The finally below releases it through
            // CSharpUtils.ReleaseUnmanagedUInt8Array on both the success return and the failure
            // return.
            sbyte* pNewPassword = (null == strNewPassword) ? (null) : (strNewPassword.GetSbytePassword());

            try
            {
                int iRet1 = -1;

                try
                {
                    iRet1 = AModbusDll.ModbusDeviceSetPassword(pNewPassword, null); // wait for OK response
                }
                catch (Exception excp)
                {
                    Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayPassword(): " +
                                        excp.Message);
                }
                // Any code other than bTrue or bFalse maps to unknownErrorDuringChange. The return
                // inside this try still runs the finally that frees the buffer.
                if ((int)ModbusBool.EnumType.bTrue != iRet1 && (int)ModbusBool.EnumType.bFalse != iRet1)
                {
                    /////////////////////////////////////
                    Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayPassword(): " +
                                    "" + "AModbusDll::" + "ModbusDeviceSetPassword(pNewPassword, 0)" + " failed [" + iRet1 + "].");
                    Debug.Unindent();
                    Debug.Write(DateTime.Now.ToLongTimeString());
                    Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayPassword() end.");
                    Debug.Flush();
   
                    return ChangePasswordEnum.unknownErrorDuringChange;
                }
            }
            finally
            {
                // Release the unmanaged buffers:
                CSharpUtils.ReleaseUnmanagedUInt8Array(pNewPassword);
            }
            /////////////////////////////////////////////////////////////////////////////
            Debug.Unindent();
            Debug.Write(DateTime.Now.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::Command::Modbus::AModbusCommandControl::SetRelayPassword() end.");
            Debug.Flush();

            return (ChangePasswordEnum.noError);
        }

        public override ChangePasswordEnum SetRelayPasswordForCSEd3(string username, string strNewPassword, bool passwordDisabled)
        {
            return(ChangePasswordEnum.notSupportedByRelay);
        }

        #endregion
        #region Public properties

        /// <summary>
        /// Returns a non-null collection. CreateGroupsInstance builds a new empty collection
        /// whenever the field is null, including after ReleaseResources has cleared it.
        /// </summary>
        public virtual AModbusCommandGroupsCollection Groups
        {
            get
            {
                CreateGroupsInstance();
                return m_pGroups;
            }
        } 

        public override OnlineOperations OnlineActiveFeatures
        {
            get
            {
                // A fixed set of flags, the same for every instance.
                return ( OnlineOperations.ONLINE_TIME_SYNC |
                         OnlineOperations.BREAKER_CONTROL |
                         OnlineOperations.READ_EVENT_RECORDS |
                         OnlineOperations.ONLINE_CONFIGURE |
                         OnlineOperations.WAVEFORM |
                         OnlineOperations.LED_CONTROL |
                         OnlineOperations.REMOTE_CONTROL |
                         OnlineOperations.NORMAL);
            }
        }

        public static int BreakerGroupID
        {
            get
            {
                // A constant 1, shared by all instances because the property is static.
                return 1;
            }
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Can be called repeatedly: an existing collection is kept. Groups already added therefore
        /// survive the calls from both the constructor and the Groups getter.
        /// </summary>
        void CreateGroupsInstance()
        {
            if (null != m_pGroups)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::CreateGroupsInstance(): the m_pGroups instance already exists (OK).");
                return;
            }
            m_pGroups = new AModbusCommandGroupsCollection();
            Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::CreateGroupsInstance(): the m_pGroups instance created.");
        }

        /// <summary>
        /// Accepts exactly level 2. Any other value, such as 1 or 3, is logged and returns false.
        /// </summary>
        bool IsValidPasswordLevel(int iLevel)
        {
            bool bRet = false;

            if (2 != iLevel)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::IsValidPasswordLevel(): " +
                                "" + "Invalid password level [" + iLevel + "].");
            }
            else
            {
                bRet = true;
            }

            return (bRet);
        }

        #endregion

        /// <summary>
        /// The base value is stored first, so it stays set even when the bridge rejects the id or
        /// throws. The ModbusInitModelId result is only written to the debug log, and the setter
        /// never reports a failure to the caller.
        /// </summary>
        public override int ModelID
        {
            set
            {
                // Call the base class:
                base.ModelID = value;

                // Set the relay model ID:
                Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::ModelID::set(): " +
                                "" + "AModbusCommandControl::" + "ModelID()" + " set to: [" + ModelID + "];");

                int iRet1 = -1;

                try
                {
                    iRet1 = AModbusDll.ModbusInitModelId(value);
                }
                catch (Exception excp)
                {
                    Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::ModelID::set(): " +
                                        excp.Message);
                }
                if ((int)ModbusBool.EnumType.bFalse != iRet1)
                {
                    if ((int)ModbusBool.EnumType.bTrue != iRet1)
                    {
                        Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::ModelID::set(): " +
                                        "" + "AModbusDll::" + "ModbusInitModelId(value)" + " failed [" + iRet1 + "].");
                    }

                    Debug.WriteLine("Studio::Data::Driver::Command::Modbus::AModbusCommandControl::ModelID::set(): " +
                                    "" + "ModbusInitModelId() failed: propably ModbusBridgeEnv is not inited yet.");
                }
            }
        }
    }
}
