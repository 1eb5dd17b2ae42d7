/*
 * Printing contract for views: a PrintDocument, whether data is selected, and optional custom
 * print, preview and page-setup dialogs.
 */
using System.Drawing.Printing;

namespace Studio.View.Library
{
    public interface IPrintable
    {
        bool DataSelected { get; }
        PrintDocument PrintDocument { get; }


        bool CustomPrintEnable { get; }

        void ShowCustomPrintDialog();

        void ShowCustomPrintPreviewDialog();

        void ShowCustomPageSetupDialog();
    }
}
