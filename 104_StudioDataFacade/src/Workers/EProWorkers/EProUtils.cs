/*
 * Holds shared EPro worker state: a startup warning flag and an enumeration of result codes.
 */
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Workers.EProWorkers;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Melrovex.Globalization;
using Studio.Logger;

namespace Studio.Data.Facade.Workers.EProWorkers
{
    public static class EProUtils
    {
        /// <summary>
        /// The flag starts true. Because it is internal and writable, any code in this assembly can
        /// turn the warning off.
        /// </summary>
        internal static bool DisplayStartupWarning = true;

        /// <summary>
        /// Members take implicit values from zero in declaration order: Success is 0, Failed is 1
        /// and EulaNotAccepted is 16. Inserting a member shifts every later value.
        /// </summary>
        public enum ESResultCodes
        {
            Success,
            Failed,
            Canecelled,
            ConnectionFailed,
            OrderCodeMismatch,
            PartialOrderCodeMatch,
            CouldNotReadOrderCodeFromDevice,
            CouldNotReadDeviceMetadata,
            CouldNotSaveTemplateFile,
            CouldNotCreateTemplateFile,
            CouldNotFindFileToSend,
            CouldNotFindConfigurations,
            CouldNotFindType,
            CouldNotFindVersion,
            CouldNotFindTemplateFile,
            DeviceRangeMismatch,
            EulaNotAccepted
        }
    }
}
