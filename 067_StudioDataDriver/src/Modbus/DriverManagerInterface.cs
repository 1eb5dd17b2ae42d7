using System.Collections.Generic;
using System.Runtime.InteropServices;

using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Library;
using Studio.Data.Driver.File.Modbus;
using Studio.Data.Driver.Command.Modbus;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Library.Device.Command;

namespace Studio.Data.Driver.Modbus
{
	/// <summary>
	/// Provides the GBS Driver interface.
	/// </summary>
	public partial class DriverManager
	{
		/// <summary>
		/// Static lists shared by the single instance; Initialize fills the feature list and the
		/// constructor fills the protocol list.
		/// </summary>
		private static readonly List<int> mFeaturesList = new List<int>();
		private static readonly List<int> mProtocolsList = new List<int>();

		#region GBS Dll interface

		/// <summary>
		/// Returns an instance of <c>ModbusCommandControl</c> object.
		/// </summary>
		/// <returns>Returns an instance of <c>ModbusCommandControl</c> object.</returns>
		public virtual AbstractCommandControl GetCommandControl(IConnectionProxy conn)
		{
			// A new command control is built on every call and replaces the stored one, so only
			// the latest connection is kept.
			this.m_pCommandControl = new AModbusCommandControl(conn);
			return this.m_pCommandControl;
			}

		/// <summary>
		/// Returns an instance of <c>ModbusErrorListWrapper</c> object.
		/// </summary>
		/// <returns>Returns an instance of <c>ModbusErrorListWrapper</c> object.</returns>
		public virtual AErrorListWrapper GetErrorListWrapper(AErrorListWrapper.ErrorListSource eSource)
		{
			// Created once and cached; eSource is used only on the first call, and later calls
			// return the same wrapper whatever source they pass.
			if (null == this.m_pErrorListWrapper)
			{
				this.m_pErrorListWrapper = new AModbusErrorListWrapper(eSource);
			}

			return this.m_pErrorListWrapper;
		}

		/// <summary>
		/// Set "Date Format" used when formatting date in "Event Logs" files.
		/// </summary>
		public virtual string DateFormatInEventLogs
		{
			set { mDateFormatInEventLogs = value; }
		}

		/// <summary>
		/// returns supported protocols (for Modbus protocol driver will return list with one value - Modbus protocol)
		/// </summary>
		public virtual int[] ProtocolTypes
		{
			get
			{
				// A copy is returned, so callers cannot change the stored protocol list.
				return mProtocolsList.ToArray();
			}
		}

		/// <summary>
		/// returns supported features for specific protocol (for Modbus protocol driver will return list with some features)
		/// </summary>
		/// <param name="protocol">protocol id (from #ProtocolTypes)</param>
		/// <returns></returns>
		public virtual int[] GetSupportedFeatures(int protocol)
		{
			if (protocol == (int)ProtocolTypeEnum.Modbus)
			{
				// Empty until Initialize starts the bridge; any protocol other than Modbus gets
				// null instead of an empty array.
				return mFeaturesList.ToArray();
			}
			return null;
		}

		public virtual string GetProtocolName()
		{
			return GetProtocolName((int)ProtocolTypeEnum.Modbus);
		}

		public virtual string GetProtocolName(int protocol)
		{
			if (protocol == (int)ProtocolTypeEnum.Modbus)
			{
				return "Modbus";
			}
			return string.Empty;
		}

		/// <summary>
		/// Retrieves "Data Model Full Name" for Modbus device.
		/// </summary>
		/// <param name="device">device element</param>
		/// <returns>Data Model Full Name</returns>
		public virtual string GetDataModelFullName(DataDevice device)
		{
			var LDataModelExpectedName = string.Empty;
			if (null != device)
			{
				// A null device gives an empty string and not null.
				LDataModelExpectedName = AModbusFile.GetDataModelFullName(device.Type, device.Model);
			}

			return LDataModelExpectedName;
		}

		/// <summary>
		/// Retrieves "Data Model Supplier Name" for Modbus device.
		/// </summary>
		/// <param name="device">device element</param>
		/// <returns>Data Model Supplier Name</returns>
		public virtual string GetDataModelSupplierName(DataDevice device)
		{
			var LDataModelSupplierName = string.Empty;
			if (null != device)
			{
				LDataModelSupplierName = AModbusFile.GetDataModelSupplierName(device.Type, device.Model);
			}

			return LDataModelSupplierName;
		}
		#endregion

		#region Feature supported checks
		/// <summary>
		/// Returns <c>true</c> if the "File Folder" is supported.
		/// </summary>
		/// <param name="folder"><c>DataFileFolder</c> to be checked.</param>
		/// <param name="isTypeSupported"><c>true</c> If "Device Type" is supported.</param>
		/// <param name="isModelSupported"><c>true</c> If "Device Model" is supported.</param>
		/// <returns><c>true</c> if the "File Folder" is supported.</returns>
		[return:MarshalAs(UnmanagedType.U1)]
		public virtual bool IsFeatureSupported(DataFileFolder folder,
			[MarshalAs(UnmanagedType.U1)] bool isTypeSupported, [MarshalAs(UnmanagedType.U1)] bool isModelSupported)
		{
			// While the bridge state is false, no folder is reported as supported.
			if (false == m_bModbusBridgeState)
			{
				return false;
			}

			switch (folder.FolderTypeId)
			{
				case (int)FileFolderEnum.Settings:
					// Each of the four file folder types needs both the device type and the model
					// to be supported; every other folder type is unsupported.
					return (isTypeSupported & isModelSupported);
				case (int)FileFolderEnum.Readout:
					return (isTypeSupported & isModelSupported);
				case (int)FileFolderEnum.DR:
					return (isTypeSupported & isModelSupported);
				case (int)FileFolderEnum.EventLogs:
					return (isTypeSupported & isModelSupported);
				default:
					break;
			}

			return false;
		}

		/// <summary>
		/// Returns <c>true</c> if the "File" is supported.
		/// </summary>
		/// <param name="file"><c>DataFile</c> to be checked.</param>
		/// <param name="filePath">"File name + full path".</param>
		/// <returns><c>true</c> if the "File" is supported.</returns>
		[return:MarshalAs(UnmanagedType.U1)]
		public virtual bool IsFileSupported(DataFile file, string filePath)
		{
			return true;
		}

		/// <summary>
		/// Obtain supported extensions for specific device and type
		/// </summary>
		/// <param name="device">device element</param>
		/// <param name="type">file (folder) type</param>
		/// <returns></returns>
		public virtual string[] GetSpecificExtensions(DataDevice device, FileFolderEnum type)
		{
			return null;
		}

		/// <summary>
		/// Retrieves expected "Data Model Name" for Modbus device.
		/// Exists since it is in the interface; returns an empty string.
		/// </summary>
		/// <param name="devicename"><c>device name</c> to be checked.</param>
		/// <returns>The expected file name.</returns>
		public virtual string GetExpectedDataModelFilename(string devicename)
		{
			return string.Empty;
		}
		#endregion
	}
}
