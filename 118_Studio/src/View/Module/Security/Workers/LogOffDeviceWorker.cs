using System;
using System.Collections.Generic;
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration;
using Studio.Security;

namespace Studio.View.Module.Security.Workers
{

	/// <summary>
	/// This class is responsible for log off devices
	/// </summary>
	public class LogOffDeviceWorker : BackgroundOperationWithErrorList
	{
		/// <summary>
		/// Starts true and becomes false if any single device fails or an exception escapes, so one
		/// failure marks the whole run as failed.
		/// </summary>
		private bool mFinalResult = true;

	
    	// Driver manager instance.
		private IDeviceConnectionManager mDeviceConnectionManager;

		// Reference to log off.
		private IDeviceProxy[] mDeviceProxy;

    	/// <summary>
    	/// Gets the device proxy to be shown in communication toolbox.
    	/// </summary>
        public DataDeviceInfo[] DeviceInfoList
        {
            get
            {
                // Returns a copy, so callers cannot change the worker's internal list.
                return mDeviceInfoList.ToArray();
            }
        }
		
		private readonly List<DataDeviceInfo> mDeviceInfoList = new List<DataDeviceInfo>();

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="deviceConnectionManager"></param>
		/// <param name="deviceProxy"></param>
		/// <param name="dataFacade"></param>
		public LogOffDeviceWorker(IDeviceConnectionManager deviceConnectionManager, IDeviceProxy[] deviceProxy, IDataFacade dataFacade)
			: base(dataFacade)
		{
			mDeviceConnectionManager = deviceConnectionManager;
			mDeviceProxy = deviceProxy;
			StatusSuccessId = "TheDeviceHasBeenLoggedOff";
		}


		/// <summary>
		/// Do the work of log off. This operation is asynchronous
		/// </summary>
		/// <param name="e"></param>
		protected override void OnDoWork(DoWorkEventArgs e)
		{
			try
			{
				// Do nothing if no device.
				if (mDeviceProxy == null || mDeviceConnectionManager == null)
				{
					return;
				}

				// Log off devices.
				LogOffDevices();


			}
			catch (Exception)
			{
				// The exception is swallowed; only the failed result is kept.
				mFinalResult = false;
			}
			finally
			{
				// Succeeded must be set before the base call, which runs in finally so the result
				// is reported even after an early return or an exception.
				Succeeded = mFinalResult;
				base.OnDoWork(e);

				// Runs after the log off, on every path, so each connection that is still open can
				// be offered for hang-up.
				ShowToolboxToHangUpConnection();
			}
		}


		/// <summary>
		/// Asks for each device's connection whether it is to be hung up, because after the log off we know if a connection is still open.
		/// </summary>
		private void ShowToolboxToHangUpConnection()
		{
			if (mDeviceProxy == null)
			{
				return;
			}

			for (int i = 0; i < mDeviceProxy.Length; i++)
			{
        	    // Each device proxy and its TypedData must be non-null here; the array itself is
        	    // checked above.
        	    var ied = mDeviceProxy[i].TypedData;
        	    DataDevicePort port = ied.DefaultPort;
        	    IConnectionProxy connectionProxy = null;
        	    if (port != null)
			    {
        	        connectionProxy = DataFacade.Proxies[port.DefaultConnection] as IConnectionProxy;
			    }
				// May be null (no connection for instance)
        	    if (connectionProxy != null)
				{
                    RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk(connectionProxy);
				}
			}

		}


		/// <summary>
		/// Loop over the device given and logs off them.
		/// </summary>
		private void LogOffDevices()
		{
			// Get dependant connections and log off them.
			for (int deviceCount = 0; deviceCount < mDeviceProxy.Length; deviceCount++)
			{
				LogOffDevice(mDeviceProxy[deviceCount]);
				// Integer percentage; with 3 devices this reports 33, 66 and 100.
				ReportProgress((deviceCount + 1) * 100 / mDeviceProxy.Length);
			}
		}


		/// <summary>
		/// Logs off unique device.
		/// </summary>
		/// <param name="deviceProxy"></param>
		private void LogOffDevice(IDeviceProxy deviceProxy)
		{
			// Log off device.
			String message = String.Format(LanguageResources.GetString("LoggingOffDevice"), deviceProxy.Name);
			ChangeMessage(message);

			IConnectionProxy connectionProxy = null;
			var ied = deviceProxy.TypedData;
			var port = ied.DefaultPort;
			if (port != null)
			{
				connectionProxy = DataFacade.Proxies[port.DefaultConnection] as IConnectionProxy;
			}
			// May be null (no connection for instance)
			if (connectionProxy != null)
			{
				// The error list is cleared before the log off, so only errors raised by this log
				// off are collected afterwards.
				InitErrorListWrapper(connectionProxy, AErrorListWrapper.ErrorListSource.ErrorListFromBridge);
				if (ErrorListWrapper != null)
				{
					ErrorListWrapper.InitErrorList();
					ErrorListWrapper.Errors.Clear();
				}
			}

			Boolean isLogOffGood = mDeviceConnectionManager.LogOffDevice(deviceProxy);
			if (!isLogOffGood)
			{
				mFinalResult = false;
			}

			List<String> errorFromDriver = new List<string>();

			IDriverManager driver = connectionProxy != null ? DataFacade.Drivers.GetManager(connectionProxy.Data) : null;
			// Driver status messages are collected only when the log off failed and a driver
			// exists for the connection.
			if (driver != null && !isLogOffGood)
			{
				errorFromDriver.AddRange(Toolbox.GetConnectionStatusMessages(connectionProxy, driver, isLogOffGood));
				ChangeMessages(errorFromDriver.ToArray());


			}


			if (ErrorListWrapper != null)
			{
				ErrorListWrapper.FillErrorList();
				errorFromDriver.AddRange(ErrorListWrapper.Errors.ToArray());
				// Reset so that a device without a connection does not reuse the previous device's
				// error wrapper.
				ErrorListWrapper = null;
			}

			String strMessage;
			if (!isLogOffGood)
			{
				strMessage = String.Format(LanguageResources.GetString("LoggingOffFailed"), deviceProxy.Name);
			}
			else
			{
				strMessage = String.Format(LanguageResources.GetString("LoggingOffSuccessed"), deviceProxy.Name) + ".";
			}

			ChangeMessage(strMessage);
			// Every device gets an entry, whether it succeeded or failed, with its collected
			// errors.
			mDeviceInfoList.Add(new DataDeviceInfo(deviceProxy, errorFromDriver.ToArray()));
		}
	}
}
