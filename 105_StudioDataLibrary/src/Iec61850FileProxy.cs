/*
 * Proxies IEC 61850 files. It relabels the supported flag as "TemplateVerified" and shows it
 * read-only in the property grid, where AbstractFileProxy hides it with Browsable(false).
 */
using System.ComponentModel;

using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Library.File;

using Melrovex.Globalization;
using System.Diagnostics.CodeAnalysis;


namespace Studio.Data.Library
{
    public class Iec61850FileProxy : FileProxy
    {

        #region Constructors
        public Iec61850FileProxy(DataFile element)
            : base(element)
        {
        }
        #endregion

        #region Properties
        [GlobalizedCategory("GeneralInformation")]
        [GlobalizedDisplayName("TemplateVerified")]
        [GlobalizedDescription("TemplateVerified")]
        [ReadOnly(true)]
        [Browsable(true)]
        public override string InfoFileIsSupported
        {
            //Need override
            get
            {
                // Gives the same Yes/No text as the base getter; the override exists to carry the
                // grid attributes above.
                return LanguageResources.GetString(IsSupported ? "Yes" : "No");
            }
        }
        #endregion
    }
}
