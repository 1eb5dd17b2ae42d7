/*
 * Switches the active setting bank of an IEC 103 relay through the IEC 61850 bridge. Execute loads
 * the facade and bridge assemblies from the folder of the running assembly, fills connection
 * parameters from the Ethernet or serial connection captured at construction, and calls
 * SwitchActiveBank. That call gets two callbacks. LoginUser asks for credentials through the
 * authentication handler and records whether the exchange finished, and
 * UsernameAndPasswordAccepted registers the logged-on device. A zero result from the bridge is
 * reported as success.
 */
using System;
using System.Reflection;
using System.Collections.Generic;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Command;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration.Connection;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using Studio.Data.Driver.Iec103;
using System.Diagnostics;
using System.IO;
using Studio.Data.Security;
using System.Windows.Forms;
using Studio.Data.Model;
using Studio.Iec61850Bridge.Interface;
using Studio.Globalization;
using Melrovex.Globalization;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.Command.Iec103
{
    public class AIec103DeviceCommandScl : ADeviceCommandScl
    {
        private const int sleepTime = 2000;
        private const int totalTimeout = 120000;
        /// <summary>
        /// The file names are relative, so Execute resolves them against the folder of the
        /// executing assembly. The two type names are matched by full name inside those assemblies.
        /// </summary>
        private const string FacadeDllName = "Studio.Data.Facade.dll";
        private const string Iec61850BridgeDllName = "Studio.Iec61850Bridge.dll";
        private const string IConnectionParametersName = "Studio.Data.Model.IConnectionParameters";
        private const string CommonsName = "Studio.Iec61850Bridge.Commons";
        /// <summary>
        /// Captured once from the connection data. Execute tries Ethernet first, then serial, and
        /// fails when both are null.
        /// </summary>
        private DataEthernetConnection dataEthernetConnection;
        private DataSerialConnection dataSerialConnection;

        public AIec103DeviceCommandScl(AIec103CommandControl pParent, string strName, IConnectionProxy pConnection)
            : base(pParent, strName, pConnection)
        {
            // If reading the connection data throws, for example because pConnection is not an
            // IElementProxy, the object disposes itself and the exception still propagates.
            bool success = false;
            try
            {
                this.dataEthernetConnection = ((IElementProxy)pConnection).Data as DataEthernetConnection;
                this.dataSerialConnection = ((IElementProxy)pConnection).Data as DataSerialConnection;
                success = true;
            }
            finally
            {
                if (!success)
                    this.Dispose(true);
            }            
        }

        private void OnDestroy()
        {
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool bIsFromUserProgram)
        {
            // Only the explicit path runs OnDestroy; finalization goes straight to the base.
            if (bIsFromUserProgram)
            {
                try
                {
                    this.OnDestroy();
                }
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
        /// <summary>
        /// iCommand is not read, so every call attempts a bank switch. It returns false after a
        /// debug message when either DLL is missing, a required object cannot be created, or the
        /// connection is neither Ethernet nor serial.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override unsafe bool Execute(int iCommand)
        {
            string facadeDllPath = FacadeDllName;
            if (Path.IsPathRooted(facadeDllPath) == false)
                facadeDllPath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), facadeDllPath);
            if (System.IO.File.Exists(facadeDllPath) == false)
            {
                Debug.WriteLine(string.Format("AIec103DeviceCommandScl::Execute(): Could not find {0}", facadeDllPath));
                return false;
            }
            Debug.WriteLine(string.Format("AIec103DeviceCommandScl::Execute(): Loading dll: {0}", facadeDllPath));
            Assembly assemblyFacadeDll = Assembly.LoadFrom(facadeDllPath);
            IConnectionParameters connectionParameters = null;

            // Uses the first type that implements IConnectionParameters and yields a non-null
            // instance. Activator needs a public parameterless constructor and throws without one.
            for (int i = 0; i < assemblyFacadeDll.GetTypes().Length; i++)
            {
                Type type = assemblyFacadeDll.GetTypes()[i];
                if (type.GetInterface(IConnectionParametersName) != null)
                {
                    connectionParameters = (IConnectionParameters)Activator.CreateInstance(type);
                    if (connectionParameters != null)
                        break;
                }
            }

            if (connectionParameters == null)
            {
                Debug.WriteLine("AIec103DeviceCommandScl::Execute(): Cannot create connection parameters object!");
                return false;
            }

            string iec61850BridgeDllPath = Iec61850BridgeDllName;
            if (Path.IsPathRooted(iec61850BridgeDllPath) == false)
                iec61850BridgeDllPath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), iec61850BridgeDllPath);
            if (System.IO.File.Exists(iec61850BridgeDllPath) == false)
            {
                Debug.WriteLine(string.Format("AIec103DeviceCommandScl::Execute(): Could not find {0}", iec61850BridgeDllPath));
                return false;
            }
            Debug.WriteLine(string.Format("AIec103DeviceCommandScl::Execute(): Loading dll: {0}", iec61850BridgeDllPath));
            Assembly assemblyIec61850BridgeDll = Assembly.LoadFrom(iec61850BridgeDllPath);
            // The Commons type is found by its full name, created with its parameterless
            // constructor and used only through ICommons.
            ICommons commons = (ICommons)Activator.CreateInstance(assemblyIec61850BridgeDll.GetType(CommonsName));
            if (commons == null)
            {
                Debug.WriteLine("AIec103DeviceCommandScl::Execute(): Cannot create Commons class object!");
                return false;
            }

            // Stays IntPtr.Zero for serial links and for Ethernet links opened without secure
            // communication.
            IntPtr secureHandlePtr = IntPtr.Zero;

            if (this.dataEthernetConnection != null)
            {
                this.dataEthernetConnection.CopyToConnectionParameters(connectionParameters);
                // If the last port was opened with secure communication, the handle of the
                // existing tunnel is passed to the bridge.
                if (AIec103FileDll.Iec103CheckIfLastPortOpenedUsingSecureComm() == true)
                {
                    IntPtr intPtr = new IntPtr(AIec103FileDll.Iec103GetConnectionTunnelHandle());
                    secureHandlePtr = intPtr;
                }
            }
            else if (this.dataSerialConnection != null)
            {
                this.dataSerialConnection.CopyToConnectionParameters(connectionParameters);
            }
            else
            {
                Debug.WriteLine("AIec103DeviceCommandScl::Execute(): Unsupported connection type!");
                return false;
            }

            // LoginUser and UsernameAndPasswordAccepted are handed to the bridge as callbacks. Any
            // nonzero result counts as failure.
            int result = commons.SwitchActiveBank(connectionParameters, secureHandlePtr, this.LoginUser, this.UsernameAndPasswordAccepted);            
            return result == 0;
        }

        /// <summary>
        /// Maps the device error code to an authentication mode and shows the credential request
        /// with the device's type, software version and F number. It returns 0 with status Done
        /// when credentials are supplied, or 1 with status Aborted otherwise. Code 6, codes 7 and
        /// 8, and any value below 0 or above 9 keep the default cbinvalidError.
        /// </summary>
        private int LoginUser(string type, string softwareVersion, string fNumber, string[] availableUsernames,
            ref string username, int usernameMaxLength, ref string password, int passwordMaxLength,
            int errorCode, int errorArg, int authenticationMode, int failedLoginCnt, string lastSuccessfulLogin, string lastFailedLogin,
            bool configDisabled, bool defaultPasswordAllowed, int signatureKeysSupport)
        {
            DeviceAuthenticationRequestHandler.AuthenticationMode mode = DeviceAuthenticationRequestHandler.AuthenticationMode.cbinvalidError;
            // Device description passed to the authentication handler under these keys.
            Dictionary<string, string> deviceInfo = new Dictionary<string, string>();
            deviceInfo.Add("typeValue", type);
            deviceInfo.Add("softwareVersionValue", softwareVersion);
            deviceInfo.Add("fNumberValue", fNumber);
            switch (errorCode)
            {
                case 0:
                    mode = DeviceAuthenticationRequestHandler.AuthenticationMode.cbnoError;
                    break;
                case 1:
                    mode = DeviceAuthenticationRequestHandler.AuthenticationMode.cbinvalidUsername;
                    break;
                case 2:
                    mode = DeviceAuthenticationRequestHandler.AuthenticationMode.cbinvalidPassword;
                    break;
                case 3:
                    mode = DeviceAuthenticationRequestHandler.AuthenticationMode.cbuserLocked;
                    break;
                case 4:
                    mode = DeviceAuthenticationRequestHandler.AuthenticationMode.cbpasswordExpired;
                    break;
                case 5:
                    mode = DeviceAuthenticationRequestHandler.AuthenticationMode.cbdefaultPassword;
                    break;
                case 6:
                    mode = DeviceAuthenticationRequestHandler.AuthenticationMode.cbinvalidError;
                    break;
                case 9:
                    mode = DeviceAuthenticationRequestHandler.AuthenticationMode.cbtunnelClosed;
                    break;
            }

            // The entered username and password are written back through the caller's references,
            // limited by the given maximum lengths.
            if (DeviceAuthenticationRequestHandler.Instance.GetUsernameAndPasswordCSEd3(mode,
                errorArg, errorArg, new List<string>(availableUsernames), ref username, usernameMaxLength, out password,
                passwordMaxLength, deviceInfo, authenticationMode, failedLoginCnt, lastSuccessfulLogin, lastFailedLogin,
                configDisabled, defaultPasswordAllowed, signatureKeysSupport) == false)
            {
                // PasswordExchangeStatus is a static SecurityContext member; it records whether
                // this exchange was aborted or completed.
                SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.Aborted;
                return 1;
            }
            SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.Done;
            return 0;
        }

        /// <summary>
        /// Registers the device as logged on with its type and software version, then returns 0 to
        /// the bridge in every case.
        /// </summary>
        private int UsernameAndPasswordAccepted(string deviceType, string softwareVersion)
        {
            DeviceLogOnHandler.Instance.AddLogOnCyberSecurityBrickIntegratedIEC103Device(deviceType, softwareVersion);
            return 0; 
        }
    }
}
