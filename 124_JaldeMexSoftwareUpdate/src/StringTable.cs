using System.IO;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// Fixed names and log texts of the update library.
    /// </summary>
    public static class StringTable
    {
        // Configuration files
        public static readonly string Product_SesuConfigPath = Path.Combine("JaldeMex", "SoftwareUpdate", "Config");
        public const string Product_ConfigFile_wildCard = "*.xml";
        public const string Product_ConfigFile_sesuConfFile = "Products.xml";
        public const string Product_ConfigFile_productTag = "Product";
        public const string Product_ConfigFile_codeTag = "Code";
        public const string Product_ConfigFile_versionTag = "Version";
        public const string Product_ConfigFile_displaynameTag = "DisplayName";
        public const string Product_GUID_FormatString = "B";
        public const string Product_DownloadCompletedExtensionEncryptedPostfix = ".enc";

        // Registry (below HKEY_LOCAL_MACHINE)
        public const string Registry_Path_FromBase = @"SOFTWARE\JaldeMex\SoftwareUpdate";
        public const string Registry_ConfigPath = "ConfigPath";
        public const string Registry_IoTnICIPfilesHeader = "ForcedUpdateHeader";
        public const string Registry_AutomaticUpdateHash = "AutomaticUpdateHash";

        // Log texts
        public const string Product_ConfigFile_confInLegacyDirectoryIgnored = "Configuration of product {0} version {1} in the legacy directory ignored, the configuration directory has it already";
        public const string Product_ConfigFile_readDirectoryException = "Reading the configuration directories failed";
        public const string Product_ConfigFile_LegacyDirRegistyReadError = "Reading the legacy configuration directory from the registry failed";
        public const string Product_ConfigFile_readStartedVerbose = "Reading configuration file ";
        public const string Product_ConfigFile_infos = "Configured product {0} version {1} code {2}";
        public const string Product_ConfigFile_missingData = "Configuration file lacks code or version: ";
        public const string Product_ConfigFile_readException = "Reading a configuration file failed";
        public const string Product_ConfigFile_versionRemapped = "Version read from the registry for ";
        public const string Product_ConfigFile_initialize = "Start watching the configuration directories";
        public const string Product_ConfigFile_directoryNotFound = "Configuration directory not found: ";
        public const string Product_ConfigFile_error = "Watching the configuration directories failed: ";
        public const string Product_ConfigFile_fileSystemWatcher = "Configuration {0}: {1}";
        public const string Product_ConfigFile_fileSystemWatcherRename = "Configuration {0} {1} to {2}";
        public const string Product_ConfigFile_waiterThreadAlreadyStarted = "Configuration reload already waiting";
        public const string Product_ConfigFile_startWaiterThread = "Configuration reload waits for further changes";
        public const string Product_ConfigFile_waitingStarted = "Waiting ";
        public const string Product_ConfigFile_waitingEnded = " ms before reading the configuration";
        public const string Product_ConfigFile_readStarted = "Reading the configuration again";
        public const string Product_ConfigFile_readResult = "Reading the configuration again failed: ";
        public const string Product_ConfigFile_errorDetected = "Watching the configuration directories reported an error";
        public const string Product_ConfigFile_bufferOverflow = "Configuration changes lost: ";
        public const string Product_ConfigFile_watchingStopped = "Watching the configuration directories stopped: ";
    }
}
