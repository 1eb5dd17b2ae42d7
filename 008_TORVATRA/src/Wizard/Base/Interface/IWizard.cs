using System;
using System.Collections.Generic;

using TORVATRA.Helpers;


namespace TORVATRA.Wizard.Base.Interface
{
    /// <summary>
    /// The wizard host that holds the registered pages, keeps track of the current page and moves
    /// between pages.
    /// </summary>
    internal interface IWizard : IView
    {
        /// <summary>
        /// Raised around a page change, with the page concerned passed in the event argument.
        /// </summary>
        event EventHandler<EventArg<IWizardPage>> EnterPageEvent;
        event EventHandler<EventArg<IWizardPage>> LeavePageEvent;
        event EventHandler<EventArg<IWizardPage>> PageChangedEvent;

        /// <summary>
		/// Cancels the wizard.
		/// </summary>
		void Cancel();

		/// <summary>
		/// Finishes the wizard.
		/// </summary>
		void Finish();

		/// <summary>
		/// The collection of the pages
		/// </summary>
		ICollection<IWizardPage> Pages
		{
			// Pages join and leave this collection only through RegisterPage and UnregisterPage.
			get;
		}

        /// <summary>
        /// Gets the actual page
        /// </summary>
        IWizardPage ActualPage
        {
            // The page now shown; the navigation methods change it and raise the page events.
            get;
        }

        /// <summary>
		/// The next page
		/// </summary>
		/// <remarks>If current page is the last one then it throws exception.</remarks>
		void MoveNext();

		/// <summary>
		/// The previous page
		/// </summary>
		/// <remarks>If current page is the first one then it throws exception.</remarks>
		void MovePrevious();

		/// <summary>
		/// Move to the specified page
		/// </summary>
		/// <param name="page">Target page</param>
		void MoveTo(IWizardPage page);

		/// <summary>
		/// Move to the specified page
		/// </summary>
		/// <param name="pageName">Target page's name</param>
		void MoveTo(string pageName);

        /// <summary>
		/// Returns the specified page
		/// </summary>
		/// <param name="pageName">Target page's name</param>
		IWizardPage GetPage(string pageName);

		/// <summary>
		/// Tries to register the added page
		/// </summary>
		/// <param name="page">Valid page</param>
		void RegisterPage(IWizardPage page);

		/// <summary>
		/// Unregister the page
		/// </summary>
		/// <param name="page">Registered page</param>
		void UnregisterPage(IWizardPage page);

		/// <summary>
		/// Unregister the page
		/// </summary>
		/// <param name="pageName">Registered page's name</param>
		void UnregisterPage(string pageName);
    }
}
