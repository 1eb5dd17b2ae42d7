using System;
using System.Collections.Generic;

namespace TORVATRA.Wizard.Base.Interface
{
    /// <summary>
    /// Common view of the page
    /// </summary>
    public interface IView
    {
        /// <summary>
        /// Change the language
        /// </summary>
        void ChangeLanguage();
    }

    /// <summary>
    /// Interface for modelling the wizard page.
    /// </summary>
    public interface IWizardPage : IView
    {
        /// <summary>
        /// Raised when any button flag or text of the page changes, so the wizard can update its
        /// buttons.
        /// </summary>
        event EventHandler<EventArgs> PageStateChanged;

        /// <summary>
        /// The page name
        /// </summary>
        string PageName { get; }

        /// <summary>
        /// Next button activity flag
        /// </summary>
        bool NextEnabled { get; }

        /// <summary>
        /// Previous button activity flag
        /// </summary>
        bool PreviousEnabled { get; }

        /// <summary>
        /// Cancel button activity flag
        /// </summary>
        bool CancelEnabled { get; }

        /// <summary>
        /// Finish button activity flag
        /// </summary>
        bool FinishEnabled { get; }

        /// <summary>
        /// Save as template button activity flag
        /// </summary>
        bool SaveTemplateEnabled { get; }

        /// <summary>
        /// Next button visibility flag
        /// </summary>
        bool NextVisible { get; }

        /// <summary>
        /// Previous button visibility flag
        /// </summary>
        bool PreviousVisible { get; }

        /// <summary>
        /// Cancel button visibility flag
        /// </summary>
        bool CancelVisible { get; }

        /// <summary>
        /// Finish button visibility flag
        /// </summary>
        bool FinishVisible { get; }

        /// <summary>
        /// LanguageSelect button visibility flag
        /// </summary>
        bool LanguageVisible { get; }

        /// <summary>
        /// About button visibility flag
        /// </summary>
        bool AboutVisible { get; }

        /// <summary>
        /// Options button visibility flag
        /// </summary>
        bool OptionVisible { get; }

        /// <summary>
        /// Save as template button visibility flag
        /// </summary>
        bool SaveTemplateVisible { get; }

        /// <summary>
        /// Next button text
        /// </summary>
        string NextText { get; }

        /// <summary>
        /// About button text
        /// </summary>
        string AboutText { get; }

        /// <summary>
        /// Cancel button text
        /// </summary>
        string CancelText { get; }

        /// <summary>
        /// Reset to default valus
        /// </summary>
        void ResetPage();

        /// <summary>
        /// Validates the page.
        /// </summary>
        /// <returns>True if the data on the page is validated.</returns>
        bool ValidatePage();

        /// <summary>
        /// Method what will be called when the page load
        /// </summary>
        /// <param name="previous">Previous page's name</param>
        void EnterPage(string previous);

        /// <summary>
        /// Method what will be called when the page change
        /// </summary>
        void LeavePage();

        /// <summary>
        /// The next page's name
        /// </summary>
        string Next { get; }

        /// <summary>
        /// The previous page's name
        /// </summary>
        string Previous { get; }

        /// <summary>
        /// Collection of the next pages.
        /// </summary>
        Dictionary<string, bool> NextPages { get; set; }
    }
}
