using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using VelraBex.Common.Common.Utils;

namespace DataModel
{
    /// <summary>
    /// This class represents a parametrized VFM-file, i.e. VFMPP
    /// </summary>
    public class VFMFile : IComparable<VFMFile>
    {
        /// <summary>
        /// VFM file name
        /// </summary>
        public string Name { get; set; } = "";
        /// <summary>
        /// VFM file path
        /// </summary>
        public string Path { get; set; } = "";
        /// <summary>
        /// Program version in VFMPP
        /// </summary>
        public string PrgVersion { get; set; } = "";
        /// <summary>
        /// The device type the VFM file is intended for
        /// </summary>
        public string DeviceType { get; set; } = "";
        /// <summary>
        /// Filled only by ParseProgVersion; stays 0 until a parse succeeds.
        /// </summary>
        private int prgVersionMajor = 0;
        private int prgVersionMinor = 0;

        /// <summary>
        /// Gets a collection of VFM-files parametrized for VFMPP.
        /// </summary>
        /// <param name="FolderPath">Directory to scan for VFM-files.</param>
        /// <returns></returns>
        public static List<VFMFile> GetFiles(string FolderPath)
        {
            List<VFMFile> vfms = new List<VFMFile>();
            if (!Directory.Exists(FolderPath))
                return vfms;
            // Scans subfolders as well. Files that lack either parameter are dropped below.
            var files=FileHelper.SafeGetAllFiles(FolderPath, "*.vfm", SearchOption.AllDirectories);
            foreach (var path in files)
            {
                VFMFile vfmf = new VFMFile();
                bool ver = false, ver_v = false, dev = false, dev_v = false;

                FileInfo finfo = new FileInfo(path);
                vfmf.Name = finfo.Name;
                using (StreamReader sr = new StreamReader(path))
                {
                    // Stops reading once both values are found, so later duplicates are ignored.
                    while (!sr.EndOfStream && (!ver_v || !dev_v))
                    {
                        string _str = sr.ReadLine();

                        // A parameter header arms the next "Value:" line. The first Value line
                        // after the header supplies the value.
                        if (_str.Contains("PARAMETER:PrgVersion"))
                        {
                            ver = true;
                        }
                        else if (_str.Contains("PARAMETER:DeviceType"))
                        {
                            dev = true;
                        }
                        else if (ver && _str.Contains("Value:"))
                        {
                            ver_v = true;
                            ver = false;
                            // The offset 6 is the length of "Value:", so the text after the marker
                            // is taken and trimmed.
                            vfmf.PrgVersion = _str.Substring(_str.IndexOf("Value:")+6).Trim();
                        }
                        else if (dev && _str.Contains("Value:"))
                        {
                            dev_v = true;
                            dev = false;
                            vfmf.DeviceType = _str.Substring(_str.IndexOf("Value:")+6).Trim();
                        }
                    }
                }
                // Both fields must be non-empty; a whitespace-only value trims to "" and excludes
                // the file.
                if (vfmf.PrgVersion != "" && vfmf.DeviceType != "")
                {
                    vfmf.Path = path;
                    vfms.Add(vfmf);
                }
            }
            return vfms;
        }
        /// <summary>
        /// Parses VFM file PrgVersion text into its components
        /// </summary>
        /// <returns>True if successful</returns>
        public bool ParseProgVersion()
        {
            // Expects "major.minor", for example "12.3" gives 12 and 3. "12.3.1" fails because
            // "3.1" is not an int.
            int pos = this.PrgVersion.IndexOf('.');
            if (pos == -1)
                return false;
            // A failed TryParse sets the out field to 0 and returns false. The major value can
            // already be updated when the minor parse fails.
            if (!int.TryParse(this.PrgVersion.Substring(0, pos), out this.prgVersionMajor))
                return false;
            if (!int.TryParse(this.PrgVersion.Substring(pos + 1), out this.prgVersionMinor))
                return false;
            return true;
        }

        /// <summary>
        /// For sorting VFM files based on their metadata
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public int CompareTo(VFMFile other)
        {
            // A null argument sorts first.
            if (other == null)
                return 1; // Us bigger in this comparison
            // Both parse results are ignored, so an unparsable version compares with whatever
            // major and minor values it already holds.
            ParseProgVersion();
            other.ParseProgVersion();
            // Uses culture-sensitive string comparison, and sorts by device type before version. A
            // null DeviceType throws.
            int cmp=DeviceType.CompareTo(other.DeviceType);
            if (cmp != 0)
                return cmp;
            if (prgVersionMajor > other.prgVersionMajor)
                return 1;
            if (prgVersionMajor < other.prgVersionMajor)
                return -1;
            if(prgVersionMinor > other.prgVersionMinor)
                return 1;
            if(prgVersionMinor < other.prgVersionMinor)
                return -1;
            return 0;
        }
    }
}
