/*
 * Declares what a Windows Forms application controller provides: it holds the main and start-page
 * forms and can swap between them, reports closing and force-closing state, exposes a cancellable
 * OnClosing event and a status message, and applies a font to controls.
 */
namespace Studio.Infrastructure
{
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;

    #region IApplicationController

    /// <summary>
    /// Application Controller
    /// </summary>
    public interface IApplicationController
    {
        Form MainForm { get; set; }
        Form StartPageForm { get; set; }

        bool IsStartPageActive { get; }

        bool Close(bool force);
        bool Close();

        event EventHandler<CancelEventArgs> OnClosing;

        bool Closing { get; }
        bool IsForceClosing { get; }

        string StatusMessage { get; set; }
        void SwapMainForm();
        bool IsWindowBeingSwapped{get;}
        Form GetActiveForm();
        /// <summary>
        /// There are two overloads because Windows Forms menu entries are ToolStripItem objects,
        /// not Control instances.
        /// </summary>
        void SetFontNameAndFontSizeForControls(string fontName, float fontSize, params Control[] controls);
        void SetFontNameAndFontSizeForControls(string fontName, float fontSize, params ToolStripItem[] menuItems);
    }

    #endregion // IApplicationController
}
