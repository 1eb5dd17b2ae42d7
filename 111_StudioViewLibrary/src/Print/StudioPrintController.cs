/*
 * Print controller that combines the standard controller's start and end of a job with another
 * controller that supplies page graphics. Starting runs the base controller first and then the
 * wrapped one; ending runs the wrapped one first and then the base one. A failure when the base
 * starts, such as a missing printer, is flagged on the document and reported in a message box, and
 * printing then continues through the wrapped controller.
 */
using Studio.Infrastructure;
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.Print.Document;
using Studio.MsgBox;

namespace Studio.View.Library.Print
{
    public class StudioPrintController : StandardPrintController
    {
        #region Private member

        /// <summary>
        /// Supplies each page's Graphics and receives all page and job notifications.
        /// </summary>
        private PrintController printController;

        #endregion Private member

        #region Constructor

        /// <summary>
        /// Defaults to a status-dialog controller with the caption "Printing..." and a null
        /// underlying controller.
        /// </summary>
        public StudioPrintController()
          : this(new PrintControllerWithStatusDialog(null, "Printing..."))
        {
        }

        public StudioPrintController(PrintController underlineController)
        {
            printController = underlineController;
        }

        #endregion Constructor

        #region Overridden Method

        public override void OnStartPrint(PrintDocument document, PrintEventArgs e)
        {
            try
            {
                base.OnStartPrint(document, e);
            }
            catch (Exception)
            {
                // Принтер байгаагүй үед энэ exception raise хийдэг

                var studioDoc = document as BasePrintDocument;
                // Only a BasePrintDocument is flagged and reported. For any other document the
                // exception is swallowed without notice.
                if (studioDoc != null)
                {
                    studioDoc.ExceptionRaised = true;

                    StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm()
                                          , Melrovex.Globalization.LanguageResources.GetString("PrinterNotFound")
                                          , Melrovex.Globalization.LanguageResources.GetString("Error")
                                          , MessageBoxButtons.OK
                                          , MessageBoxIcon.Error);
                }
            }
            finally
            {
                // Runs even when the base start failed, so the wrapped controller is always
                // started.
                printController.OnStartPrint(document, e);
            }
        }

        public override void OnEndPage(PrintDocument document, PrintPageEventArgs e)
        {
            printController.OnEndPage(document, e);
        }

        public override void OnEndPrint(PrintDocument document, PrintEventArgs e)
        {
            try
            {
                printController.OnEndPrint(document, e);
            }
            finally
            {
                // The base end still runs if the wrapped controller throws.
                base.OnEndPrint(document, e);
            }
        }

        public override Graphics OnStartPage(PrintDocument document, PrintPageEventArgs e)
        {
            // Pages draw on whatever Graphics the wrapped controller returns.
            return printController.OnStartPage(document, e);
        }

        #endregion Overridden Method
    }
}
