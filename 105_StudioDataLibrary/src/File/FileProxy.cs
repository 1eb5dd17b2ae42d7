/*
 * Concrete file proxy that adds nothing to AbstractFileProxy; it only passes the DataFile element
 * to the base constructor.
 */
using Studio.Data.Model;
using System.Xml.Serialization;
using Studio.Settings;
using Melrovex.Globalization;

namespace Studio.Data.Library.File
{
    public class FileProxy : AbstractFileProxy
    {
        #region Constructor
        /// <summary>
        /// constructor.
        /// </summary>
        /// <param name="element"></param>
        public FileProxy(Studio.Data.Model.Configuration.DataFile element)
            : base(element)
        {
        }
        #endregion
    }
}
