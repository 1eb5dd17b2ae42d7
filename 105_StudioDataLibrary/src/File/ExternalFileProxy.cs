/*
 * File proxy whose Path points to ExternalPath when one is set and to the base path otherwise;
 * every new instance starts flagged as temporary.
 */
using Studio.Data.Model;
using System.Xml.Serialization;
using Studio.Settings;
using Melrovex.Globalization;
using File = System.IO.File;

namespace Studio.Data.Library.File
{
    public class ExternalFileProxy : FileProxy, IExternalFileProxy
    {
        #region Constructor
        /// <summary>
        /// constructor.
        /// </summary>
        /// <param name="element"></param>
        public ExternalFileProxy(Studio.Data.Model.Configuration.DataFile element)
            : base(element)
        {
            // Set here; callers can change it later through the public setter.
            this.IsTemporary = true;
        }
        #endregion

        #region Properties
        public override string Path
        {
            get
            {
                // A null or empty ExternalPath falls back, so "" gives base.Path.
                if (string.IsNullOrEmpty(this.ExternalPath))
                {
                    return base.Path;
                }

                return this.ExternalPath;
            }
        }

        public bool IsTemporary { get; set; }

        public string ExternalPath { get; set; }

        #endregion
    }
}
