/*
 * Reads installation folders from the 32-bit view of HKEY_LOCAL_MACHINE, all under one
 * configurator key: a repository folder, a plugins folder and two data-model root folders, one per
 * edition. Each lookup opens the key read-only, fetches one value and returns a DirectoryInfo only
 * when that folder exists on disk, so callers get either a usable directory or null. The bool
 * overload of GetPx34xDataModelRootFolders runs the two-output version and keeps one result.
 * SclMngCmdOptions.GetRepositoryPath falls back to GetRepositoryPath here when no repository is
 * given.
 */
using Microsoft.Win32;
using System;
using System.IO;
using NLog;

namespace SclMng.Helpers
{
    public class Px34XDataModel
    {
        /// <summary>
        /// Opened relative to the HKLM base key by every lookup below, so it carries no hive
        /// prefix.
        /// </summary>
        public const string RegistryKeyIEDConfigurator = @"SOFTWARE\Zallanex Electric\IED Configurator\";

        private static Logger logger = LogManager.GetCurrentClassLogger();

        public static DirectoryInfo GetRepositoryPath()
        {
            DirectoryInfo ret = null;
            try
            {
                // Registry32 selects the 32-bit registry view, so on 64-bit Windows the value is
                // read from the redirected 32-bit branch whatever the process bitness.
                using (RegistryKey key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
                {
                    // OpenSubKey returns null when the key is absent, which leaves ret null; false
                    // opens it read-only.
                    using (RegistryKey instancesKey = key.OpenSubKey(RegistryKeyIEDConfigurator, false))
                    {
                        if (instancesKey != null)
                        {
                            // GetValue returns null when the named value is absent, so a missing
                            // value also ends in null.
                            object pathValue = instancesKey.GetValue("SclMngRepositoryPath");
                            if (pathValue != null)
                            {
                                DirectoryInfo dir = new DirectoryInfo(pathValue.ToString());
                                // A path that is set but not present on disk is treated the same
                                // as no setting.
                                if (dir.Exists)
                                {
                                    ret = dir;
                                }
                            }
                        }
                    }
                }
            }
            catch (System.Security.SecurityException)
            {
            }
            // A SecurityException from the registry read is swallowed without logging, and null is
            // returned.
            return ret;
        }

        /// <summary>
        /// Both outputs are cleared first so every exit, including the caught exception, leaves
        /// them assigned. Each is set on its own, so one edition's folder can be found while the
        /// other stays null.
        /// </summary>
        public static void GetPx34xDataModelRootFolders(out DirectoryInfo ed1DirectoryInfo, out DirectoryInfo ed2DirectoryInfo)
        {
            ed1DirectoryInfo = null;
            ed2DirectoryInfo = null;
            try
            {
                using (RegistryKey key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
                {
                    using (RegistryKey regSubKey = key.OpenSubKey(RegistryKeyIEDConfigurator, false))
                    {
                        if (regSubKey != null)
                        {
                            // As in the other lookups, a missing value here leaves its output null,
                            // and only SecurityException is caught.
                            String ed1Path = Convert.ToString(regSubKey.GetValue("Data Path"));
                            // Convert.ToString turns a missing (null) value into an empty string,
                            // which the IsNullOrEmpty checks below map to null.
                            String ed2Path = Convert.ToString(regSubKey.GetValue("Data Path Ed-2"));
                            DirectoryInfo localEd1DirectoryInfo = String.IsNullOrEmpty(ed1Path) ? null : new DirectoryInfo(ed1Path);
                            if (localEd1DirectoryInfo != null && localEd1DirectoryInfo.Exists)
                            {
                                ed1DirectoryInfo = localEd1DirectoryInfo;
                            }
                            DirectoryInfo localEd2DirectoryInfo = String.IsNullOrEmpty(ed2Path) ? null : new DirectoryInfo(ed2Path);
                            if (localEd2DirectoryInfo != null && localEd2DirectoryInfo.Exists)
                            {
                                ed2DirectoryInfo = localEd2DirectoryInfo;
                            }
                        }
                    }
                }
            }
            catch (System.Security.SecurityException ex)
            {
                // Unlike GetRepositoryPath, a denied registry read is logged as a warning here;
                // both outputs stay null.
                logger.Warn(ex);
            }
        }


        public static DirectoryInfo GetPx34xPluginsFolders()
        {
            DirectoryInfo ret = null;
            try
            {
                using (RegistryKey key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
                {
                    using (RegistryKey instancesKey = key.OpenSubKey(RegistryKeyIEDConfigurator, false))
                    {
                        if (instancesKey != null)
                        {
                            // Same lookup as GetRepositoryPath, reading the plugins value instead.
                            object pathValue = instancesKey.GetValue("SclMngPluginsPath");
                            if (pathValue != null)
                            {
                                DirectoryInfo dir = new DirectoryInfo(pathValue.ToString());
                                if (dir.Exists)
                                {
                                    ret = dir;
                                }
                            }
                        }
                    }
                }
            }
            catch (System.Security.SecurityException ex)
            {
                logger.Warn(ex);
            }
            return ret;
        }

        /// <summary>
        /// sclEd2 true selects the folder from the "Data Path Ed-2" value, false the one from "Data
        /// Path"; either may be null. Both registry values are read on every call even though one
        /// result is discarded.
        /// </summary>
        public static DirectoryInfo GetPx34xDataModelRootFolders(bool sclEd2)
        {
            DirectoryInfo ed1DirectoryInfo = null;
            DirectoryInfo ed2DirectoryInfo = null;

            GetPx34xDataModelRootFolders(out ed1DirectoryInfo, out ed2DirectoryInfo);

            if (sclEd2)
            {
                return ed2DirectoryInfo;
            }
            else
            {
                return ed1DirectoryInfo;
            }
        }

		private static readonly String FromEd2DataModelToSclMngPlugins = @"\..\SclMng\plugins";
    }
}
