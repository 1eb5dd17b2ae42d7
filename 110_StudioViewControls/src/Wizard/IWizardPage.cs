/*
 * Declares a disposable wizard page with an index, identifier and title, lifecycle calls to
 * initialize, show and hide it, and flags for enabling and showing each navigation button.
 */
using System;

namespace Studio.View.Controls.Wizard
{
	public interface IWizardPage : IDisposable
	{
		#region Properties
		int Index
		{
			get;
			set;
		}

		string Id
		{
			get;
		}

		string PageTitle
		{
			get;
		}
		#endregion

		#region Interface
		void Initialize();
		void ShowPage();
		void HidePage();
		#endregion

		#region Visibility Control
		bool Visible { get; set; }

		bool ForwardEnable { get; }

		bool BackwardEnable { get; }

		bool BackToMainPageEnable { get; }

		bool CancelEnable { get; }

		bool ForwardVisible { get; }

		bool BackwardVisible { get; }

		bool BackToMainPageVisible { get; }

		bool CancelVisible { get; }

		bool IsTemporary { get; }
		#endregion
	}
}
