using Melrovex.Globalization;
using Studio.Data.Facade.DevicesList.Builders.Xls;
using Studio.Data.Facade.DevicesList.Data;
using Studio.Data.Facade.DevicesList.Data.Xls;
using Studio.Data.Facade.DevicesList.Data.Xls.Range;
using Studio.Data.Facade.DevicesList.Source.Text;
using Studio.Data.Facade.DevicesList.Utilities;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Syncfusion.XlsIO;
using System.Collections.Generic;

namespace Studio.Data.Facade.DevicesList.Builders.Xls.Export
{
	using DeviceInfo = Studio.Data.Facade.DevicesList.Utilities.DeviceInfo;

	/// <summary>
	/// Represents builder for XLS-representation of the devices list.
	/// </summary>
	public class XlsDevicesListBuilder : Builders.Xls.Xls
    {
		#region Fields

		private StorageProxy storageProxy = null;
		private string xlsFilePath = string.Empty;
		private OperationStatus operationStatus = null;

		#endregion Fields

		#region Constructors

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="storageProxyIn">The proxy of project storage.</param>
		/// <param name="xlsFilePathIn">Path to XLS with a workbook.</param>
		/// <param name="OperationStatusOut">OperationStatus object for showing progress.</param>
		public XlsDevicesListBuilder(StorageProxy storageProxyIn, string xlsFilePathIn, OperationStatus OperationStatusOut)
		{
			storageProxy = storageProxyIn;
			xlsFilePath = xlsFilePathIn;
			operationStatus = OperationStatusOut;
		}
		#endregion Constructors

		#region Overriden methods

		/// <summary>
		/// Creates XLS-representation of the device list.
		/// </summary>
		/// <returns>Complete XLS-representation of the device list.</returns>
		public override ExComponent Build()
		{
			// The workbook is created with one worksheet, which is the only sheet filled below.
			Workbook xlsWorkbook = new Workbook(1, xlsFilePath, operationStatus);
			IWorksheet iXlsWorksheet = xlsWorkbook.XlsWorksheets[0];

			List<string> listOfColumns = new List<string>()
			{
				LanguageResources.GetString("Name"),
				LanguageResources.GetString("Location"),
				LanguageResources.GetString("Type"),
				LanguageResources.GetString("DeviceModel"),
				string.Format("{0} / {1}", LanguageResources.GetString("SoftwareVersion"), LanguageResources.GetString("SoftwareReference")),
				string.Format("{0} / {1}", LanguageResources.GetString("SerialNumber"), LanguageResources.GetString("FNumber"))
			};

			// Row indexes are 1-based; row 1 holds the header and device rows start at 2.
			int rowIdx = 1;
			int colsCount = listOfColumns.Count;

			// The header range spans exactly as many columns as there are headings, and each
			// device row uses the same width.
			IRange headerRow = iXlsWorksheet.Range[rowIdx, 1, rowIdx, colsCount];
			headerRow.CellStyle.Font.Bold = true;
			rowIdx++;
			TextRow headerTextRow = new TextRow(headerRow, new SimpleText(listOfColumns));

			string nameWorksheet = "Exported devices list";
			// The decorator gets the heading count so auto-fit covers every written column.
			Data.Xls.Worksheet worksheet = new Data.Xls.Worksheet(iXlsWorksheet, nameWorksheet, new WorksheetSimpleDecorator(listOfColumns.Count));
			xlsWorkbook.AddChild(worksheet);

			worksheet.AddChild(headerTextRow);

			foreach (var deviceRaw in storageProxy.Data.GetAllChildrenByType<DataDevice>())
			{
				DeviceInfo deviceInfo = null;

				// The protocol decides which DeviceInfo subtype formats the row; IEC103 is further
				// split on IsS30Device.
				switch ((ProtocolTypeEnum)deviceRaw.ProtocolType)
				{
					case ProtocolTypeEnum.Courier:
						deviceInfo = new CourierDeviceInfo(deviceRaw);
						break;

					case ProtocolTypeEnum.IEC103:
						if (deviceRaw.IsS30Device)
						{
							deviceInfo = new IEC103S30DeviceInfo(deviceRaw);
						}
						else
						{
							deviceInfo = new IEC103DeviceInfo(deviceRaw);
						}
						break;

					case ProtocolTypeEnum.ModBus:
						deviceInfo = new ModbusDeviceInfo(deviceRaw);
						break;

					// Devices without an IED and IEC 61850 devices share the third-party layout.
					case ProtocolTypeEnum.WithoutIED:
					case ProtocolTypeEnum.Iec61850:
						deviceInfo = new ThirdPartyDeviceInfo(deviceRaw);
						break;

					// An unknown protocol stops the whole export instead of skipping the device,
					// so deviceInfo stays null and is never written.
					default:
						operationStatus.Break();
						break;
				}

				// Checked after each device so a break from the default branch or from elsewhere
				// ends the loop before another row is written.
				if (!operationStatus.CanContinue) { break; }

				WriteDeviceInfo(iXlsWorksheet, worksheet, ref rowIdx, colsCount, deviceInfo);
			}

			// A stopped export returns null rather than a partly filled workbook, so callers must
			// handle null.
			if (!operationStatus.CanContinue) { return null; }
			return xlsWorkbook;
		}
		#endregion Overriden methods

		#region Private methods

		/// <summary>
		/// Writes device info to the content of the XLS cell.
		/// </summary>
		/// <param name="iXlsWorksheet">Native <see cref="IWorksheet"/> instance.</param>
		/// <param name="worksheet">Studio XLS-builder instance.</param>
		/// <param name="rowIdx">Index for Row to which the device info will be written.</param>
		/// <param name="colsCount">Count of columns for filling.</param>
		/// <param name="deviceInfo">Data to write.</param>
		private void WriteDeviceInfo(IWorksheet iXlsWorksheet, Data.Xls.Worksheet worksheet, ref int rowIdx, int colsCount, DeviceInfo deviceInfo)
		{
			// Builds the range for the current row, then advances rowIdx by one so the caller's
			// next device lands on the following row.
			IRange iXlsRange = iXlsWorksheet.Range[rowIdx, 1, rowIdx, colsCount];
			rowIdx++;
			DeviceInfoText deviceInfoText = new DeviceInfoText(deviceInfo);
			TextRow textRow = new TextRow(iXlsRange, deviceInfoText);
			worksheet.AddChild(textRow);
		}
		#endregion Private methods
	}
}
