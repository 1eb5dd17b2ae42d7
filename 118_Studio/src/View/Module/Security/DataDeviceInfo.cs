using System;
using System.Collections.Generic;

using Studio.Data.Library.Device;

namespace Studio.View.Module.Security
{
	/// <summary>
	/// Contains information about device, such as its <see cref="DeviceState"/> and <see cref="Errors"/>
	/// </summary>
	public class DataDeviceInfo
	{
		/// <summary>
		/// Possible states of the device
		/// </summary>
		public enum DeviceStateEnum
		{
			/// <summary>
			/// Logged on state without errors
			/// </summary>
			LoggedOn,
			/// <summary>
			/// Disconnected state (end of session)
			/// </summary>
			LoggedOff,
			/// <summary>
			/// State where an error has occurred
			/// </summary>
			Error,
		}
		private IDeviceProxy mDeviceProxy;
		private List<String> mErrors;

		/// <summary>
		/// Get the <see cref="DeviceStateEnum">state of the device</see>
		/// </summary>
		public DeviceStateEnum DeviceState
		{
			get
			{
				// Errors only count while the device is logged on; a logged-off device reports
				// LoggedOff even when errors were collected.
				if (mDeviceProxy.IsLogOn && mErrors != null && mErrors.Count > 0)
				{
					return DeviceStateEnum.Error;
				}
				else if (!mDeviceProxy.IsLogOn)
				{
					return DeviceStateEnum.LoggedOff;
				}
				else
				{
					return DeviceStateEnum.LoggedOn;
				}
			}
		}
		/// <summary>
		/// Gets the Proxy device
		/// </summary>
		public IDeviceProxy DeviceProxy
		{
			get
			{
				return mDeviceProxy;
			}
		}
		/// <summary>
		/// Gets the list of messages output
		/// </summary>
		public List<String> Errors
		{
			get
			{
				return mErrors;
			}
		}

		/// <summary>
		/// Builds a <see cref="DataDeviceInfo"/> using <paramref name="deviceProxy"/> as device proxy
		/// </summary>
		/// <param name="deviceProxy"></param>
		public DataDeviceInfo(IDeviceProxy deviceProxy)
		{
			mDeviceProxy = deviceProxy;
		}
		/// <summary>
		/// Builds a <see cref="DataDeviceInfo"/> using <paramref name="deviceProxy"/> as device proxy and adds <paramref name="errors"/> to <see cref="Errors"/>
		/// </summary>
		/// <param name="deviceProxy"></param>
		/// <param name="errors"></param>
		public DataDeviceInfo(IDeviceProxy deviceProxy, string[] errors)
			: this(deviceProxy)
		{
			// Only this constructor creates the error list; with the other one Errors stays null.
			mErrors = new List<string>();
			// A null errors array makes AddRange throw.
			mErrors.AddRange(errors);
		}
	}
}
