using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Text;

namespace Studio.Data.Driver.Iec103.ExtendedPlatform
{
    public partial class Iec103ExtPlatform
    {
        /// <summary>
        /// The success code of the dispatcher and of the preparation library.
        /// </summary>
        public const int Iec103Success = 0;

        /// <summary>
        /// Opens remotePath one folder at a time below the folder chosen before (default or
        /// custom). False as soon as one folder cannot be opened.
        /// </summary>
        private static bool OpenSpecifiedDirectory(string remotePath)
        {
            if (string.IsNullOrEmpty(remotePath))
            {
                return true;
            }

            foreach (string folder in remotePath.Split(new[] { '/', '\\' }, StringSplitOptions.RemoveEmptyEntries))
            {
                if (CmdOpenDirectory(folder) != Iec103Success)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Converts one .hex file to the device's binary form through the preparation library.
        /// The library names the output file; its messages are added to the conversion list.
        /// </summary>
        public static int SingleConvert(string sourcePath, ref string destinationPath)
        {
            StringBuilder destination = new StringBuilder(Iec103ExtPlatformCALVITECPrepFilesDll.MAX_PATH);
            int retValue = Iec103ExtPlatformCALVITECPrepFilesDll.iDLLP30CALVITECPrepDwnldFiles_convert(sourcePath, destination, destination.Capacity);
            destinationPath = destination.ToString();

            StringBuilder message = new StringBuilder(Iec103ExtPlatformCALVITECPrepFilesDll.MAX_MESSAGE);
            int more = Iec103ExtPlatformCALVITECPrepFilesDll.iDLLP30CALVITECPrepDwnldFiles_getFirstMsg(message, message.Capacity);
            while (more == Iec103Success && message.Length > 0)
            {
                conversionMessages.Add(message.ToString());
                message.Length = 0;
                more = Iec103ExtPlatformCALVITECPrepFilesDll.iDLLP30CALVITECPrepDwnldFiles_getNextMsg(message, message.Capacity);
            }

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SingleConvert(): " + string.Format("SingleConvert(): sourcePath: '{0}', destinationPath: '{1}', result: {2}.", sourcePath, destinationPath, retValue));

            return retValue;
        }

        /// <summary>
        /// The messages of the conversions since InitalizeConversion, as a new list.
        /// </summary>
        public static List<string> GetConversionMessagesListRaw()
        {
            return conversionMessages == null ? new List<string>() : new List<string>(conversionMessages);
        }
    }
}
