/*
 * Reports versions of fixed system components: two Jet DLLs in the system directory and three
 * registry values. The constructor fills both lists once. OnCollect calls Collect on each entry
 * and enqueues the returned pair directly, file entries first, then registry entries, in insertion
 * order. Neither helper lets a missing file or registry value escape as an exception; each turns
 * it into a message.
 */
using System.Collections.Generic;
using Microsoft.Win32;
using System;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
	public class OtherApplicationInformationCollector : AbstractCollector
	{
        #region Fields
        protected List<CollectorFileInfo> fileInfoList = new List<CollectorFileInfo>();
        protected List<CollectorRegistryInfo> registryInfoList = new List<CollectorRegistryInfo>();
        #endregion Fields

        #region Ctor

        public OtherApplicationInformationCollector() : base("Other Application Information")
        {
            InitFileInfoList();
            InitRegistryInfoList();
        }  
        #endregion

        #region Methods

        /// <summary>
        /// Each description table maps an exact version to a label. CollectorFileInfo looks the
        /// read version up by equality, so only a version matching all four parts gets a label; any
        /// other version shows just the number.
        /// </summary>
        protected void InitFileInfoList()
        {
            CollectorFileInfo fileInfo = new CollectorFileInfo("msjet40.dll", System.Environment.SystemDirectory);
            // Dictionary.Add throws on a duplicate key, so a version may appear once per file,
            // though two versions may share a label.
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.2927.4"), "Service Pack 3 (SP3)");
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.3714.7"), "Service Pack 4 (SP4)");
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.4431.1"), "Service Pack 5 (SP5)");
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.4431.3"), "Service Pack 5 (SP5)");
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.6218.0"), "Service Pack 6 (SP6)");
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.6807.0"), "Service Pack 6 (SP6) shipped only with Windows Server 2003");
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.7328.0"), "Service Pack 7 (SP7)");
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.8015.0"), "Service Pack 8 (SP8)");
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.8618.0"), "Windows XP SP2 and Security Bulletin MS04-014");
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.9025.0"), "Windows Server 2003 SP1 and Update Rollup 1 for Windows 2000 SP4");
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.9505.0"), "Windows Server 2003 SP2");
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.9511.0"), "Windows XP SP3 and Security Bulletin MS08-028");
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.9635.0"), "Windows Vista");
            fileInfo.FileVersionDescriptions.Add(new Version("4.0.9704.0"), "Windows Vista SP1 and Windows Server 2008");
            fileInfoList.Add(fileInfo);

            // Same scheme with its own table, so one version number can carry different labels for
            // the two files.
            CollectorFileInfo fileInfo2 = new CollectorFileInfo("msjetoledb40.dll", System.Environment.SystemDirectory);
            fileInfo2.FileVersionDescriptions.Add(new Version("4.0.2927.4"), "Service Pack 3 (SP3)");
            fileInfo2.FileVersionDescriptions.Add(new Version("4.0.2927.2"), "Service Pack 3 (SP3)");
            fileInfo2.FileVersionDescriptions.Add(new Version("4.0.3714.0"), "Service Pack 4 (SP4)");
            fileInfo2.FileVersionDescriptions.Add(new Version("4.0.4331.4"), "Service Pack 5 (SP5)");
            fileInfo2.FileVersionDescriptions.Add(new Version("4.0.5919.0"), "Service Pack 6 (SP6)");
            fileInfo2.FileVersionDescriptions.Add(new Version("4.0.6807.0"), "Service Pack 7 (SP7)");
            fileInfo2.FileVersionDescriptions.Add(new Version("4.0.8015.0"), "Service Pack 8 (SP8)");
            fileInfoList.Add(fileInfo2);
        }

        protected void InitRegistryInfoList()
        {
            // Opens Subkey under HKEY_LOCAL_MACHINE and reads Name. The {0} in LogValueOnSuccess
            // receives the value, so a read value of 2.8 gives "Version: 2.8". A missing subkey or
            // value yields LogValueOnFailure.
            CollectorRegistryInfo registryInfo = new CollectorRegistryInfo(Registry.LocalMachine, @"SOFTWARE\Microsoft\DataAccess", "FullInstallVer");
            registryInfo.LogKey = "MDAC";
            registryInfo.LogValueOnSuccess = "Version: {0}";
            registryInfo.LogValueOnFailure = "Cannot be found.";
            registryInfoList.Add(registryInfo);

            CollectorRegistryInfo registryInfo2 = new CollectorRegistryInfo(Registry.LocalMachine, @"SOFTWARE\Macromedia\FlashPlayer", "CurrentVersion");
            registryInfo2.LogKey = "Flash";
            registryInfo2.LogValueOnSuccess = "Version: {0}";
            registryInfo2.LogValueOnFailure = "Cannot be found.";
            registryInfoList.Add(registryInfo2);

            CollectorRegistryInfo registryInfo3 = new CollectorRegistryInfo(Registry.LocalMachine, @"SOFTWARE\JavaSoft\Java Runtime Environment", "CurrentVersion");
            registryInfo3.LogKey = "Java";
            registryInfo3.LogValueOnSuccess = "Version: {0}";
            registryInfo3.LogValueOnFailure = "Cannot be found.";
            registryInfoList.Add(registryInfo3);
        }

        /// <summary>
        /// Skips Report and enqueues the helper results directly. Each key is the file name or
        /// LogKey.
        /// </summary>
        protected override void OnCollect()
        {
            foreach (CollectorFileInfo fileInfo in fileInfoList)
            {
                // A found file gives "File version: x", plus the label in quotes when one matches;
                // otherwise a "File not found" text.
                Items.Enqueue(fileInfo.Collect());
            }

            foreach (CollectorRegistryInfo registryinfo in registryInfoList)
            {
                Items.Enqueue(registryinfo.Collect());
            }
        }
        #endregion Methods
    }
}
