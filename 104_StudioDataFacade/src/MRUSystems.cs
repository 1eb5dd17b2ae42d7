/*
 * Keeps an in-memory list of recent entries, newest at the head and capped at 50, and writes every
 * change to an XML file in the user's app data folder. Add, Update, Remove and Clear change the
 * linked list and then call Save, which serializes a snapshot array; Add, Update and Remove then
 * raise their events. Load fills the list from the file. When the file is missing it seeds the
 * list from a settings folder, and when reading throws it imports the older string-only format
 * through MRUSystemsBasic; Loaded fires on every Load call.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using Melrovex.Common;
using Studio.Common;
using Studio.Data.Facade;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.Settings.Properties;
using System.Diagnostics;

namespace Studio.Data.Facade
{
    public sealed class MRUSystems
    {
        public event EventHandler<Melrovex.Common.EventArgs<MRUData>> ItemAdded;
        public event EventHandler<Melrovex.Common.EventArgs<MRUData>> ItemRemoved;
        public event EventHandler<Melrovex.Common.EventArgs<MRUData>> ItemUpdated;
        public event EventHandler Loaded;
        private const int MRUMaxItems = 50;
        /// <summary>
        /// MRUSystemsBasic uses the same file name, and Load depends on that: a file in the
        /// string-array format fails to deserialize here, and Load then imports it.
        /// </summary>
        private const string MRUFileName = "studio_mru.xml";
        private string MRUFilePath
        {
            get
            {
                return Path.Combine(AppData.UserAppDataPath(System.Windows.Forms.Application.CompanyName,
                    System.Windows.Forms.Application.ProductName,
                    System.Windows.Forms.Application.ProductVersion), MRUFileName);
            }
        }
        /// <summary>
        /// Returns a new array on each call, so callers can iterate it while the list changes; the
        /// entries are the same objects held in the list.
        /// </summary>
        public MRUData[] Collection
        {
            get
            {
                var mruCollection = new List<MRUData>(this.mList);
                return mruCollection.ToArray();
            }
        }

        LinkedList<MRUData> mList = new LinkedList<MRUData>();

        public MRUSystems()
        {
        }

        public static MRUSystems Instance => GenericSingleton<MRUSystems>.Instance;


        /// <summary>
        /// Linear scan using ordinal, case-insensitive path comparison, so "C:\A.sys" and
        /// "c:\a.sys" find the same entry; returns the first match or null.
        /// </summary>
        public MRUData Search(string path)
        {
            foreach (MRUData data in this.mList)
            {
                if (data.Path.Equals(path, StringComparison.OrdinalIgnoreCase))
                {
                    return data;
                }
            }

            return null;
        }

        public void Add(string path)
        {
            this.Add(path, string.Empty, true, string.Empty, string.Empty, string.Empty, string.Empty);
        }

        /// <summary>
        /// A null or empty path is ignored without saving or raising events. An existing entry with
        /// the same path is replaced by a fresh unpinned one dated now, so re-adding a path moves
        /// it to the head and clears its pin.
        /// </summary>
        public void Add(string path, string comment, bool isFilePresent, string isAccessControlEnabled, string name, string version, string creationDate)
        {
            if (string.IsNullOrEmpty(path))
            {
                return;
            }

            MRUData data = this.Search(path);
            if (data != null)
            {
                this.mList.Remove(data);
            }

            data = new MRUData(path, DateTime.Now, false, comment, isFilePresent,isAccessControlEnabled,name,version,creationDate);
            this.mList.AddFirst(data);

            // Trimming goes through Remove, so each dropped tail entry also causes a save and an
            // ItemRemoved event before ItemAdded fires. Adding a 51st distinct path drops the
            // oldest one.
            while (this.mList.Count > MRUMaxItems)
            {
                this.Remove(this.mList.Last.Value.Path);
            }

            this.Save();

            if (this.ItemAdded != null)
            {
                this.ItemAdded(this, new Melrovex.Common.EventArgs<MRUData>(data));
            }
        }

        /// <summary>
        /// Only paths already in the list are updated; any other path returns silently. The stored
        /// entry is replaced by a copy of the argument and moved to the head, keeping the
        /// argument's date and pin, and a null FilePresentOnDisk becomes false.
        /// </summary>
        public void Update(MRUData data)
        {
            var localData = this.Search(data.Path);
            if (localData == null)
            {
                return;
            }
            this.mList.Remove(localData);
            localData = new MRUData(data.Path, data.Date, data.Pinned, data.Comment, data.FilePresentOnDisk.GetValueOrDefault(),data.AccessControlEnabled,data.SystemName,data.Version,data.CreationDate);
            this.mList.AddFirst(localData);
            this.Save();

            this.ItemUpdated?.Invoke(this, new Melrovex.Common.EventArgs<MRUData>(localData));
        }

        /// <summary>
        /// Saves and raises ItemRemoved even when no entry matched, and in that case the event
        /// payload is null.
        /// </summary>
        public void Remove(string path)
        {
            MRUData data = this.Search(path);
            if (data != null)
            {
                this.mList.Remove(data);
            }

            this.Save();

            if (this.ItemRemoved != null)
            {
                this.ItemRemoved(this, new Melrovex.Common.EventArgs<MRUData>(data));
            }
        }

        public void Clear()
        {
            this.mList.Clear();
            this.Save();
        }

        /// <summary>
        /// FileMode.Create overwrites the whole file with the current snapshot. Errors are logged
        /// and swallowed, so after a failure the list in memory can differ from the file.
        /// </summary>
        private void Save()
        {
            try
            {
                FileStream stream = new FileStream(this.MRUFilePath, FileMode.Create);
                XmlSerializer serializer = new XmlSerializer(typeof(MRUData[]));
                serializer.Serialize(stream, this.Collection);
                stream.Close();
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
            }
        }

        public void Load()
        {
            try
            {
                if (System.IO.File.Exists(this.MRUFilePath))
                {
                    MRUData[] mruData = null;
                    using (FileStream stream = new FileStream(this.MRUFilePath, FileMode.Open))
                    {
                        XmlSerializer serializer = new XmlSerializer(typeof(MRUData[]));
                        mruData = serializer.Deserialize(stream) as MRUData[];
                    }
                    // A successful read replaces the list in file order, while a null result
                    // leaves the current list unchanged.
                    if (mruData != null)
                    {
                        this.mList.Clear();

                        foreach (MRUData data in mruData)
                        {
                            this.mList.AddLast(data);
                        }
                    }
                }
                else
                {
                    this.ResetToDefaultSystems();
                }

            }
            catch (Exception)
            {
                // Any read or parse error, including a file in the older string-array format,
                // leads to the import from MRUSystemsBasic.
                this.ImportBasicFormat();
            }
            finally
            {
                if (this.Loaded != null)
                {
                    this.Loaded(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Rebuilds the list from system files in the configured folder, or from a folder under the
        /// user's Personal directory when no path is set. If that folder does not exist the list
        /// stays empty, and the finally block still saves the empty list.
        /// </summary>
        public void ResetToDefaultSystems()
        {
            try
            {
                this.mList.Clear();
                string systemFilePath = Studio.Settings.Properties.Settings.Default.SystemsDefaultPath;
                if(string.IsNullOrEmpty(systemFilePath))
                {
                    systemFilePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal),
                Studio.Settings.Properties.Settings.Default.SystemsDefaultFolderName);
                }
                string extn = Studio.Settings.Properties.Settings.Default.FileExtenstionSystem;
                DirectoryInfo dirInfo = new DirectoryInfo(systemFilePath);
                if (!dirInfo.Exists)
                {
                    return;
                }

                // Get Default systems list sorted by date modified and add the items to MRU. 
                var defaultSysFiles = dirInfo.GetFiles().OrderBy(f => f.LastWriteTime);

                // Files come oldest first and each one goes to the head, so the newest ends up
                // first: write times t1<t2<t3 give t3, t2, t1. Trimming the tail then keeps the 50
                // newest.
                foreach (FileInfo file in defaultSysFiles)
                {
                    // Filter only for the configured system file extension
                    if (file.Extension.EndsWith(extn, StringComparison.InvariantCultureIgnoreCase))
                    {
                        MRUData data = new MRUData(file.FullName, file.LastWriteTime, false, string.Empty, true,string.Empty,Path.GetFileNameWithoutExtension(file.FullName),string.Empty,file.CreationTime.ToString() );
                        this.mList.AddFirst(data);
                    }
                }

                while (this.mList.Count > MRUMaxItems)
                {
                    // Trims the list directly, so unlike Add no save or event happens for each
                    // removed item.
                    this.mList.Remove(this.mList.Last);
                }
            }
            catch(Exception e)
            {
                Trace.WriteLine(e.ToString(), "MRUSystems ResetToDefaultSystems()");
            }
            finally
            {
                this.Save();
            }
        }

        /// <summary>
        /// Reads the older list and re-adds each path through Add, which saves and raises ItemAdded
        /// for every path. Because Add puts each path at the head, the basic list's last path ends
        /// up first.
        /// </summary>
        void ImportBasicFormat()
        {
            //Load data from basic list
            MRUSystemsBasic.Instance.Load();

            // Verify if any there is any data
            if (MRUSystemsBasic.Instance.Collection.Length == 0)
            {
                return;
            }

            // Load items in the MRU from basic MRU collection
            foreach (string path in MRUSystemsBasic.Instance.Collection)
            {
                this.Add(path);
            }

            // Save the current data into the system file.
            this.Save();
        }
    }
}
