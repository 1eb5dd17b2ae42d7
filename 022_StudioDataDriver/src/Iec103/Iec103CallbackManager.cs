using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Security;
using Studio.Infrastructure;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Security;
using System.Windows.Forms;
using Studio.MsgBox;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.Iec103
{
	/// <summary>
	/// Manages the callback resources cleanup.
	/// </summary>
	/// <remarks>
	/// The Singleton pattern class.
	/// </remarks>
	public class Iec103CallbackManager: IDisposable
	{
		/// <summary>
		/// Denotes the instance if this class.
		/// This field use by the Instance property.
		/// The Singleton design pattern.
		/// </summary>
		static Iec103CallbackManager instance = null;

		public static Iec103CallbackManager Instance
		{
			get
			{
				// The check is not locked. Two threads reading Instance for the first time at once
				// could each create an instance.
				if (instance == null)
					instance = new Iec103CallbackManager();

				return instance;
			}
		}

		/// <summary>
		/// An array that contains callback handlers wrapped into members managed objects.
		/// </summary>
		List<GCHandle> callbackGCHandles;


		/// <summary>
		/// A class constructor.
		/// </summary>
		Iec103CallbackManager()
		{
			// The handles in this list keep callback delegates alive while native code holds
			// pointers to them.
			callbackGCHandles = new List<GCHandle>();
		}

		/// <summary>
		/// Dispose method implementation, wrapper.
		/// </summary>
		/// <param name="disposing"></param>
		[HandleProcessCorruptedStateExceptions()]
		protected virtual void Dispose(bool disposing)
		{
			// Unmanaged cleanup runs only on the finalizer path; Dispose(true) releases nothing,
			// so the callback pointers stay registered after an explicit Dispose.
			if (disposing)
			{
				ReleaseManagedResources();
			}
			else
			{
				ReleaseUnmanagedResources();
			}
		}

		/// <summary>
		/// Provides an entry point for resources cleanup function.
		/// </summary>
		private void ReleaseUnmanagedResources()
		{buildUnmanagedResourcesCleanUp();}

		/// <summary>
		/// Provides an entry point for managed resources cleanup; there is nothing to release.
		/// </summary>
		private void ReleaseManagedResources()
		{}

		/// <summary>
		/// Dispose method implementation for external use.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			// After this call the finalizer never runs, so the unmanaged cleanup is skipped for an
			// instance that was disposed explicitly.
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Must be used by wrapper IEC 103 classes for releasing unmanaged resources besides setting to 0 the callback pointers. 
		/// </summary>
		private unsafe void buildUnmanagedResourcesCleanUp()
		{
			// Clean up function pointer
			AIec103FileDll.Iec103SetMessageBoxCallback_P6MSG_M_BOOTLADER(IntPtr.Zero);
			// The order matters: every callback pointer the driver holds is reset before its
			// handle is freed in the loop below.
			AIec103FileDll.Iec103SetMessageBoxCallback_P6MSG_Q_ANLAUF(IntPtr.Zero);
			AIec103FileDll.Iec103SetIndicateActiveModemConnDisconnectedCallback(IntPtr.Zero);

			// Clean up callback handlers
			for (int i = 0; i < this.callbackGCHandles.Count; i++)
			{
				GCHandle handle = this.callbackGCHandles[i];
				// Freeing a handle lets the GC collect its delegate. The three function pointers
				// are set to 0 first, so the driver can no longer call a delegate that has been
				// freed.
				handle.Free();
			}
			// The list is cleared so that a second cleanup does not free the same handles again.
			callbackGCHandles.Clear();
		}

		/// <summary>
		/// Message box callback for the P6MSG_M_BOOTLADER function.
		/// </summary>
		static int MsgBoxShow_P6MSG_M_BOOTLADER_Handler(int msgBoxButtons, int msgBoxIcon)
		{
			// Using Debug::WriteLine() instead of WriteError(), because WriteError() calls OpenLogForm().
			// Using WriteError() there can cause a deadlock.
			Debug.WriteLine("Studio::Data::Driver::Iec103::Iec103CallbackManager::MsgBoxShow_P6MSG_M_BOOTLADER_Handler(): Callback handler has been called.");

			// We need to get the active Studio Main Form to pass it to Show().
			Form form = Application.OpenForms[0];

			// This is necessary because the callback can be called from another thread.
			if (form.InvokeRequired)
			{
				// The call is re-entered on the UI thread with the same arguments. Invoke blocks
				// until the box closes, and its result is passed back to the driver.
				MsgBoxBtnsIconShowDelegate @delegate = new MsgBoxBtnsIconShowDelegate(Iec103CallbackManager.MsgBoxShow_P6MSG_M_BOOTLADER_Handler);
				object[] args = new object[2] { msgBoxButtons, msgBoxIcon };
				// The boxed DialogResult is returned as an int, so the driver gets the same value
				// whichever thread made the call.
				return (int)form.Invoke(@delegate, args);
			}

			// The driver's integer codes are cast straight to the WinForms enums, so they must
			// match the MessageBoxButtons and MessageBoxIcon values.
			return (int)StudioMessageBox.Show(form,
				LanguageResources.GetString("SR_103_ResId_3018_P6MSG_M_BOOTLADER"),
				LanguageResources.GetString("ProductName"),
				(MessageBoxButtons)msgBoxButtons, (MessageBoxIcon)msgBoxIcon);
		}

		/// <summary>
		/// Message box callback for the P6MSG_Q_ANLAUF function.
		/// </summary>
		static int MsgBoxShow_P6MSG_Q_ANLAUF_Handler(int msgBoxButtons, int msgBoxIcon)
		{
			// Using Debug::WriteLine() instead of WriteError(), because WriteError() calls OpenLogForm().
			// Using WriteError() there can cause a deadlock.
			Debug.WriteLine("Studio::Data::Driver::Iec103::Iec103CallbackManager::MsgBoxShow_P6MSG_Q_ANLAUF_Handler(): Callback handler has been called.");

			// We need to get the active Studio Main Form to pass it to Show().
			Form form = Application.OpenForms[0];

			// This is necessary because the callback can be called from another thread.
			if (form.InvokeRequired)
			{
				// The call is re-entered on the UI thread with the same arguments. Invoke blocks
				// until the box closes, and its result is passed back to the driver.
				MsgBoxBtnsIconShowDelegate @delegate = new MsgBoxBtnsIconShowDelegate(Iec103CallbackManager.MsgBoxShow_P6MSG_Q_ANLAUF_Handler);
				object[] args = new object[2] { msgBoxButtons, msgBoxIcon };
				return (int)form.Invoke(@delegate, args);
			}

			return (int)StudioMessageBox.Show(form,
				LanguageResources.GetString("SR_103_ResId_5016_P6MSG_Q_ANLAUF"),
				LanguageResources.GetString("ProductName"),
				(MessageBoxButtons)msgBoxButtons, (MessageBoxIcon)msgBoxIcon);
		}

		/// <summary>
		/// "Indicate active modem connection disconnected" callback.
		/// </summary>
		static void IndicateActiveModemConnDisconnected_Handler()
		{
			// Using Debug::WriteLine() instead of WriteError(), because WriteError() calls OpenLogForm().
			// Using WriteError() there can cause a deadlock.
			Debug.WriteLine("Studio::Data::Driver::Iec103::Iec103CallbackManager::IndicateActiveModemConnDisconnected_Handler(): Callback handler has been called.");
			// The lost-connection command runs on the thread the driver calls from; this handler
			// does no marshaling to the UI thread.
			CommandManager.GetCommand("IndicateActiveModemConnectionDisconnected").Execute();
		}

		/// <summary>
		/// "Indicate active Ethernet connection disconnected" callback.
		/// </summary>
		static void IndicateActiveEthernetConnDisconnected_Handler()
		{
			// Using Debug::WriteLine() instead of WriteError(), because WriteError() calls OpenLogForm().
			// Using WriteError() there can cause a deadlock.
			Debug.WriteLine("Studio::Data::Driver::Iec103::Iec103CallbackManager::IndicateActiveEthernetConnDisconnected_Handler(): Callback handler has been called.");
			CommandManager.GetCommand("IndicateActiveIEC103EthernetConnectionDisconnected").Execute();
		}

		/// <summary>
		/// "Indicate active serial connection disconnected" callback.
		/// </summary>
		static void IndicateActiveSerialConnDisconnected_Handler()
		{
			// Using Debug::WriteLine() instead of WriteError(), because WriteError() calls OpenLogForm().
			// Using WriteError() there can cause a deadlock.
			Debug.WriteLine("Studio::Data::Driver::Iec103::Iec103CallbackManager::IndicateActiveSerialConnDisconnected_Handler(): Callback handler has been called.");
			CommandManager.GetCommand("IndicateActiveIEC103SerialConnectionDisconnected").Execute();
		}
		
		/// <summary>
		/// GetUsernameAndPasswordCSEd3 callback.
		/// </summary>
		unsafe private static int GetUsernameAndPasswordCSEd3_Handler(
			sbyte *type, 
			sbyte *softwareVersion, 
			sbyte *fNumber,
			sbyte **passwordBuffer, 
			int maxPasswordBufferLength,
			sbyte **availableUsernames, 
			int availableUsernamesCount, 
			sbyte **selectedUsernameBuffer,
			int maxSelectedUsernameBufferLength, 
			int errorCode, 
			int errorArg,
			int authenticationMode,
			int failedLoginCnt,
			sbyte *lastLoginSuccess,
			sbyte *lastLoginFailed,
			[MarshalAs(UnmanagedType.U1)] bool configDisabled,
			[MarshalAs(UnmanagedType.U1)] bool defaultPasswordAllowed,
			int signatureKeysSupport)
		{
			DeviceAuthenticationRequestHandler.AuthenticationMode mode;
			string password = null;
			string userName = null;
			int i;
			
			// This is the default for any errorCode that the switch below does not map.
			mode = DeviceAuthenticationRequestHandler.AuthenticationMode.NoneAuthenticationMode;

			Dictionary<string, string> deviceInfo = new Dictionary<string, string>();
			// Each device string is copied at once, because the native pointers are only read
			// while this callback runs.
			deviceInfo.Add("typeValue", new string(type));
			deviceInfo.Add("softwareVersionValue", new string(softwareVersion));
			deviceInfo.Add("fNumberValue", new string(fNumber));

			// An errorCode outside 0 to 9, or 7 or 8, leaves mode at NoneAuthenticationMode.
			switch (errorCode)
			{
				case 0:
					// Encryption algorithm could not be found error
					mode = DeviceAuthenticationRequestHandler.AuthenticationMode.EncryptionAlgorithmCouldNotBeFoundErrorMode;
					break;

				case 1:
					// Username not provided error
					mode = DeviceAuthenticationRequestHandler.AuthenticationMode.UsernameNotProvidedErrorMode;
					break;

				case 2:
					// Account is not activated errror
					mode = DeviceAuthenticationRequestHandler.AuthenticationMode.AccountPasswordNotActivatedErrorMode;
					break;

				case 3:
					// Wrong username or password error
					mode = DeviceAuthenticationRequestHandler.AuthenticationMode.WrongUsernameOrPasswordErrorMode;
					break;

				case 4:
					// Account has been locked because of to many failed login attempts
					mode = DeviceAuthenticationRequestHandler.AuthenticationMode.AccountLockedErrorMode;
					break;

				case 5:
					// Account has been expired because of to long time of unchanged password
					mode = DeviceAuthenticationRequestHandler.AuthenticationMode.AccountExpiredErrorMode;
					break;

				case 6:
					// Operation Failed Occurred
					mode = DeviceAuthenticationRequestHandler.AuthenticationMode.OperationFailedErrorMode;
					break;

				case 7:
					// Factory default account deactivated using persistent but can be reactivated temporarily
					break;

				case 8:
					// Temporary factory default account already active, should not occur but prepared
					break;

				case 9:
					// Temporary account is disabled
					mode = DeviceAuthenticationRequestHandler.AuthenticationMode.TemporaryAccountIsDisabledErrorMode;
					break;
			}


			// The password always starts out empty, so the dialog never shows an earlier value.
			password = "";
			// selectedUsernameBuffer is read before the dialog runs, so it must point to a valid
			// null-terminated string even when no user is preselected.
			userName = new string(*selectedUsernameBuffer);

			List<string> availableUsernamesList = new List<string>();
			for(i = 0; i < availableUsernamesCount; i++)
			{
				// Each entry of availableUsernames must be a valid null-terminated string;
				// availableUsernamesCount of zero or less gives an empty list.
				availableUsernamesList.Add(new string(*(availableUsernames + i)));
			}

			// The credentials are copied back to the driver only when the handler returns true. On
			// cancel both native buffers are left as they were, and the driver gets Cancel.
			if (DeviceAuthenticationRequestHandler.Instance.GetUsernameAndPasswordCSEd3(mode, errorArg, errorArg, availableUsernamesList, ref userName, maxSelectedUsernameBufferLength, out password, 
				maxPasswordBufferLength, deviceInfo, authenticationMode, failedLoginCnt, new string(lastLoginSuccess), new string(lastLoginFailed), configDisabled, defaultPasswordAllowed, signatureKeysSupport) == true)
			{
				Studio.Data.Security.SecurityContext.PasswordExchangeStatus = Studio.Data.Security.SecurityContext.ExchangeStatus.Done;

				IntPtr passwordPtr = Marshal.StringToHGlobalAnsi(password);
                sbyte* pswChars = (sbyte*)passwordPtr.ToPointer();
                // strcpy_s gets a destination size one larger than maxPasswordBufferLength, so the
                // native buffer must hold that many characters plus the terminator. The HGlobal
                // copy is freed right after the copy, so the driver never keeps a pointer to it.
                Module1.strcpy_s(*passwordBuffer, (uint)(maxPasswordBufferLength + 1), pswChars);
                IntPtr passwordPtr2 = new IntPtr(pswChars);
				Marshal.FreeHGlobal(passwordPtr2);

				IntPtr usernamePtr = Marshal.StringToHGlobalAnsi(userName);
                sbyte* userChars = (sbyte*)usernamePtr.ToPointer();
                // The username is written back into the same native buffer it was read from, sized
                // maxSelectedUsernameBufferLength plus one for the terminator.
                Module1.strcpy_s(*selectedUsernameBuffer, (uint)(maxSelectedUsernameBufferLength + 1), userChars);
                IntPtr userNamePtr = new IntPtr(userChars);
				Marshal.FreeHGlobal(userNamePtr);

				return (int)DeviceAuthenticationRequestHandler.LogOnResult.Logon;
			}
			else
			{
				Studio.Data.Security.SecurityContext.PasswordExchangeStatus = Studio.Data.Security.SecurityContext.ExchangeStatus.Aborted;
				return (int)DeviceAuthenticationRequestHandler.LogOnResult.Cancel;
			}
		}

		/// <summary>
		/// Gets called when the username and password have been accepted.
		/// </summary>
		/// <param name="deviceType"></param>
		/// <param name="softwareVersion"></param>
		/// <returns></returns>
		unsafe private static int UsernameAndPasswordAccepted_Handler(sbyte *deviceType, sbyte *softwareVersion)
		{
			string deviceTypeString = new string(deviceType);
			string softwareVersionString = new string(softwareVersion);
			DeviceLogOnHandler.Instance.AddLogOnCyberSecurityBrickIntegratedIEC103Device(deviceTypeString, softwareVersionString);
			// This always reports Logon after the device has been recorded.
			return (int)DeviceAuthenticationRequestHandler.LogOnResult.Logon;
		}

	}
}
