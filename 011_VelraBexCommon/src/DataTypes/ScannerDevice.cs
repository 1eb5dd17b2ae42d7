/*
 * Wraps one WIA device. Scan connects to it, pulls its first item as a JPEG and returns the bytes
 * in a ScanResult, optionally also writing the image under a ScannedImages folder. Failures come
 * back as a result instead of being thrown: COM errors by their error code, anything else by its
 * message.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using WIA;

namespace VelraBex.Common.DataTypes
{
    public class ScannerDevice
    {
        private readonly DeviceInfo deviceInfo;

        private const string DirectoryName = "ScannedImages";
        private const string ScannedImage = "ScanImage";

        public ScannerDevice(DeviceInfo deviceInfo)
        {
            this.deviceInfo = deviceInfo;
        }

        public string Name { get; set; }

        public string Type { get; set; }

        public string ProtocolVersion { get; set; }

        public ScanResult Scan(bool saveToFile, string pathToSave)
        {
            try
            {
                var device = deviceInfo.Connect();

                // WIA item collections start at index 1, so this is the device's first item.
                var link = device.Items[1];

                ImageFile image = (ImageFile)link.Transfer(FormatID.wiaFormatJPEG);


                byte[] scanAsBytes = (byte[])image.FileData.BinaryData;
                
                // Saving runs before the result is built, so a failed save ends in the exception
                // branch and the scanned bytes are dropped.
                if (saveToFile)
                {
                    SaveScanToFile(image, pathToSave);
                }

                return new ScanResult(scanAsBytes);

            }
            catch (COMException ex)
            {
                return new ScanResult(ex.ErrorCode);
            }
            catch (Exception exception)
            {
                return new ScanResult(exception);
            }
        }

        private static void SaveScanToFile(ImageFile imageFile, string pathToSave)
        {
            var directoryPath = Path.Combine(pathToSave, DirectoryName);
            
            if (!Directory.Exists(directoryPath))
            {
                Directory.CreateDirectory(directoryPath);
            }

            // The timestamp goes down to seven fraction digits, so names repeat only within one
            // tick, and an existing file with that name is replaced.
            var filePath = Path.Combine(directoryPath, ScannedImage + "_" + DateTime.Now.ToString("dd-MM-yyyy-HH-mm-ss-fffffff") + ".jpg");

            if (File.Exists(filePath))
            {
                File.Delete(filePath);
            }
            
            imageFile.SaveFile(filePath);
        }

    }
}
