/*
 * Setting file for devices whose order code starts with P3. It recognises such files, and it
 * builds the Device record from the order code, firmware version and application option values
 * read from the file.
 */
using System.Text.RegularExpressions;

using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Properties;

namespace Lorvenia.SettingConverter.SettingFiles
{
    public class P3VampsetFile : VampsetFile
    {
        public P3VampsetFile(string filePath, SettingFileType fileType, SettingFileManager fileManager) : base(filePath, fileType, fileManager, "P3", "P3")
        {
        }

        public static bool IsValid(string filePath, ErrorCollection errors)
        {
            bool isValid = false;

            string orderCode = GetOrderCode(filePath, errors);

            // A null or empty order code leaves the file invalid.
            if (!string.IsNullOrEmpty(orderCode))
            {
                // Only the prefix matters; anything may follow P3.
                isValid = Regex.IsMatch(orderCode, @"^P3.*");
            }

            if (isValid)
            {
                Loggers.Info(Resources.FileIsAValidFile, filePath, Resources.P3VampsetFileType);
            }

            return isValid;
        }

        protected override void ProcessParameter(VampsetFileParameter parameter)
        {
        }

        protected override bool LoadDevice()
        {
            bool retVal = true;

            string orderCode = GetPropertyValue("/OrderCode", "Value");
            string fwVersion = GetPropertyValue("/PrgVersion", "Value");
            string appOption = GetPropertyValue("/ApplOption", "Value");

            // The order ID is the part before the first dash: P3X-12 gives P3X, while a code with
            // no dash, or one starting with a dash, is used whole.
            int index = orderCode.IndexOf('-');
            string orderId = index > 0 ? orderCode.Substring(0, index) : orderCode;

            Device = new Device("P3", orderId, orderCode, fwVersion, appOption);

            return retVal;
        }

        protected override bool LoadDisturbanceRecorder()
        {
            return true;
        }

        protected override bool SaveDisturbanceRecorder()
        {
            return true;
        }
    }
}
