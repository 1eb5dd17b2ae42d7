/*
 * Gives smart setup operations on data-model XML files and QR codes. Reading model files for a
 * device, and saving a QR image, run as SmartSetupTask work queued on the device with its events
 * wired to the device's handlers. The reading call blocks for the result. Scanning checks for a
 * scanner, runs an external scan and logs the outcome. Decoding takes a scanned image, file or
 * bitmap through ZXing, and retries with increasing Gaussian blur when the first attempt fails.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using VelraBex.Common.Common;
using VelraBex.Common.Common.Utils;
using VelraBex.Common.DataTypes;
using VelraBex.Infrastructure.Enums;
using System.Drawing;
using System.IO;
using System.Xml.Serialization;
using DataModel;
using DataModel.SmartSetup;
using DataModel.SmartSetup.QRCode;
using VelraBex.Common;
using VelraBex.Infrastructure;
using RelayCom.VepsetStack;
using ZXing;
using Device = RelayCom.VepsetStack.Device;

namespace VelraBex.Services.Domain
{
	public class SmartSetupService
	{
		private readonly ScannerManager scannerManager = new ScannerManager();

		public IEnumerable<RootFileSmartSetupDataModel> ReadDataModelFiles(Device device, string deviceFamily, string deviceName, 
			IEnumerable<string> orderCodes, IEnumerable<string> firmwareVersions, bool translationsValid)
		{
			SmartSetupTask smartSetupTask = new SmartSetupTask(device);
			smartSetupTask.OnTaskOver += device.DeviceTask_OnTaskOver;
			smartSetupTask.OnTaskMessageAdd += device.DeviceTask_OnTaskMessageAdd;

			// The Task is created unstarted and bound to the setup task's cancellation token.
			// ReadDataModelConfigFile is passed in as the per-file reader.
			Task<IEnumerable<RootFileSmartSetupDataModel>> task = new Task<IEnumerable<RootFileSmartSetupDataModel>>(
				() => smartSetupTask.ReadModelFiles(deviceFamily, deviceName, orderCodes, firmwareVersions, ReadDataModelConfigFile, translationsValid),
					smartSetupTask.GetCancellationToken());
			smartSetupTask.SetThreadObject(task);
			device.AddTask(smartSetupTask, TaskAddingMode.LastTaskImportance);

			// Blocks the caller until the queued task finishes; Wait throws an AggregateException
			// if the task faults or is cancelled.
			task.Wait();
			return task.Result;
		}

		/// <summary>
		/// A missing directory gives an empty list. Files that fail to deserialize are kept in the
		/// list as InvalidDataModel entries, not skipped.
		/// </summary>
		public IEnumerable<RootFileSmartSetupDataModel> ReadAllModelFiles()
		{
			var returnValue = new List<RootFileSmartSetupDataModel>();
			string directoryPath = SmartSetupConsts.SmartSetupDirectoryPath;
			if (!Directory.Exists(directoryPath))
			{
				return returnValue;
			}

			string[] files = Directory.GetFiles(directoryPath, "*.xml");

			foreach (string modelFilePath in files)
			{
				returnValue.Add(ReadDataModelConfigFile(modelFilePath));
			}

			return returnValue;
		}

		public RootFileSmartSetupDataModel ReadDataModelConfigFile(string path)
		{
			XmlSerializer deserializer = new XmlSerializer(typeof(RootFileSmartSetupDataModel));
			using (TextReader reader = new StreamReader(path))
			{
				try
				{
					// XmlSerializer reports malformed or mismatched XML as
					// InvalidOperationException, mapped below. An unreadable path throws from
					// StreamReader before the try.
					return (RootFileSmartSetupDataModel)deserializer.Deserialize(reader);
				}
				catch (InvalidOperationException)
				{
					return RootFileSmartSetupDataModel.InvalidDataModel;
				}
			}
		}

		public bool HasAnyScannerDevices()
		{
			return scannerManager.GetSystemScanners().Any();
		}

		/// <summary>
		/// Returns DeviceNotFound without running anything when no system scanner is present. The
		/// runner is disposed after the scan result is logged and copied into a new ScanResult.
		/// </summary>
		public async Task<ScanResult> ScanQrImage(bool saveToFile, CancellationToken token)
		{
			if (!HasAnyScannerDevices())
			{
				return ScanResult.DeviceNotFound;
			}

			var logsPath = EPLogger.Current.GetLogFolder();
			using (ScannerExternalCodeRunner processRunner = new ScannerExternalCodeRunner(saveToFile, logsPath))
			{
				var result = await processRunner.RunScanning(token);

				EPLogger.Current.Info(LogPrefix.Empty, $"{nameof(SmartSetupService)}.{nameof(ScanQrImage)} Scanning exited with {result.ResultCode}" +
															 $"\t Save scan: {saveToFile}" +
															 $"\t Saving path: {logsPath}" +
															 $"\tMessage: {(result.Message ?? "empty")}" +
															 $"\t IsValid: {result.IsValid}" +
															 $"\t ImageStream: {result.ScannedImage?.Length}");
				return new ScanResult(result.ScannedImage, result.ResultCode);
			}
		}

		public QRCodeReadResult DecodeScannedImage(ScanResult scanResult)
		{
			using (var stream = new MemoryStream(scanResult.ScannedImage))
			{
				// An empty image buffer is reported as InvalidCode. Bytes that are not an image
				// make the Bitmap constructor throw ArgumentException, reported as InvalidFile.
				if (stream.Length == 0)
				{
					return QRCodeReadResult.InvalidCode;
				}
				try
				{
					using (var image = new Bitmap(stream))
					{
						return DecodeQrCode(image, true);
					}
				}
				catch (ArgumentException)
				{
					return QRCodeReadResult.InvalidFile;
				}
			}
		}

		public void SaveQrCodeImage(Device device, string fileName, Bitmap image)
		{
			SmartSetupTask smartSetupTask = new SmartSetupTask(device);
			smartSetupTask.OnTaskOver += device.DeviceTask_OnTaskOver;
			smartSetupTask.OnTaskMessageAdd += device.DeviceTask_OnTaskMessageAdd;

			// The save is only queued here; the method returns without waiting for it to run.
			Task task = new Task(() => smartSetupTask.SaveQrcodeImageFile(fileName, image), smartSetupTask.GetCancellationToken());

			smartSetupTask.SetThreadObject(task);
			device.AddTask(smartSetupTask, TaskAddingMode.LastTaskImportance);
		}

		public QRCodeReadResult DecodeQrCode(Bitmap image, bool modifyImageIfNotRecognized)
		{
			// Limits decoding to QR codes. It tries harder, rotated and inverted images before
			// giving up.
			var reader = new BarcodeReader
			{
				Options = new ZXing.Common.DecodingOptions
				{
					PossibleFormats = new List<BarcodeFormat> { BarcodeFormat.QR_CODE },
					TryHarder = true
				},
				AutoRotate = true,
				TryInverted = true
			};
			
			var result = reader.Decode(image);
			if (result != null)
			{
				return new QRCodeReadResult(result.Text);
			}

			// Only when allowed is the image retried with blur; otherwise an undecoded image is
			// InvalidCode.
			return modifyImageIfNotRecognized ? DecodeModifiedImage(image, reader) : QRCodeReadResult.InvalidCode;
		}

		private QRCodeReadResult DecodeModifiedImage(Bitmap image, BarcodeReader reader)
		{
			var gaussianBlur = new GaussianBlur(image);
			// Tries blur levels 1 through 5 in order and stops at the first that decodes, so there
			// are at most five extra attempts.
			for (var i = 1; i <= 5; i++)
			{
				var result = reader.Decode(gaussianBlur.Process(i));

				if (result != null)
				{
					return new QRCodeReadResult(result.Text);
				}
			}
			return QRCodeReadResult.InvalidCode;
		}

		public QRCodeReadResult DecodeQrCode(string fileName)
		{
			// A null, empty or nonexistent path is InvalidFile, as is a file that Bitmap cannot
			// load.
			if (string.IsNullOrEmpty(fileName) || !File.Exists(fileName))
			{
				return QRCodeReadResult.InvalidFile;
			}

			try
			{
				using (Bitmap img = new Bitmap(fileName))
				{
					return DecodeQrCode(img, true);
				}
			}
			catch (ArgumentException)
			{
				return QRCodeReadResult.InvalidFile;
			}
		}
	}
}
