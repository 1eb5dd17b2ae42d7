/*
 * Keeps up to 10 path strings, most recent first, and writes them as a string array to the same
 * app data file that MRUSystems uses. MRUSystems reads this format when its own format cannot be
 * parsed. Add, Remove and Clear each save after changing the list.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using Melrovex.Common;
using Studio.Common;
using Studio.Logger;

namespace Studio.Data.Facade
{
    public sealed class MRUSystemsBasic
    {
        private const int MRUMaxItems = 10;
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
        /// Returns a new copy, so callers can enumerate it while the list changes.
        /// </summary>
        public string[] Collection
        {
            get
            {
                var mruCollection = new List<string>(this.mList);
                return mruCollection.ToArray();
            }
        }

        LinkedList<string> mList = new LinkedList<string>();

        public MRUSystemsBasic()
        {
        }

        public static MRUSystemsBasic Instance => GenericSingleton<MRUSystemsBasic>.Instance;

        /// <summary>
        /// Paths are compared with default string equality, which is ordinal and case-sensitive, so
        /// paths that differ only in case stay as separate entries. An existing path moves to the
        /// head, and the tail is trimmed to 10 before saving.
        /// </summary>
        public void Add(string path)
        {
            if (string.IsNullOrEmpty(path))
            {
                return;
            }

            if (this.mList.Contains(path))
            {
                this.mList.Remove(path);
                this.mList.AddFirst(path);
            }
            else
            {
                this.mList.AddFirst(path);
            }

            while(this.mList.Count > MRUMaxItems)
            {
                this.mList.RemoveLast();
            }
            this.Save();
        }

        /// <summary>
        /// Saves even when the path was not in the list.
        /// </summary>
        public void Remove(string path)
        {
            if (this.mList.Contains(path))
            {
                this.mList.Remove(path);
            }

            this.Save();
        }

        public void Clear()
        {
            this.mList.Clear();
            this.Save();
        }

        /// <summary>
        /// Overwrites the file; failures are logged and not rethrown.
        /// </summary>
        private void Save()
        {
            try
            {
                FileStream stream = new FileStream(this.MRUFilePath, FileMode.Create);
                XmlSerializer serializer = new XmlSerializer(typeof(string[]));
                serializer.Serialize(stream, this.Collection);
                stream.Close();
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
            }
        }

        /// <summary>
        /// A missing file or any read error leaves the list unchanged, and errors are swallowed
        /// silently. A successful read replaces the list in file order.
        /// </summary>
        public void Load()
        {
            try
            {
                if (System.IO.File.Exists(this.MRUFilePath))
                {
                    string[] mruData = null;
                    using (FileStream stream = new FileStream(this.MRUFilePath, FileMode.Open))
                    {
                        XmlSerializer serializer = new XmlSerializer(typeof(string[]));
                        mruData = serializer.Deserialize(stream) as string[];
                    }
                    if (mruData != null)
                    {
                        this.mList.Clear();

                        foreach (string data in mruData)
                        {
                            this.mList.AddLast(data);
                        }
                    }
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
