using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using JaldeMex.SutBrick;

namespace JaldeMex.SesuDataCollectorBrick
{
    /// <summary>
    /// The usage profile: values by section and name, kept in the storage folder between runs.
    /// </summary>
    public class ProfileData
    {
        private const string ProfileFileName = "profile.txt";
        private const string ClientFileName = "client.id";

        private readonly DirectoryInfo storage;
        private readonly Guid productCode;
        private readonly string productVersion;
        private readonly SutConnect connection;
        private readonly SortedDictionary<string, string> values = new SortedDictionary<string, string>(StringComparer.Ordinal);
        private readonly object locker = new object();
        private bool changed;

        internal ProfileData(DirectoryInfo storage, Guid productCode, string productVersion, IWebProxy proxy)
        {
            this.storage = storage;
            this.productCode = productCode;
            this.productVersion = productVersion;
            connection = new SutConnect { Proxy = proxy };
            string file = Path.Combine(storage.FullName, ProfileFileName);
            if (File.Exists(file))
            {
                foreach (string line in File.ReadAllLines(file))
                {
                    int separator = line.IndexOf('=');
                    if (separator > 0)
                    {
                        values[line.Substring(0, separator)] = line.Substring(separator + 1);
                    }
                }
            }
        }

        private static string Key(string section, string name)
        {
            return section + "/" + name;
        }

        /// <summary>
        /// Sets a value, replacing one of the same section and name.
        /// </summary>
        public void CreateProfileData(string section, string name, string value)
        {
            lock (locker)
            {
                string key = Key(section, name);
                string old;
                if (!values.TryGetValue(key, out old) || old != value)
                {
                    values[key] = (value ?? string.Empty).Replace(Environment.NewLine, " ");
                    changed = true;
                    Save();
                }
            }
        }

        /// <summary>
        /// The stored value, null when there is none.
        /// </summary>
        public string GetProfileDataValue(string section, string name)
        {
            lock (locker)
            {
                string value;
                return values.TryGetValue(Key(section, name), out value) ? value : null;
            }
        }

        public void RemoveProfileDataValue(string section, string name)
        {
            lock (locker)
            {
                if (values.Remove(Key(section, name)))
                {
                    changed = true;
                    Save();
                }
            }
        }

        /// <summary>
        /// Sends the profile to the usage server when it changed since the last upload (always
        /// with force); false when nothing was sent.
        /// </summary>
        public bool UploadProfileData(bool force)
        {
            string profile;
            lock (locker)
            {
                if (!changed && !force)
                {
                    return false;
                }
                profile = string.Join(Environment.NewLine, values.Select(v => v.Key + "=" + v.Value));
            }
            if (!connection.UploadProfile(productCode, productVersion, ClientId(), profile))
            {
                return false;
            }
            lock (locker)
            {
                changed = false;
            }
            return true;
        }

        /// <summary>
        /// The id of this installation, made on first use and kept in the storage folder.
        /// </summary>
        private string ClientId()
        {
            string file = Path.Combine(storage.FullName, ClientFileName);
            if (!File.Exists(file))
            {
                storage.Create();
                File.WriteAllText(file, Guid.NewGuid().ToString("D"));
            }
            return File.ReadAllText(file).Trim();
        }

        private void Save()
        {
            storage.Create();
            File.WriteAllLines(Path.Combine(storage.FullName, ProfileFileName), values.Select(v => v.Key + "=" + v.Value), Encoding.UTF8);
        }
    }
}
