/*
 * Holds the file and folder names used when the bundled program is unpacked. Program combines each
 * name with its temporary folder to write the matching embedded resource, and uses the executable
 * name both to start the unpacked copy and in its error messages.
 */
namespace Monitoring
{
    class ConstsNames
    {
        #region Names related to Setting and Monitoring
        public const string LANGUAGE_SUBDIR = "Languages";

        public const string SERVICES_SUBDIR = "Services";

        /// <summary>
        /// Each supported language has three satellite DLLs: ACommon, ASettingsDlg and
        /// S&amp;R-Modbus. Program.DeployResourceDlls writes the three of a single language per
        /// run, chosen by the culture name it reads from the registry.
        /// </summary>
        public const string FILE_NAME_ACOMMON_ENGLISH_DLL = "ACommon English.dll";

        public const string FILE_NAME_MONITORING_EXE = "Monitoring.exe";

        public const string FILE_NAME_ACOMMON_GERMAN_DLL = "ACommon German.dll";

        public const string FILE_NAME_ACOMMON_RUSSIAN_DLL = "ACommon Russian.dll";

        public const string FILE_NAME_ACOMMON_SPANISH_DLL = "ACommon Spanish.dll";

        public const string FILE_NAME_ASETTINGS_DLG_ENGLISH_DLL = "ASettingsDlg English.dll";

        public const string FILE_NAME_ASETTINGS_DLG_GERMAN_DLL = "ASettingsDlg German.dll";

        public const string FILE_NAME_ASETTINGS_DLG_RUSSIAN_DLL = "ASettingsDlg Russian.dll";

        public const string FILE_NAME_ASETTINGS_DLG_SPANISH_DLL = "ASettingsDlg Spanish.dll";

        public const string FILE_NAME_SRMODBUS_ENGLISH_DLL = "S&R-Modbus English.dll";

        public const string FILE_NAME_SRMODBUS_GERMAN_DLL = "S&R-Modbus German.dll";

        public const string FILE_NAME_SRMODBUS_RUSSIAN_DLL = "S&R-Modbus Russian.dll";

        public const string FILE_NAME_SRMODBUS_SPANISH_DLL = "S&R-Modbus Spanish.dll";

        public const string FILE_NAME_AMODBUS_SERVICES_DLL = "AModbusServices.dll";

        public const string FILE_NAME_ACOMMON_DLL = "ACommon.dll";

        public const string FILE_NAME_ACOMMON_INI = "ACommon.ini";

        public const string FILE_NAME_ACOMTRADE_DLL = "AComtrade.dll";

        public const string FILE_NAME_ACOMTRADE_INI = "AComtrade.ini";

        public const string FILE_NAME_ASETTINGS_DLL = "ASettings.dll";

        public const string FILE_NAME_ASETTINGS_DLG_DLL = "ASettingsDlg.dll";

        public const string FILE_NAME_ASYSTEM_DLL = "ASystem.dll";

        public const string FILE_NAME_ASYSTEM_INI = "ASystem.ini";

        public const string FILE_NAME_AUTILITIES_DLL = "AUtilities.dll";

        public const string FILE_NAME_AUTILITIES_INI = "AUtilities.ini";

        /// <summary>
        /// This name and FILE_NAME_SRMODBUS_INI below are two separate files, and both are written.
        /// If they were made equal, the later write in DeployMonitoring would overwrite the first.
        /// </summary>
        public const string FILE_NAME_SR_MODBUS_INI = "S&R-Modbus.ini";

        public const string FILE_NAME_SRMODBUS_DLL = "SRModBus.dll";

        public const string FILE_NAME_SRMODBUS_INI = "SRModBus.ini";
        #endregion
    }
}
