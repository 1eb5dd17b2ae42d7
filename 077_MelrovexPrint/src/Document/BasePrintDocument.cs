using System.Drawing.Printing;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Document
{
    /// <summary>
    /// Captures page settings before each page so PrintContext can report itself initialized.
    /// </summary>
    public class BasePrintDocument : PrintDocument
    {
        /// <summary>
        /// Set by the print controller when printing could not start (no printer).
        /// </summary>
        public bool ExceptionRaised { get; set; }

        protected override void OnQueryPageSettings(QueryPageSettingsEventArgs e)
        {
            // Must be set before base handling so printing code sees the settings for this page.
            PrintContext.PageSettings = e.PageSettings;
            base.OnQueryPageSettings(e);
        }
    }
}
