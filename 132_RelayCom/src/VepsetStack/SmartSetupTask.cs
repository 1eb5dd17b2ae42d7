using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using DataModel.SmartSetup;
using VelraBex.Infrastructure;

namespace RelayCom.VepsetStack
{
    /// <summary>
    /// Device task of the smart setup: reads the setup libraries that fit the device and saves
    /// scanned QR code images.
    /// </summary>
    public class SmartSetupTask : SingleTaskHandler
    {
        public SmartSetupTask(Device device) : base(device, false)
        {
        }

        /// <summary>
        /// The libraries in the smart-setup folder that hold functions for this device (all
        /// libraries with translation files unless translationsValid).
        /// </summary>
        public IEnumerable<RootFileSmartSetupDataModel> ReadModelFiles(string deviceFamily, string deviceName, IEnumerable<string> orderCodes,
            IEnumerable<string> firmwareVersions, Func<string, RootFileSmartSetupDataModel> readModelFile, bool translationsValid)
        {
            var directory = SmartSetupConsts.SmartSetupDirectoryPath;
            if (!Directory.Exists(directory))
            {
                return Enumerable.Empty<RootFileSmartSetupDataModel>();
            }

            return Directory.GetFiles(directory, "*.xml")
                .Select(readModelFile)
                .Where(m => m.IsValid && (translationsValid || !m.HasTranslations)
                            && m.GetFunctionsForConfiguration(deviceFamily, deviceName, orderCodes, firmwareVersions).Any())
                .ToList();
        }

        public void SaveQrcodeImageFile(string fileName, Bitmap image)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(fileName)));
            image.Save(fileName, ImageFormat.Png);
        }
    }
}
