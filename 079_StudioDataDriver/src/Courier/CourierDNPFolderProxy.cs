using System;
using System.Text;

using Studio.Data.Library;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// DNP3 file folder proxy for Courier protocol.
    /// </summary>
    public class CourierDNPFolderProxy : AbstractFileFolderProxy
    {
        /// <summary>
        /// Folder proxy for DNP3 files; its name comes from the language resources and it supports
        /// no operation.
        /// </summary>
        public CourierDNPFolderProxy(DataFileFolder element)
            : base(element)
        {
        }

        #region IElementProxy Members

        /// <summary>
        /// Gets the name
        /// </summary>
        public override System.String Name
        {
            get
            {
                return Melrovex.Globalization.LanguageResources.GetString("DNP3");
            }
        }

        /// <summary>
        /// Determine if certain operations are to be supported.
        /// </summary>
        /// <param name="operation"></param>
        /// <returns></returns>
        public override bool IsOperationSupported(int operation)
        {
            // Always false, so no folder operation is offered for this folder.
            return false;
        }

        #endregion

    }
}
