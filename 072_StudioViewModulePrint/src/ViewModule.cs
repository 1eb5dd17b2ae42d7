/*
 * Adds print, print preview and page setup buttons to the main toolbar and handles the matching
 * print commands for whatever content is active in the dock panel. Each handler looks up the
 * active content as an IPrintable and either hands off to that content's own custom dialogs when
 * it has no PrintDocument, or drives the shared page setup, print and preview dialogs against its
 * PrintDocument. When the page setup dialog reports metric units, margins are converted before
 * printing or previewing, and a saved copy is put back afterward. Printing also shifts the margins
 * by the printer's printable area offset around the Print call and then shifts them back. Button
 * enablement follows the dock panel's active content changes, which are subscribed on install and
 * removed on uninstall.
 */
using Melrovex;
using Melrovex.Globalization;
using Melrovex.Print.Document;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.MsgBox;
using Studio.View.Library;
using Studio.View.Library.Module;
using Studio.View.Library.Print;
using System;
using System.Drawing.Printing;
using System.Globalization;
using System.Windows.Forms;
using WinFormsUI.Docking;

namespace Studio.View.Module.Print
{
    /// <summary>
    /// Describes the view module
    /// </summary>
    public sealed class ViewModule : AbstractViewModule
    {
        /// <summary>
        /// One print dialog and one page setup dialog are kept for the life of the module and
        /// reused by every command; the page setup dialog's IsMetric also decides whether print and
        /// preview convert margins.
        /// </summary>
        private PrintDialog mPrintDialog = new PrintDialog();
        private CustomPageSetupDialog mPageSetupDialog = new CustomPageSetupDialog();
        private ToolStripButton mPrintTSB;
        private ToolStripButton mPrintPreviewTSB;
        private ToolStripButton mPageSetupTSB;
        /// <summary>
        /// Set while a print is in progress so that a second DocumentPrint command arriving before
        /// it finishes returns at once instead of opening another dialog.
        /// </summary>
        private volatile bool mDocumentPrinting;
        /// <summary>
        /// Holds the amounts SetMargins removed from left and top and added to right and bottom, so
        /// RestoreMargins can undo the same shift; when a left or top margin is smaller than the
        /// printable offset, the margin itself is stored, because that is all that was removed.
        /// </summary>
        private Margins LastPrintableArea = new Margins(0, 0, 0, 0); // In case printable area margins are negatives, we need to store them to restore margins at the end 

        /// <summary>
        /// Constructor of <code>ViewModule</code>
        /// </summary>
        public ViewModule()
        {
            // Toolstrip
            mPrintTSB = new ToolStripButton();
            mPrintPreviewTSB = new ToolStripButton();
            mPageSetupTSB = new ToolStripButton();

            mPrintDialog.UseEXDialog = true;

            //
            // mPrintTSB
            //
            mPrintTSB.Image = Properties.Resources.PanelPrinter;
            mPrintTSB.ImageTransparentColor = System.Drawing.Color.Black;
            mPrintTSB.Name = "mPrintTSB";
            // All three buttons start disabled; OnDockPanelActiveContentChanged enables them once
            // printable content becomes active.
            mPrintTSB.Enabled = false;
            mPrintTSB.ToolTipText = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("Print"));

            //
            // mPrintPreviewTSB
            //
            mPrintPreviewTSB.Image = Studio.View.Module.Print.Properties.Resources.print_preview.ToBitmap();
            mPrintPreviewTSB.Name = "mPrintPreviewTSB";
            mPrintPreviewTSB.Enabled = false;
            mPrintPreviewTSB.ToolTipText = string.Format(CultureInfo.InvariantCulture, "{0}", LanguageResources.GetString("PrintPreview"));

            //
            // mPageSetupTSB
            //
            mPageSetupTSB.Image = Studio.View.Module.Print.Properties.Resources.PrintSetupHS;
            mPageSetupTSB.Name = "mPageSetupTSB";
            mPageSetupTSB.Enabled = false;
            mPageSetupTSB.ToolTipText = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("PageSetup"));		
        }

        public override string Name
        {
            get { return "PrintViewModule"; }
        }

        /// <summary>
        /// Installs the module in the application
        /// </summary>
        protected override void OnInstall()
        {
            // Configuration
            if (ExtenstionSites.Contains(KnownExtensionSites.DockPanel))
            {
                // The site may hold something other than a DockPanel, hence the as-cast and null
                // check before subscribing.
                DockPanel dockPanel = ExtenstionSites[KnownExtensionSites.DockPanel] as DockPanel;
                if (dockPanel != null)
                {
                    dockPanel.ActiveContentChanged += new EventHandler(OnDockPanelActiveContentChanged);
                }
            }

            // All three buttons go into the same toolbar group, named "mPrintOptionsTSS".
            InstallMainShortcut(mPrintTSB, "mPrintOptionsTSS");
            InstallMainShortcut(mPrintPreviewTSB, "mPrintOptionsTSS");
            InstallMainShortcut(mPageSetupTSB, "mPrintOptionsTSS");

            // Commands
            CommandManager.GetCommand("DocumentPrintPreview").InvokerAdd(mPrintPreviewTSB);
            CommandManager.GetCommand("DocumentPrintSetup").InvokerAdd(mPageSetupTSB);
            CommandManager.GetCommand("DocumentPrint").InvokerAdd(mPrintTSB);
        }

        /// <summary>
        /// Uninstalls the module in the application
        /// </summary>
        protected override void OnUninstall()
        {
            if (ExtenstionSites.Contains(KnownExtensionSites.DockPanel))
            {
                DockPanel dockPanel = ExtenstionSites[KnownExtensionSites.DockPanel] as DockPanel;
                if (dockPanel != null)
                {
                    // Removing with a new delegate works because delegates compare equal by target
                    // and method, so this detaches the handler added in OnInstall.
                    dockPanel.ActiveContentChanged -= new EventHandler(OnDockPanelActiveContentChanged);
                }
            }

            // Commands are detached from the buttons before the buttons leave the toolbar, the
            // reverse of the order in OnInstall.
            CommandManager.GetCommand("DocumentPrintPreview").InvokerRemove(mPrintPreviewTSB);
            CommandManager.GetCommand("DocumentPrintSetup").InvokerRemove(mPageSetupTSB);
            CommandManager.GetCommand("DocumentPrint").InvokerRemove(mPrintTSB);

            UninstallToolbarShortcut(mPrintTSB);
            UninstallToolbarShortcut(mPrintPreviewTSB);
            UninstallToolbarShortcut(mPageSetupTSB);
        }

        /// <summary>
        /// Event handler for dockPanel active content changed event
        /// </summary>
        /// <param name="sender">Event source</param>
        /// <param name="e">Arguments</param>
        private void OnDockPanelActiveContentChanged(object sender, EventArgs e)
        {
            IPrintable printableContext = GetPrintableContext();
            // Buttons are enabled only when the active content is printable and can print through
            // a PrintDocument or through its own custom dialogs; switching to non-printable
            // content, or to none, disables all three.
            bool enable = printableContext != null && (printableContext.PrintDocument != null || printableContext.CustomPrintEnable);
            mPrintTSB.Enabled = enable;
            mPrintPreviewTSB.Enabled = enable;
            mPageSetupTSB.Enabled = enable;
        }

        /// <summary>
        /// Handles the OnPrintDocumentConfiguration command
        /// </summary>
        /// <param name="sender">Sender of the event</param>
        /// <param name="e">Event args</param>
        [CommandHandler("PrintDocumentConfiguration")]
        public void OnPrintDocumentConfiguration(object sender, EventArgs e)
        {
            IPrintable printableContext = GetPrintableContext();
            if (printableContext == null)
            {
                return;
            }

            // A configurator is offered only when the PrintDocument itself provides one; a null
            // PrintDocument gives null here and falls through to the warning.
            IPrintConfiguratorProvider printConfiguratorProvider = printableContext.PrintDocument as IPrintConfiguratorProvider;
            if (printConfiguratorProvider != null && printConfiguratorProvider.PrintConfigurator != null)
            {
                printConfiguratorProvider.PrintConfigurator.ShowConfigurator();
            }
            else
            {
                StudioMessageBox.Show(LanguageResources.GetString("PrintConfigurationNotAvailable"), LanguageResources.GetString("Warning"), MessageBoxButtons.OK);
            }
        }

      
        /// <summary>
        /// Opens page setup for the active printable content, falling back to the content's custom
        /// dialog when it has no PrintDocument.
        /// </summary>
        [CommandHandler("DocumentPrintSetup")]
        public void OnDocumentPrintSetup(object sender, EventArgs e)
        {
            IPrintable printableContext = GetPrintableContext();
            if (printableContext == null)
            {
                return;
            }

            // If there is no PrintDocument we open the custom page setup dialog
            if (printableContext.PrintDocument == null)
            {
                // Content without a PrintDocument handles page setup itself, and the shared dialog
                // is left untouched.
                printableContext.ShowCustomPageSetupDialog();
                return;
            }

            // default printDocument settings
            PageSettings defaults = printableContext.PrintDocument == null ? null : printableContext.PrintDocument.DefaultPageSettings;

            // initialize page setup dialog
            mPageSetupDialog.Initialize(printableContext.PrintDocument.PrinterSettings, defaults, printableContext.PrintDocument);

            // Only on OK are the edited page and printer settings copied back to the document;
            // Cancel leaves it unchanged.
            if (mPageSetupDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
            {
                printableContext.PrintDocument.DefaultPageSettings = mPageSetupDialog.PageSettings;
                printableContext.PrintDocument.PrinterSettings = mPageSetupDialog.PrinterSettings;
            }
        }

        /// <summary>
        /// Handles the OnDocumentPrintPreview command
        /// </summary>
        /// <param name="sender">Sender of the event</param>
        /// <param name="e">Event args</param>
        [CommandHandler("DocumentPrintPreview")]
        public void OnDocumentPrintPreview(object sender, EventArgs e)
        {
            IPrintable printableContext = GetPrintableContext();
            if (printableContext == null)
            {
                return;
            }

            if (printableContext.PrintDocument == null)
            {
                printableContext.ShowCustomPrintPreviewDialog();
                return;
            }

            // A copy of the margins is kept so that the metric conversion below can be undone in
            // the finally block once the preview closes.
            Margins margin = (Margins)printableContext.PrintDocument.DefaultPageSettings.Margins.Clone();

            // ConvertMillimetersToInch changes the Margins object it is given and returns that
            // same object.
            if (mPageSetupDialog.IsMetric)
            {
                printableContext.PrintDocument.DefaultPageSettings.Margins = ConvertMillimetersToInch(printableContext.PrintDocument.DefaultPageSettings.Margins);
            }

            // Select the proper printrange
            if (printableContext.DataSelected)
            {
                // The range follows the content's selection state: Selection when data is
                // selected, otherwise AllPages.
                printableContext.PrintDocument.PrinterSettings.PrintRange = PrintRange.Selection;
            }
            else
            {
                printableContext.PrintDocument.PrinterSettings.PrintRange = PrintRange.AllPages;
            }

            using (StudioPrintPreviewDialog printPreviewDialog = new StudioPrintPreviewDialog(printableContext))
            {
                try
                {
                    printPreviewDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm());
                }
                catch (Exception)
                {
                    // Any exception thrown while showing the preview is reported to the user as a
                    // missing printer.
                    StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), LanguageResources.GetString("PrinterNotFound"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                finally
                {
                    // Restoration runs whether the preview closed normally or threw, but only when
                    // a conversion was done above.
                    if (mPageSetupDialog.IsMetric)
                    {
                        printableContext.PrintDocument.DefaultPageSettings.Margins = margin;
                    }
                }
            }
        }

        /// <summary>
        /// Handles the OnDocumentPrint command
        /// </summary>
        /// <param name="sender">Sender of the event</param>
        /// <param name="e">Event args</param>
        [CommandHandler("DocumentPrint")]
        public void OnDocumentPrint(object sender, EventArgs e)
        {
            IPrintable printableContext = GetPrintableContext();

            // Does nothing when no printable content is active or when a previous print is still
            // running.
            if (printableContext == null || mDocumentPrinting)
            {
                return;
            }

            // If there is no PrintDocument we open the custom print dialog
            if (printableContext.PrintDocument == null)
            {
                // The custom path returns before mDocumentPrinting is set, so the flag covers only
                // printing through a PrintDocument.
                printableContext.ShowCustomPrintDialog();
                return;
            }

            // Avoid double printing error
            mDocumentPrinting = true;

            // Used in case of error before printing
            Margins margin = (Margins)printableContext.PrintDocument.DefaultPageSettings.Margins.Clone();

            // Converted margins are written to the document before the print dialog opens, so both
            // the dialog and Print see the converted values.
            if (mPageSetupDialog.IsMetric)
            {
                Margins printerMargins = ConvertMillimetersToInch(printableContext.PrintDocument.DefaultPageSettings.Margins);
                printableContext.PrintDocument.DefaultPageSettings.Margins = printerMargins;
            }

            // The shared dialog is pointed at the current document each time, since the active
            // content may have changed since the last print.
            mPrintDialog.Document = printableContext.PrintDocument;
            mPrintDialog.UseEXDialog = true;

            // option selection displayed if print printableContext.DataSelected is true
            mPrintDialog.AllowSelection = printableContext.DataSelected;

            // Select the proper printrange
            if (printableContext.DataSelected)
            {
                printableContext.PrintDocument.PrinterSettings.PrintRange = PrintRange.Selection;
            }
            else
            {
                printableContext.PrintDocument.PrinterSettings.PrintRange = PrintRange.AllPages;
            }
            // The active form must be used from its own UI thread; called from another thread,
            // this throws before any dialog is shown.
            if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
            {
                throw new InvalidOperationException("Invoke required");
            }

            Form frm = ServicesManager.Get<IApplicationController>().GetActiveForm();
            if (mPrintDialog.ShowDialog(frm) == DialogResult.OK)
            {
                try
                {
                    // The current directory is switched to the user's Personal folder while Print
                    // runs, and the saved path is set back afterward.
                    string currentPath = Environment.CurrentDirectory;
                    Environment.CurrentDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal);

                    // Modification to print on the Printable Area
                    SetMargins(false);
                    // SetMargins shifts the margins by the printer's printable area offset just
                    // before printing, and RestoreMargins shifts them back right after, using the
                    // offsets recorded in LastPrintableArea.
                    printableContext.PrintDocument.Print();
                    // Runs only when Print returns without throwing; on an exception, the catch
                    // blocks report it and the finally block below handles the metric margin
                    // reset.
                    RestoreMargins(printableContext);
                    Environment.CurrentDirectory = currentPath;
                }
                catch (System.ComponentModel.Win32Exception w)
                {
                    // Win32 errors are logged before a generic process error message is shown;
                    // other exceptions are only reported to the user.
                    EventLogger.Instance.WriteException(w);
                    StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), LanguageResources.GetString("ProcessError"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                catch (Exception)
                {
                    StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), LanguageResources.GetString("UnknownProblemOccurred"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                finally
                {
                    // Puts back the copy taken before the metric conversion, whether printing
                    // succeeded or threw.
                    if (mPageSetupDialog.IsMetric)
                    {
                        printableContext.PrintDocument.DefaultPageSettings.Margins = margin;
                    }
                }
            }

            // Margins settings restoration in case of PrintDialog closing (Cancel)
            if (mPageSetupDialog.IsMetric)
            {
                // Reached after both OK and Cancel, so on the OK path the saved copy is assigned a
                // second time, which leaves the same result.
                printableContext.PrintDocument.DefaultPageSettings.Margins = margin;
            }
            // Cleared once the dialog and any printing are over, so the next DocumentPrint command
            // is accepted.
            mDocumentPrinting = false;
        }

        /// <summary>
        /// Handles the ChangeLanguage command
        /// </summary>
        /// <param name="sender">Sender of the event</param>
        /// <param name="args">Event args</param>
        [CommandHandler("ChangeLanguage")]
        public void ChangeLanguage(object sender, EventArgs args)
        {
            // ToolTips
            mPrintTSB.ToolTipText = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("Print"));
            // These formats match the constructor's, so after a language change the tooltips read
            // as they did at startup, with the ellipsis kept on Print and Page Setup.
            mPrintPreviewTSB.ToolTipText = string.Format(CultureInfo.InvariantCulture, "{0}", LanguageResources.GetString("PrintPreview"));
            mPageSetupTSB.ToolTipText = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("PageSetup"));
        }

        /// <summary>
        /// Disposes an object from resources.
        /// </summary>
        /// <param name="element">Element to dispose</param>
        private void DisposeObject(IDisposable element)
        {
            // The null check lets Dispose run again after the fields have already been set to
            // null.
            if (element != null)
            {
                element.Dispose();
            }
        }

        /// <summary>
        /// Clean my resource 
        /// </summary>
        /// <param name="disposing">True if the resources should be cleaned</param>
        protected override void Dispose(bool disposing)
        {
            // The try/finally makes base.Dispose run even if disposing a dialog or a button
            // throws.
            try
            {
                if (disposing)
                {
                    DisposeObject(mPrintDialog);
                    DisposeObject(mPageSetupDialog);

                    DisposeObject(mPrintTSB);
                    DisposeObject(mPrintPreviewTSB);
                    DisposeObject(mPageSetupTSB);

                    // Fields are nulled after disposal so the module no longer references the
                    // disposed objects.
                    mPrintDialog = null;
                    mPageSetupDialog = null;

                    mPrintTSB = null;
                    mPrintPreviewTSB = null;
                    mPageSetupTSB = null;
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Set page margins to printable area on true printer. 
        /// Warning: uses old margins calculation otherwise
        ///          PrintPreview margins includes printable area
        /// </summary>
        /// <param name="set">False to restore margins</param>
        private void SetMargins(bool set)
        {
            // The document comes from the active content rather than a parameter, so it is the
            // same content whose PrintDocument OnDocumentPrint gave to the dialog.
            IPrintable doc = GetPrintableContext();
            // The offsets come from the printer chosen in the print dialog and are truncated to
            // whole units.
            int X = (int)mPrintDialog.PrinterSettings.DefaultPageSettings.PrintableArea.X;
            int Y = (int)mPrintDialog.PrinterSettings.DefaultPageSettings.PrintableArea.Y;

            Margins tempMargins = doc.PrintDocument.DefaultPageSettings.Margins;
            Margins margins = new Margins(tempMargins.Left, tempMargins.Right, tempMargins.Top, tempMargins.Bottom);

            PageSettings ps = doc.PrintDocument.DefaultPageSettings;
            // A fresh Margins object is assigned so that the shifts below change it rather than
            // the document's previous Margins instance.
            ps.Margins = new Margins(margins.Left, margins.Right, margins.Top, margins.Bottom);

            // With Left 100 and X 25, Left becomes 75 and 25 is recorded; with Left 10, Left
            // becomes 0 and 10 is recorded, so RestoreMargins adds 10 back and returns it to 10.
            if (ps.Margins.Left - X < 0)
            {
                LastPrintableArea.Left = ps.Margins.Left;
                ps.Margins.Left = 0;
            }
            else
            {
                ps.Margins.Left -= X;
                LastPrintableArea.Left = X;
            }

            if (ps.Margins.Top - Y < 0)
            {
                LastPrintableArea.Top = ps.Margins.Top;
                ps.Margins.Top = 0;
            }
            else
            {
                ps.Margins.Top -= Y;
                LastPrintableArea.Top = Y;
            }

            // Right and bottom grow by the same offsets; with Right 100, Bottom 100, X 25 and Y
            // 20, they become 125 and 120, and 25 and 20 are recorded for the restore.
            ps.Margins.Right += (int)mPrintDialog.PrinterSettings.DefaultPageSettings.PrintableArea.X;
            ps.Margins.Bottom += (int)mPrintDialog.PrinterSettings.DefaultPageSettings.PrintableArea.Y;

            // Assigning the settings back makes the shifted margins the document's defaults for
            // the Print call.
            doc.PrintDocument.DefaultPageSettings = ps;
            LastPrintableArea.Right = (int)mPrintDialog.PrinterSettings.DefaultPageSettings.PrintableArea.X;
            LastPrintableArea.Bottom = (int)mPrintDialog.PrinterSettings.DefaultPageSettings.PrintableArea.Y;
        }

        /// <summary>
        /// Restores page margins
        /// </summary>
        /// <param name="doc">Document</param>
        private void RestoreMargins(IPrintable doc)
        {
            // Reverses SetMargins by adding the recorded left and top back and subtracting the
            // recorded right and bottom; the example above gives 75+25, 80+20, 125-25 and 120-20,
            // each back to 100.
            Margins tempMargins = doc.PrintDocument.DefaultPageSettings.Margins;
            doc.PrintDocument.DefaultPageSettings.Margins = new Margins(tempMargins.Left + LastPrintableArea.Left, tempMargins.Right - LastPrintableArea.Right, tempMargins.Top + LastPrintableArea.Top, tempMargins.Bottom - LastPrintableArea.Bottom);
        }

        /// <summary>
        /// Convert margins unit from mm to inch (mutiplication by 100 is set to be integer)
        /// </summary>
        /// <param name="margins">Initial margins</param>
        /// <returns>New margins in inch</returns>
        private Margins ConvertMillimetersToInch(Margins margins)
        {
            // Each side is multiplied by 100 and divided by 254 with integer division, so 254
            // becomes 100 and 100 becomes 39, dropping the fraction; the passed object is changed
            // in place.
            margins.Left = (margins.Left * 100) / 254;
            margins.Right = (margins.Right * 100) / 254;
            margins.Top = (margins.Top * 100) / 254;
            margins.Bottom = (margins.Bottom * 100) / 254;
            return margins;
        }

        /// <summary>
        /// Gets the IPrintable from the active document
        /// </summary>
        /// <returns>Null if the active document isn't a IPrintable</returns>
        private IPrintable GetPrintableContext()
        {
            // Returns null when there is no dock panel site, when the site is not a DockPanel, or
            // when the active content is not IPrintable; every command handler treats null as
            // nothing to do.
            if (!ExtenstionSites.Contains(KnownExtensionSites.DockPanel))
            {
                return null;
            }
            DockPanel dockPanel = ExtenstionSites[KnownExtensionSites.DockPanel] as DockPanel;

            if (dockPanel == null)
            {
                return null;
            }

            // The as-cast gives null both when nothing is active and when the active content does
            // not implement IPrintable.
            return dockPanel.ActiveContent as IPrintable;
        }
    }
}
