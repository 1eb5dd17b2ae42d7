/*
 * Wraps a file that lives outside the project tree. It builds a new DataFile with id -1, the given
 * name and a localized "Unknown" description, and marks it temporary. The protocol type is kept
 * locally rather than read from that data. Two instances count as equal when their paths match,
 * ignoring case.
 */
using System;
using System.IO;
using Melrovex.Globalization;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Library.File;

namespace Studio.Data.Library
{
    public class DummyFileProxy : ExternalFileProxy
    {
        #region Member variables

        private int mProtocolType;

        #endregion

        #region Properties

        /// <summary>
        /// Chains with protocol type -1, the same value AbstractFileProxy.ProtocolType reports when
        /// it has no data.
        /// </summary>
        public DummyFileProxy(string path) : this(path, -1) { }

        /// <summary>
        /// The display name defaults to the last path segment, e.g. C:\cfg\a.xml gives a.xml.
        /// </summary>
        public DummyFileProxy(string path, int protocolType) : this(path, protocolType, System.IO.Path.GetFileName(path)) { }

        public DummyFileProxy(string path, int protocolType, string name) : base(new DataFile(-1, name, LanguageResources.GetString("Unknown"), null)) 
        {
            ExternalPath = path;
            IsTemporary = true;
            mProtocolType = protocolType;
        }

        public void SetPath(string path)
        {

            ExternalPath = path;
        }
            
        /// <summary>
        /// Returns the value given at construction instead of the wrapped DataFile's protocol type.
        /// </summary>
        public override int ProtocolType
        {
            get { return mProtocolType; }
        }

        public string UnicodeFileName;
        #endregion

        #region Methods

        /// <summary>
        /// Two DummyFileProxy instances match when their Path strings are equal ordinally, ignoring
        /// case. Any other object falls back to base equality.
        /// </summary>
        public override bool Equals(object obj)
        {
            DummyFileProxy other = obj as DummyFileProxy;
            if (other != null)
            {
                return string.Equals(Path, other.Path, StringComparison.OrdinalIgnoreCase);
            }
            else
            {
                return base.Equals(obj);
            }
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        #endregion

    }
}
