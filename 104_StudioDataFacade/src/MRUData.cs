/*
 * Holds one recent-list entry as plain settable properties so that XmlSerializer can write and
 * read arrays of it. The constructors only copy their arguments into those properties, and the
 * short form fills in defaults.
 */
using System;
using System.IO;
using System.Xml.Serialization;
using Melrovex.Common;
using Studio.Common;
using Studio.Data.Facade;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.Settings.Properties;

namespace Studio.Data.Facade
{
    [Serializable]
    public sealed class MRUData
    {
        #region properties
        public bool Pinned { get; set; }
        public string Path { get; set; }
        public DateTime Date { get; set; }
        public string Comment { get; set; }
        public bool? FilePresentOnDisk { get; set; }
        public string AccessControlEnabled { get; set; }
        public string SystemName { get; set; }
        public string Version { get; set; }
        public string CreationDate { get; set; }
        #endregion

        /// <summary>
        /// XmlSerializer needs this public parameterless constructor, because it creates each entry
        /// this way and then sets the properties.
        /// </summary>
        public MRUData()
        {
        }

        /// <summary>
        /// Defaults are an empty comment, access flag, name and version, the file marked present,
        /// and a creation date of the current time formatted in the current culture.
        /// </summary>
        public MRUData(string path, DateTime date, bool pinned)
            : this(path, date, pinned, string.Empty, true,string.Empty, string.Empty, string.Empty, DateTime.Now.ToString())
        {
        }

        public MRUData(string path, DateTime date, bool pinned, string comment, bool filePresent,
            string accessControlEnabled, string name, string version, string creationDate)
        {
            this.Path = path;
            this.Date = date;
            this.Pinned = pinned;
            this.Comment = comment;
            this.FilePresentOnDisk = filePresent;
            this.AccessControlEnabled = accessControlEnabled;
            this.SystemName = name;
            this.Version = version;
            this.CreationDate = creationDate;
        }     
    }
}
