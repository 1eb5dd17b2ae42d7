/*
 * Shows a modal progress window for a background operation and moves every UI update onto the
 * thread that owns the controls, so the setters can be called from any thread. The static Create
 * overloads choose an owner form, rebuild the call on that form's thread when needed, and fill in
 * defaults. The constructor then builds the controls and a presenter around the worker. Start
 * shows the dialog modally, OnShown starts the presenter, and Start returns the presenter's
 * IsSucceeded after the dialog closes. Button clicks pass the user's answer to the presenter.
 * OnClosing turns a close request made while work runs into a cancellation or a No answer instead
 * of closing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;

using Studio.Infrastructure;
using Studio.MsgBox;
using Studio.View.Library;
using Studio.Data.Facade;

namespace Studio.View.Controls.Dialog
{
	public class ProgressDialog : System.Windows.Forms.Form, IProgessDialogView, IView
	{
		#region Creator

		/// <summary>
		/// Matches the full Create overload so that the whole call can be invoked again on the
		/// owner form's thread.
		/// </summary>
		private delegate ProgressDialog CreateDelegate(IWin32Window ownerForm, string name, string label, BackgroundChoiceButtons buttons, IBackgroundOperation worker, bool autoClose, bool closeOnCancel, bool blockMessagesWhenCancellationPending, bool closeOnCancelled);

		/// <summary>
		/// Matches Start(Form) so that Start can be invoked again on the parent's thread.
		/// </summary>
		private delegate bool DelegatePvoidRbool(Form parent);

		/// <summary>
		/// When owner is not a Form, the active form from the application controller is used, but
		/// only if any form is open; otherwise the dialog has no owner. If the owner needs
		/// invoking, the entire call runs again on its thread, so the dialog is created on the
		/// owner's UI thread.
		/// </summary>
		public static ProgressDialog Create(IWin32Window owner, string name, string label, BackgroundChoiceButtons buttons, IBackgroundOperation worker, bool autoClose, bool closeOnCancel, bool blockMessagesWhenCancellationPending, bool closeOnCancelled)
		{
			Form ownerForm = owner as Form;
			if (ownerForm == null)
			{
				ownerForm = Application.OpenForms.Count > 0 ? ServicesManager.Get<IApplicationController>().GetActiveForm() : null;
			}

			if (ownerForm != null && ownerForm.InvokeRequired)
			{
				return (ProgressDialog)ownerForm.Invoke(new CreateDelegate(ProgressDialog.Create), ownerForm, name, label, buttons, worker, autoClose, closeOnCancel, blockMessagesWhenCancellationPending, closeOnCancelled);
			}

			// With YesIgnore, closeOnCancelled is forced to true whatever the caller passed.
			if (buttons == BackgroundChoiceButtons.YesIgnore)
			{
				return new ProgressDialog(ownerForm, name, label, buttons, worker, autoClose, closeOnCancel, blockMessagesWhenCancellationPending, true); // YesIgnore is a question yes+ignore, so closeOnCancelled has no sense
			}

			return new ProgressDialog(ownerForm, name, label, buttons, worker, autoClose, closeOnCancel, blockMessagesWhenCancellationPending, closeOnCancelled);
		}

		public static ProgressDialog Create(string name, string label, BackgroundChoiceButtons buttons, IBackgroundOperation worker, bool autoClose, bool closeOnCancel, bool blockMessagesWhenCancellationPending, bool closeOnCancelled)
		{
			return Create(null, name, label, buttons, worker, autoClose, closeOnCancel, blockMessagesWhenCancellationPending, closeOnCancelled);
		}


		/// <summary>
		/// These overloads default to closeOnCancel false and to blocking messages while
		/// cancellation is pending, with closeOnCancelled true.
		/// </summary>
		public static ProgressDialog Create(IWin32Window owner, string name, string label, BackgroundChoiceButtons buttons, IBackgroundOperation worker, bool autoClose)
		{
			return Create(owner, name, label, buttons, worker, autoClose, false, true, true);
		}

		public static ProgressDialog Create(string name, string label, BackgroundChoiceButtons buttons, IBackgroundOperation worker, bool autoClose)
		{
			return Create(null, name, label, buttons, worker, autoClose, false, true, true);
		}

		/// <summary>
		/// These use the Cancel button set and keep the caller's closeOnCancel.
		/// </summary>
		public static ProgressDialog Create(IWin32Window owner, string name, string label, IBackgroundOperation worker, bool autoClose, bool closeOnCancel)
		{
			return Create(owner, name, label, BackgroundChoiceButtons.Cancel, worker, autoClose, closeOnCancel, true, true);
		}

		public static ProgressDialog Create(string name, string label, IBackgroundOperation worker, bool autoClose, bool closeOnCancel)
		{
			return Create(null, name, label, BackgroundChoiceButtons.Cancel, worker, autoClose, closeOnCancel, true, true);
		}


		/// <summary>
		/// These chain through the autoClose overloads with Cancel buttons, so closeOnCancel ends
		/// up false.
		/// </summary>
		public static ProgressDialog Create(IWin32Window owner, string name, string label, IBackgroundOperation worker, bool autoClose)
		{
			return Create(owner, name, label, BackgroundChoiceButtons.Cancel, worker, autoClose);
		}

		public static ProgressDialog Create(string name, string label, IBackgroundOperation worker, bool autoClose)
		{
			return Create(null, name, label, BackgroundChoiceButtons.Cancel, worker, autoClose);
		}


		/// <summary>
		/// These are the shortest forms: Cancel buttons, autoClose false and closeOnCancel false.
		/// </summary>
		public static ProgressDialog Create(IWin32Window owner, string name, string label, IBackgroundOperation worker)
		{
			return Create(owner, name, label, worker, false);
		}

		public static ProgressDialog Create(string name, string label, IBackgroundOperation worker)
		{
			return Create(null, name, label, worker, false);
		}

		#endregion

		#region Private members

		private Form mOwnerForm;
		/// <summary>
		/// True while Yes/No buttons wait for an answer; OnClosing then supplies No instead of
		/// closing.
		/// </summary>
		private bool mWaitingForChose;
		/// <summary>
		/// True once work has ended (set from ChangeWorksLT), so that a Cancel click only closes
		/// and does not count as a cancellation.
		/// </summary>
		private bool mButtonCancelCloseMode;
		private DateTime mStartTime;
		private bool mShowWaitCursor;
		private bool mAutoCloseOnError;
		private bool mCloseOnCancel;
		/// <summary>
		/// Set by a Cancel click during work, so that OnClosing treats the close as a cancel even
		/// if IsWorking is already false by then; OnClosing resets it.
		/// </summary>
		private bool mOperationCancelled;
		private ProgressDialogPresenter mPresenter;

		/// <summary>
		/// Serializes OnClosing.
		/// </summary>
		private object lockObj = new object();
		bool mAutoClose = true;
		/// <summary>
		/// When false, the next close with Cancel visible is swallowed without cancelling the
		/// presenter and the flag goes back to true; only YesContinueAll clears it.
		/// </summary>
		bool mCancelOnNo = true;
		bool mBlockMessagesWhenCancellationPending = true;
		bool mCloseOnCancelled = true;
		/// <summary>
		/// Button set given at creation; Yes, No and Ignore clicks restore it after the answer is
		/// passed on.
		/// </summary>
		BackgroundChoiceButtons mButtons = BackgroundChoiceButtons.YesIgnore;

		#endregion

		/// <summary>
		/// Builds the controls only, leaving the presenter null; a subclass using it must call
		/// InitializeMembers before it uses Label, Works, Start or the choice buttons.
		/// </summary>
		protected ProgressDialog() : base()
		{
			InitializeComponent();
		}

		/// <summary>
		/// CreateControls must run first because InitializeMembers writes to the image list, the
		/// label and the buttons.
		/// </summary>
		protected ProgressDialog(Form ownerForm, string name, string label, BackgroundChoiceButtons buttons, IBackgroundOperation worker, bool autoClose, bool closeOnCancel, bool blockMessagesWhenCancellationPending, bool closeOnCancelled)
			: base()
		{
			CreateControls();
			InitializeMembers(ownerForm, name, label, buttons, worker, autoClose, closeOnCancel, blockMessagesWhenCancellationPending, closeOnCancelled);
		}

		/// <summary>
		/// Overrides may build a different layout, but InitializeMembers and the other members
		/// still expect every control field to be set.
		/// </summary>
		protected virtual void CreateControls()
		{
			InitializeComponent();
		}

		/// <summary>
		/// The presenter is created before AllowChoice because AllowChoiceLT reads IsWorking.
		/// ControlBox stays only for Cancel, CancelOk and CancelYesNo, so the title-bar close is
		/// offered only when a Cancel button exists.
		/// </summary>
		protected void InitializeMembers(System.Windows.Forms.Form ownerForm, string name, string label, BackgroundChoiceButtons buttons, IBackgroundOperation worker, bool autoClose, bool closeOnCancel, bool blockMessagesWhenCancellationPending, bool closeOnCancelled)
		{
			mOwnerForm = ownerForm;

			mImageList.Images.AddRange(new System.Drawing.Image[]
			{
				Properties.Resources.Info_16x16_72,
				Properties.Resources.Warning_16x16_72,
				Properties.Resources.Error_16x16_72
			});

			mButtons = buttons;
			mBlockMessagesWhenCancellationPending = blockMessagesWhenCancellationPending;
			mCloseOnCancelled = closeOnCancelled;
			mCloseOnCancel = closeOnCancel;
			mPresenter = CreatePresenter(worker);
			mAutoClose = autoClose;
			mLabel.Text = label;
			Text = name;
			ShowLogPane(false);
			AllowChoice(buttons);
			if (buttons != BackgroundChoiceButtons.Cancel
				&& buttons != BackgroundChoiceButtons.CancelOk
				&& buttons != BackgroundChoiceButtons.CancelYesNo)
			{
				ControlBox = false;
			}

			if (!DesignMode)
			{
				ChangeLanguage(LanguageResources.Manager);
			}
		}

		/// <summary>
		/// Virtual factory, so a subclass can supply its own presenter for the same worker.
		/// </summary>
		protected virtual ProgressDialogPresenter CreatePresenter(IBackgroundOperation worker)
		{
			return new ProgressDialogPresenter(this, worker);
		}

		/// <summary>
		/// The presenter is disposed together with the form.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
				if (mPresenter != null)
				{
					mPresenter.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Gives subclasses the message table, label and icon so they can change the layout.
		/// </summary>
		protected TableLayoutPanel MessageTableLayoutPanel
		{
			get
			{
				return mMessageTLP;
			}
		}

		protected Label MessageLabel
		{
			get
			{
				return mLabel;
			}
		}

		protected PictureBox MessagePictureBox
		{
			get
			{
				return mPictureBox;
			}
		}

		public bool Start()
		{
			return Start(null);
		}

		/// <summary>
		/// Falls back to the owner form and moves the call to its thread. It then shows the dialog
		/// modally and blocks until the dialog closes, so IsSucceeded is read only after the
		/// operation has ended or been cancelled.
		/// </summary>
		public bool Start(Form parent)
		{
			if (parent == null)
			{
				parent = mOwnerForm;
			}
			if (parent != null && parent.InvokeRequired)
			{
				return (bool)parent.Invoke(new DelegatePvoidRbool(Start), parent);
			}
			mProgressBar.Visible = true;
			ShowDialog(parent);
			return mPresenter.IsSucceeded;
		}

		/// <summary>
		/// The getter always returns 0, as do those of Maximum and Minimum; only the setters act,
		/// each moved onto the progress bar's thread.
		/// </summary>
		public int Value
		{
			get
			{
				return 0;
			}
			set
			{
				if (mProgressBar.InvokeRequired)
				{
					object[] args = { value };
					mProgressBar.Invoke(new Action<int>(this.SetValueLT), args);
					return;
				}
				SetValueLT(value);
			}
		}

		/// <summary>
		/// Read only by ChangeWorksLT, which then shows the wait cursor while work runs and the
		/// default cursor once it stops.
		/// </summary>
		public bool ShowWaitCursor
		{
			get
			{
				return mShowWaitCursor;
			}
			set
			{
				mShowWaitCursor = value;
			}
		}

		public bool AutoClose
		{
			get
			{
				return mAutoClose;
			}
			set
			{
				mAutoClose = value;
			}
		}

		/// <summary>
		/// Turning this on also turns AutoClose on; turning it off leaves AutoClose as it is.
		/// </summary>
		public bool AutoCloseOnErrorFinish
		{
			get
			{
				return mAutoCloseOnError;
			}
			set
			{
				mAutoCloseOnError = value;

				if (mAutoCloseOnError)
				{
					mAutoClose = true;
				}
			}
		}

		public bool CloseOnCancel
		{
			get
			{
				return mCloseOnCancel;
			}
			set
			{
				mCloseOnCancel = value;
			}
		}

		public bool CloseOnCanceled
		{
			get
			{
				return mCloseOnCancelled;
			}
			set
			{
				mCloseOnCancelled = value;
			}
		}

		public int Maximum
		{
			get
			{
				return 0;
			}
			set
			{
				if (mProgressBar.InvokeRequired)
				{
					object[] args = { value };
					mProgressBar.Invoke(new Action<int>(this.SetMaximumLT), args);
					return;
				}
				SetMaximumLT(value);
			}
		}

		public int Minimum
		{
			get
			{
				return 0;
			}
			set
			{
				if (mProgressBar.InvokeRequired)
				{
					object[] args = { value };
					mProgressBar.Invoke(new Action<int>(this.SetMinimumLT), args);
					return;
				}
				SetMinimumLT(value);
			}
		}

		/// <summary>
		/// The getter always returns an empty string. The setter drops text while cancellation is
		/// pending if blocking was asked for at creation, so progress text cannot overwrite the
		/// cancelling state; any text it accepts is also logged.
		/// </summary>
		[System.ComponentModel.Browsable(false)]
		public string Label
		{
			get
			{
				return string.Empty;
			}
			set
			{
				if (mBlockMessagesWhenCancellationPending && mPresenter.IsCancellationPending)
				{
					return;
				}
				if (mLabel.InvokeRequired)
				{
					object[] args = { value };
					mLabel.Invoke(new Action<string>(this.SetLabelLT), args);
					return;
				}
				SetLabelLT(value);
			}
		}

		/// <summary>
		/// The getter returns false in the designer without asking the presenter. Setting it to
		/// false runs the end-of-work handling in ChangeWorksLT, which may close the dialog.
		/// </summary>
		[System.ComponentModel.Browsable(false)]
		public bool Works
		{
			get
			{
				if (DesignMode)
				{
					return false;
				}
				return mPresenter.IsWorking;
			}
			set
			{
				if (InvokeRequired)
				{
					object[] args = { value };
					Invoke(new Action<bool>(this.ChangeWorksLT), args);
					return;
				}
				this.ChangeWorksLT(value);
			}
		}

		public void MarqueeStart()
		{
			if (mProgressBar.InvokeRequired)
			{
				mProgressBar.Invoke(new MethodInvoker(this.MarqueeStartLT));
				return;
			}
			this.MarqueeStartLT();
		}

		public void AllowChoice(BackgroundChoiceButtons buttons)
		{
			if (InvokeRequired)
			{
				object[] args = { buttons };
				Invoke(new Action<BackgroundChoiceButtons>(this.AllowChoiceLT), args);
				return;
			}
			this.AllowChoiceLT(buttons);
		}

		/// <summary>
		/// The getter always returns Asterisk; the setter maps the value through SetIconLT.
		/// </summary>
		internal MessageBoxIcon Image
		{
			get
			{
				return MessageBoxIcon.Asterisk;
			}
			set
			{
				if (mPictureBox.InvokeRequired)
				{
					object[] args = { value };
					mPictureBox.Invoke(new Action<MessageBoxIcon>(this.SetIconLT), args);
					return;
				}
				SetIconLT(value);
			}
		}

		/// <summary>
		/// Switches from marquee to blocks so the value is drawn. A value outside Minimum..Maximum
		/// makes the ProgressBar setter throw, and the bar falls back to marquee instead. Reaching
		/// Maximum also does: with Maximum 100, setting 100 shows marquee. MarqueeStart runs here
		/// on the owning thread and takes the same lock again, which is re-entrant for that thread.
		/// </summary>
		private void SetValueLT(int value)
		{
			lock (mProgressBar)
			{
				if (mProgressBar.Style == ProgressBarStyle.Marquee)
				{
					mProgressBar.Style = ProgressBarStyle.Blocks;
				}
				try
				{
					mProgressBar.Value = value;
				}
				catch
				{
					MarqueeStart();
				}
				if (mProgressBar.Value == mProgressBar.Maximum)
				{
					MarqueeStart();
				}
			}
		}

		/// <summary>
		/// Writes only when the value changes.
		/// </summary>
		private void SetMaximumLT(int value)
		{
			if (mProgressBar.Maximum != value)
			{
				lock (mProgressBar)
				{
					mProgressBar.Maximum = value;
				}
			}
		}

		private void SetMinimumLT(int value)
		{
			if (mProgressBar.Minimum != value)
			{
				lock (mProgressBar)
				{
					mProgressBar.Minimum = value;
				}
			}
		}

		private void SetLabelLT(string value)
		{
			SetMessage(value, true);
		}

		/// <summary>
		/// Works like the Label setter, but the text is not logged and is not blocked while
		/// cancellation is pending.
		/// </summary>
		public void SetLabelWithoutLog(string message)
		{
			if (InvokeRequired)
			{
				object[] args = { message };
				mLabel.Invoke(new Action<string>(this.SetLabelWithoutLog), args);
				return;
			}
			SetMessage(message, false);
		}

		/// <summary>
		/// MaximumSize is pinned to the current size while the text changes, so the auto-sized form
		/// cannot grow to fit it, and is then restored. Text of 10000 characters or more leaves the
		/// label unchanged but is still logged when asked.
		/// </summary>
		private void SetMessage(string message, bool withLogMessage)
		{
			Size previousSize = MaximumSize;
			MaximumSize = Size; // To limit label size ;-)
			if (message.Length < 10000) // To prevent graphic errors with too big messages!
			{
				lock (mLabel)
				{
					mLabel.Text = message;
				}
			}
			if (withLogMessage)
			{
				LogMessage(message);
			}
			MaximumSize = previousSize;
		}

		/// <summary>
		/// Messages of up to eight non-empty lines become one row with their text unchanged. Longer
		/// ones are cut into rows of eight lines each, so 20 lines give ceil(20/8) = 3 rows of 8, 8
		/// and 4. Each row is stamped with the time in hundredths of a second. A sorted grid is
		/// sorted again, then scrolled to the index that Rows.Add returned for the last row.
		/// </summary>
		public void LogMessage(string message)
		{
			if (mHistoryDataGridView.InvokeRequired)
			{
				object[] args = { message };
				mHistoryDataGridView.Invoke(new Action<string>(this.LogMessage), args);
				return;
			}

			int lineNumber = 8;

			// Splitting on CR and LF with empty entries removed counts a CRLF as one break and
			// drops blank lines.
			string[] lines = message.Split(new char[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);
			int lastIndex = 0;
			if (lines.Length <= lineNumber)
			{
				lastIndex = mHistoryDataGridView.Rows.Add(new object[] { DateTime.Now.ToString("HH:mm:ss.ff"), message });
			}
			else
			{
				int nbNewRows = (int)Math.Ceiling((double)lines.Length / lineNumber);
				for (int i = 0; i < nbNewRows; i++)
				{
					System.Text.StringBuilder sb = new System.Text.StringBuilder();
					for (int j = 0; j < lineNumber; j++)
					{
						int partialIndex = i * lineNumber + j;
						if (partialIndex < lines.Length)
						{
							sb.Append(lines[partialIndex] + Environment.NewLine);
						}
					}
					// Every chunk holds at least one line, so a trailing newline always exists;
					// cutting it keeps the cell from ending in a blank line.
					int indexRC = sb.ToString().LastIndexOf(Environment.NewLine);
					sb.Remove(indexRC, Environment.NewLine.Length);

					lastIndex = mHistoryDataGridView.Rows.Add(new object[] { DateTime.Now.ToString("HH:mm:ss.ff"), sb.ToString() });
				}
			}
			if (mHistoryDataGridView.SortedColumn != null)
			{
				mHistoryDataGridView.Sort(mHistoryDataGridView.SortedColumn, mHistoryDataGridView.SortOrder == SortOrder.Ascending ? System.ComponentModel.ListSortDirection.Ascending : System.ComponentModel.ListSortDirection.Descending);
			}
			mHistoryDataGridView.FirstDisplayedScrollingRowIndex = lastIndex;
			ResumeLayout(true);
		}

		/// <summary>
		/// Size to restore when the log pane is hidden again; ShowLogPane(true) records it before
		/// growing the form.
		/// </summary>
		Size mProgressDialogSizeBeforeResizing;

		/// <summary>
		/// Showing the pane makes the border sizable, docks the message table to the top and lets
		/// the grid fill the rest. Hiding it reverses that, applies the recorded size as both
		/// minimum and size, and turns AutoSize back on.
		/// </summary>
		protected void ShowLogPane(bool show)
		{
			Update();

			mHistoryDataGridView.Visible = show;
			mCopyButton.Visible = show;

			if (show)
			{
				mProgressDialogSizeBeforeResizing = Size;
				FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
				mLogCheckBox.Image = global::Studio.View.Controls.Properties.Resources.FillUpHS;
				mLogCheckBox.Text = LanguageResources.GetString("HideDetails");
				mMessageTLP.Dock = DockStyle.Top;
				mHistoryDataGridView.Dock = DockStyle.Fill;
				// The form grows by 150 pixels to make room for the history grid, and that size
				// becomes the minimum. It also widens to the button row, which now shows Copy, and
				// keeps that width when the log is hidden again.
				Width += Math.Max(0, mButtonsTLB.PreferredSize.Width - ClientSize.Width);
				mProgressDialogSizeBeforeResizing.Width = Width;
				Height += 150;
				AutoSize = false;
				MinimumSize = Size;
			}
			else
			{
				FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
				mLogCheckBox.Image = global::Studio.View.Controls.Properties.Resources.FillDownHS;
				mLogCheckBox.Text = LanguageResources.GetString("ShowDetails");
				mMessageTLP.Dock = DockStyle.Fill;
				mHistoryDataGridView.Dock = DockStyle.Bottom;
				MinimumSize = mProgressDialogSizeBeforeResizing;
				Size = mProgressDialogSizeBeforeResizing;
				AutoSize = true;
			}
		}

		/// <summary>
		/// Every row is selected first because GetClipboardContent copies only selected cells;
		/// nothing is set when it returns null.
		/// </summary>
		private void CopyLogToClipborad()
		{
			mHistoryDataGridView.SelectAll();
			DataObject dataObj = mHistoryDataGridView.GetClipboardContent();
			if (dataObj != null)
			{
				ClipboardWrapper.SetDataObject(dataObj);
			}
		}

		/// <summary>
		/// The previous image is disposed before it is replaced. Only Error and Warning have their
		/// own images; every other value, Asterisk included, shows the info image.
		/// </summary>
		private void SetIconLT(MessageBoxIcon value)
		{
			if (mPictureBox.Image != null)
			{
				mPictureBox.Image.Dispose();
			}

			switch (value)
			{
				case MessageBoxIcon.Error:
					mPictureBox.Image = global::Studio.View.Controls.Properties.Resources.Error_32x32_72;
					break;
				case MessageBoxIcon.Warning:
					mPictureBox.Image = global::Studio.View.Controls.Properties.Resources.Warning_32x32_72;
					break;
				default:
					mPictureBox.Image = global::Studio.View.Controls.Properties.Resources.Info_32x32_72;
					break;
			}

		}

		private void MarqueeStartLT()
		{
			lock (mProgressBar)
			{
				mProgressBar.Style = ProgressBarStyle.Marquee;
			}
		}

		/// <summary>
		/// cancelMode true means work is running: the button reads Abort and the bar shows. False
		/// makes the button read Close and enables it again, since OnClosing disables it after
		/// asking to cancel.
		/// </summary>
		private void ChangeWorksLT(bool cancelMode)
		{
			mButtonCancelCloseMode = !cancelMode;
			mButtonCancel.Text = LanguageResources.GetString(cancelMode ? "Abort" : "Close");
			if (!cancelMode && !mButtonCancel.Enabled)
			{
				mButtonCancel.Enabled = true;
			}
			if (mShowWaitCursor)
			{
				if (cancelMode)
				{
					ChangeMouseCursor(Cursors.WaitCursor);
				}
				else
				{
					ChangeMouseCursor(Cursors.Default);
				}
			}
			mProgressBar.Visible = cancelMode;
			SetIconLT(mPresenter.StatusIcon);

			if (!cancelMode)
			{
				if (mAutoClose)
				{
					// Any run without errors closes here, so a cancelled run that had no errors
					// closes even when closeOnCancelled is false. A cancelled run with errors,
					// closeOnCancelled false and AutoCloseOnErrorFinish false stays open with only
					// the Close button.
					if ((mPresenter.IsCanceled && mCloseOnCancelled) || (mPresenter.HasErrors && mAutoCloseOnError) || !mPresenter.HasErrors)
					{
						Close();
					}
					else
					{
						AllowChoice(BackgroundChoiceButtons.Cancel);
					}
				}
				else
				{
					AllowChoice(BackgroundChoiceButtons.Cancel);
				}
			}
		}

		/// <summary>
		/// Sets which buttons show for a set, which one Escape triggers, and the cursor. RenameSkip
		/// counts as a choice and shows Rename, Skip, the for-all box and Cancel. CancelYesNo also
		/// shows Cancel, and because the cancel branch comes first, Cancel becomes the Escape
		/// button and mCancelOnNo is left untouched. A set matching none of the flags hides every
		/// button and shows the wait cursor.
		/// </summary>
		private void AllowChoiceLT(BackgroundChoiceButtons buttons)
		{
			// CancelYesNo sets yesNo and cancel together, so Yes, No and Cancel are all shown.
			bool yesNo = (buttons == BackgroundChoiceButtons.CancelYesNo ||
				buttons == BackgroundChoiceButtons.CancelOk ||
				buttons == BackgroundChoiceButtons.YesContinue ||
				buttons == BackgroundChoiceButtons.YesContinueAll);

			bool yesIgnore = (buttons == BackgroundChoiceButtons.YesIgnore
				|| buttons == BackgroundChoiceButtons.YesContinueIgnoreAll);

			bool cancel = (buttons == BackgroundChoiceButtons.Cancel || buttons == BackgroundChoiceButtons.CancelOk || buttons == BackgroundChoiceButtons.CancelYesNo || buttons == BackgroundChoiceButtons.RenameSkip);
			bool renameSkip= buttons== BackgroundChoiceButtons.RenameSkip;
            bool hasChoice = yesNo || yesIgnore || renameSkip;
			// Only Yes/No sets wait for an answer that OnClosing can give, so YesIgnore and
			// RenameSkip are never answered No there.
			mWaitingForChose = yesNo;

			if (hasChoice)
			{
				SetIconLT(MessageBoxIcon.Warning);
			}
			
			// The bar is hidden whenever a choice is shown; otherwise it follows IsWorking.
			mProgressBar.Visible = !hasChoice && mPresenter.IsWorking;
			mButtonYes.Visible = yesNo;
			mButtonRename.Visible =renameSkip;
			mButtonNo.Visible = yesNo;
			mButtonIgnore.Visible = yesIgnore;
			mButtonCancel.Visible = cancel;

			mButtonSkip.Visible = renameSkip;
			mCheckBoxSkipChoice.Visible = renameSkip;
			// The button row spans the message table up to its fixed 7-pixel last column, a span that
			// Mono's table leaves out of its preferred width: the table is kept as wide as the row.
			mMessageTLP.MinimumSize = new Size(Math.Max(mMessageTLP.MinimumSize.Width, mButtonsTLB.PreferredSize.Width), mMessageTLP.MinimumSize.Height);
			
			if (cancel)
			{
				ChangeMouseCursor(Cursors.Default);
				CancelButton = mButtonCancel;
				mButtonCancel.Focus();
			}
			else if (yesNo)
			{
				// YesContinueAll is the only set that makes the next close skip the cancel
				// request.
				mCancelOnNo = (buttons != BackgroundChoiceButtons.YesContinueAll);
				ChangeMouseCursor(Cursors.Default);
				CancelButton = mButtonNo;
				mButtonNo.Focus();
			}
			else if (yesIgnore)
			{
				ChangeMouseCursor(Cursors.Default);
				CancelButton = mButtonIgnore;
				mButtonIgnore.Focus();
			}
			else
			{
				CancelButton = null;
				ChangeMouseCursor(Cursors.WaitCursor);
			}
		}

		/// <summary>
		/// The owner's cursor changes too, but only when the call is already on its thread; from
		/// another thread only the dialog's cursor changes.
		/// </summary>
		private void ChangeMouseCursor(Cursor cursor)
		{
			Cursor = cursor;
			if (mOwnerForm != null && !mOwnerForm.InvokeRequired)
			{
				mOwnerForm.Cursor = cursor;
			}
		}

		/// <summary>
		/// The presenter starts only once the dialog is on screen, after the current sizes are
		/// locked in as minimums for the message table and the form. base.OnShown runs even if
		/// Start throws.
		/// </summary>
		protected override void OnShown(EventArgs e)
		{
			if (DesignMode)
			{
				base.OnShown(e);
				return;
			}

			try
			{
				mMessageTLP.MinimumSize = mMessageTLP.Size;
				mStartTime = DateTime.Now;
				MinimumSize = Size;
				mPresenter.Start();
			}
			finally
			{
				base.OnShown(e);
			}
		}

		/// <summary>
		/// While AutoSize is on, each size change re-centres the dialog: on the owner if it is
		/// visible and not minimised, otherwise on the screen. With the log pane shown, AutoSize is
		/// off, so resizing by the user does not move the dialog.
		/// </summary>
		protected override void OnSizeChanged(EventArgs e)
		{
			if (DesignMode)
			{
				base.OnSizeChanged(e);
				return;
			}

			try
			{
				base.OnSizeChanged(e);
			}
			finally
			{
				if (AutoSize)
				{
					if (Owner != null && Owner.Visible && !(Owner.WindowState == FormWindowState.Minimized))
					{
						CenterToParent();
					}
					else
					{
						CenterToScreen();
					}
				}
			}
		}

		/// <summary>
		/// Virtual so subclasses can translate their own controls. The log toggle gets the show
		/// text, which matches the collapsed pane that InitializeMembers sets up.
		/// </summary>
		public virtual void ChangeLanguage(IResourceManager rm)
		{
			mButtonCancel.Text = rm.GetString("Abort");
			mButtonNo.Text = rm.GetString("&No");
			mButtonYes.Text = rm.GetString("&Yes");
			mButtonRename.Text = rm.GetString("Rename");
			mButtonSkip.Text = rm.GetString("Skip");
			mCheckBoxSkipChoice.Text = rm.GetString("DoThisForAllElements");
			mButtonIgnore.Text = rm.GetString("&Ignore");
			mDateTimeColumn.HeaderText = rm.GetString("Time");
			mMessageColumn.HeaderText = rm.GetString("Message");
			mCopyButton.Text = rm.GetString("&Copy");
			mLogCheckBox.Text = rm.GetString("ShowDetails");
		}

		#region Evenements

		/// <summary>
		/// During work the click marks a cancellation; in close mode it only closes. OnClosing
		/// decides what actually happens.
		/// </summary>
		private void OnButtonCancelClick(object sender, EventArgs e)
		{
			if (!mButtonCancelCloseMode)
			{
				mOperationCancelled = true;
			}
			Close();
		}

		/// <summary>
		/// mWaitingForChose is cleared after AllowChoiceLT because that call sets it again for
		/// Yes/No sets. The Rename button shares this handler.
		/// </summary>
		private void OnButtonYesClick(object sender, EventArgs e)
		{
			mPresenter.Choice = DialogResult.Yes;
			AllowChoiceLT(mButtons);
			mWaitingForChose = false;
			SetIconLT(MessageBoxIcon.Asterisk);
		}

		private void OnButtonNoClick(object sender, EventArgs e)
		{
			mPresenter.Choice = DialogResult.No;
			AllowChoiceLT(mButtons);
			mWaitingForChose = false;
			SetIconLT(MessageBoxIcon.Asterisk);
		}

		/// <summary>
		/// Also handles Skip; the answer passed on is Ignore in both cases.
		/// </summary>
		private void OnButtonIgnoreClick(object sender, EventArgs e)
		{
			mPresenter.Choice = DialogResult.Ignore;
			AllowChoiceLT(mButtons);
			SetIconLT(MessageBoxIcon.Asterisk);			
		}

		private void OnCheckBoxSkipChoiceCheckedChanged(object sender, EventArgs e)
		{
			mPresenter.SkipChoice = mCheckBoxSkipChoice.Checked;
		}
		#endregion
		/// <summary>
		/// While the presenter works or a cancel click is pending, the close is refused. With
		/// Cancel visible, the dialog result becomes Cancel if CloseOnCancel is set, then the
		/// button is disabled and the presenter is asked to cancel. The exception is right after
		/// YesContinueAll, where only mCancelOnNo is reset. Without Cancel, a pending Yes/No
		/// question is answered No. With no work running the close goes ahead, and the cursor is
		/// always reset.
		/// </summary>
		protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
		{
			lock (lockObj)
			{
				try
				{
					if (mPresenter.IsWorking || mOperationCancelled)
					{
						mOperationCancelled = false;

						if (mButtonCancel.Visible)
						{
							if (mCloseOnCancel)
							{
								DialogResult = DialogResult.Cancel;
							}
							if (mCancelOnNo)
							{
								mButtonCancel.Enabled = false;
								mPresenter.Cancel();
							}
							else
							{
								mCancelOnNo = true;
							}
							e.Cancel = true;
						}
						else
						{
							if (mWaitingForChose)
							{
								mWaitingForChose = false;
								mPresenter.Choice = DialogResult.No;
							}
							e.Cancel = true;
						}
					}
				}
				finally
				{
					ChangeMouseCursor(Cursors.Default);
					base.OnClosing(e);
				}
			}
		}

		/// <summary>
		/// Layout is suspended while the pane toggles. Focus then moves to the answer button (No,
		/// then Ignore, then Cancel) instead of staying on the toggle.
		/// </summary>
		void OnShowHideLog(object sender, EventArgs e)
		{
			try
			{
				SuspendLayout();
				ShowLogPane(mLogCheckBox.Checked);
				SetDefaultButton();
			}
			finally
			{
				ResumeLayout(true);
				Update();
			}
		}

		void OnCopyHistory(object sender, EventArgs e)
		{
			CopyLogToClipborad();
		}

		private void SetDefaultButton()
		{
			if (mButtonNo.Visible)
			{
				mButtonNo.Focus();
			}
			else if (mButtonIgnore.Visible)
			{
				mButtonIgnore.Focus();
			}
			else if (mButtonCancel.Visible)
			{
				mButtonCancel.Focus();
			}
		}

		/// <summary>
		/// Owns the image list so Dispose can release it.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button mButtonCancel;
		private System.Windows.Forms.Button mButtonNo;
		private System.Windows.Forms.Button mButtonYes;
		private System.Windows.Forms.Button mButtonIgnore;
		private System.Windows.Forms.PictureBox mPictureBox;
		private System.Windows.Forms.ProgressBar mProgressBar;
		private System.Windows.Forms.ImageList mImageList;
		private System.Windows.Forms.DataGridView mHistoryDataGridView;
		private System.Windows.Forms.TableLayoutPanel mMessageTLP;
		private System.Windows.Forms.CheckBox mLogCheckBox;
		private System.Windows.Forms.DataGridViewTextBoxColumn mDateTimeColumn;
		private System.Windows.Forms.DataGridViewTextBoxColumn mMessageColumn;
		private System.Windows.Forms.Button mCopyButton;
		private System.Windows.Forms.TableLayoutPanel mButtonsTLB;
		private System.Windows.Forms.Label mLabel;
		private System.Windows.Forms.Panel mSeparatorPanel;
		private System.Windows.Forms.CheckBox mCheckBoxSkipChoice;
		private System.Windows.Forms.Button mButtonSkip;
		private System.Windows.Forms.Button mButtonRename;

		/// <summary>
		/// The message table puts the icon and label in row 2, the bar in row 3, the for-all box in
		/// row 4 and the nine-column button row in row 7, with 7-pixel edge columns. The history
		/// grid sits below it and becomes visible only through ShowLogPane(true). Rename and Skip
		/// reuse the Yes and Ignore click handlers, and the bar starts in marquee style.
		/// </summary>
		void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
			this.mButtonCancel = new System.Windows.Forms.Button();
			this.mButtonNo = new System.Windows.Forms.Button();
			this.mButtonYes = new System.Windows.Forms.Button();
			this.mButtonIgnore = new System.Windows.Forms.Button();
			
			this.mProgressBar = new System.Windows.Forms.ProgressBar();
			this.mImageList = new System.Windows.Forms.ImageList(this.components);
			this.mHistoryDataGridView = new System.Windows.Forms.DataGridView();
			this.mDateTimeColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.mMessageColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.mMessageTLP = new System.Windows.Forms.TableLayoutPanel();
			this.mButtonsTLB = new System.Windows.Forms.TableLayoutPanel();
			this.mButtonSkip = new System.Windows.Forms.Button();
			this.mButtonRename = new System.Windows.Forms.Button();
			this.mCopyButton = new System.Windows.Forms.Button();
			this.mLogCheckBox = new System.Windows.Forms.CheckBox();
			this.mSeparatorPanel = new System.Windows.Forms.Panel();
			this.mLabel = new System.Windows.Forms.Label();
			this.mPictureBox = new System.Windows.Forms.PictureBox();
			this.mCheckBoxSkipChoice = new System.Windows.Forms.CheckBox();
			((System.ComponentModel.ISupportInitialize)(this.mHistoryDataGridView)).BeginInit();
			this.mMessageTLP.SuspendLayout();
			this.mButtonsTLB.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).BeginInit();
			this.SuspendLayout();
			// 
			// mButtonCancel
			// 
			this.mButtonCancel.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.mButtonCancel.AutoSize = true;
			this.mButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.mButtonCancel.Location = new System.Drawing.Point(382, 6);
			this.mButtonCancel.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
			this.mButtonCancel.MinimumSize = new System.Drawing.Size(50, 25);
			this.mButtonCancel.Name = "mButtonCancel";
			this.mButtonCancel.Size = new System.Drawing.Size(70, 25);
			this.mButtonCancel.TabIndex = 3;
			this.mButtonCancel.Text = "Abort";
			this.mButtonCancel.UseVisualStyleBackColor = true;
			this.mButtonCancel.Click += new System.EventHandler(this.OnButtonCancelClick);
			// 
			// mButtonNo
			// 
			this.mButtonNo.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.mButtonNo.AutoSize = true;
			this.mButtonNo.Location = new System.Drawing.Point(163, 6);
			this.mButtonNo.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
			this.mButtonNo.MinimumSize = new System.Drawing.Size(50, 25);
			this.mButtonNo.Name = "mButtonNo";
			this.mButtonNo.Size = new System.Drawing.Size(70, 25);
			this.mButtonNo.TabIndex = 1;
			this.mButtonNo.Text = "&No";
			this.mButtonNo.UseVisualStyleBackColor = true;
			this.mButtonNo.Visible = false;
			this.mButtonNo.Click += new System.EventHandler(this.OnButtonNoClick);
			// 
			// mButtonYes
			// 
			this.mButtonYes.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.mButtonYes.AutoSize = true;
			this.mButtonYes.Location = new System.Drawing.Point(17, 6);
			this.mButtonYes.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
			this.mButtonYes.MinimumSize = new System.Drawing.Size(50, 25);
			this.mButtonYes.Name = "mButtonYes";
			this.mButtonYes.Size = new System.Drawing.Size(70, 25);
			this.mButtonYes.TabIndex = 0;
			this.mButtonYes.Text = "&Yes";
			this.mButtonYes.UseVisualStyleBackColor = true;
			this.mButtonYes.Visible = false;
			this.mButtonYes.Click += new System.EventHandler(this.OnButtonYesClick);
			// 
			// mButtonIgnore
			// 
			this.mButtonIgnore.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.mButtonIgnore.AutoSize = true;
			this.mButtonIgnore.Location = new System.Drawing.Point(309, 6);
			this.mButtonIgnore.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
			this.mButtonIgnore.MinimumSize = new System.Drawing.Size(50, 25);
			this.mButtonIgnore.Name = "mButtonIgnore";
			this.mButtonIgnore.Size = new System.Drawing.Size(70, 25);
			this.mButtonIgnore.TabIndex = 2;
			this.mButtonIgnore.Text = "&Ignore";
			this.mButtonIgnore.UseVisualStyleBackColor = true;
			this.mButtonIgnore.Visible = false;
			this.mButtonIgnore.Click += new System.EventHandler(this.OnButtonIgnoreClick);
			// 
			// mProgressBar
			// 
			this.mProgressBar.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.mProgressBar.BackColor = System.Drawing.SystemColors.Control;
			this.mMessageTLP.SetColumnSpan(this.mProgressBar, 3);
			this.mProgressBar.Location = new System.Drawing.Point(10, 43);
			this.mProgressBar.Margin = new System.Windows.Forms.Padding(10, 3, 10, 3);
			this.mProgressBar.Name = "mProgressBar";
			this.mProgressBar.Size = new System.Drawing.Size(428, 19);
			this.mProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
			this.mProgressBar.TabIndex = 1;
			// 
			// mImageList
			// 
			this.mImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
			this.mImageList.ImageSize = new System.Drawing.Size(16, 16);
			this.mImageList.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// mHistoryDataGridView
			// 
			this.mHistoryDataGridView.AllowUserToAddRows = false;
			this.mHistoryDataGridView.AllowUserToDeleteRows = false;
			this.mHistoryDataGridView.AllowUserToResizeColumns = false;
			this.mHistoryDataGridView.AllowUserToResizeRows = false;
			dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft;
			dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this.mHistoryDataGridView.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1;
			this.mHistoryDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
			this.mHistoryDataGridView.BackgroundColor = System.Drawing.SystemColors.Window;
			this.mHistoryDataGridView.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.mHistoryDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.mHistoryDataGridView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.mDateTimeColumn,
            this.mMessageColumn});
			dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft;
			dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
			dataGridViewCellStyle2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
			dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this.mHistoryDataGridView.DefaultCellStyle = dataGridViewCellStyle2;
			this.mHistoryDataGridView.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mHistoryDataGridView.GridColor = System.Drawing.SystemColors.Control;
			this.mHistoryDataGridView.Location = new System.Drawing.Point(0, 131);
			this.mHistoryDataGridView.Margin = new System.Windows.Forms.Padding(0);
			this.mHistoryDataGridView.Name = "mHistoryDataGridView";
			this.mHistoryDataGridView.ReadOnly = true;
			this.mHistoryDataGridView.RowHeadersVisible = false;
			this.mHistoryDataGridView.RowHeadersWidth = 20;
			this.mHistoryDataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
			dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this.mHistoryDataGridView.RowsDefaultCellStyle = dataGridViewCellStyle3;
			this.mHistoryDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.mHistoryDataGridView.Size = new System.Drawing.Size(455, 76);
			this.mHistoryDataGridView.StandardTab = true;
			this.mHistoryDataGridView.TabIndex = 4;
			// 
			// mDateTimeColumn
			// 
			this.mDateTimeColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
			this.mDateTimeColumn.HeaderText = "Time";
			this.mDateTimeColumn.Name = "mDateTimeColumn";
			this.mDateTimeColumn.ReadOnly = true;
			this.mDateTimeColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
			this.mDateTimeColumn.Width = 54;
			// 
			// mMessageColumn
			// 
			this.mMessageColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
			this.mMessageColumn.HeaderText = "Message";
			this.mMessageColumn.Name = "mMessageColumn";
			this.mMessageColumn.ReadOnly = true;
			this.mMessageColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
			// 
			// mMessageTLP
			// 
			this.mMessageTLP.AutoSize = true;
			this.mMessageTLP.BackColor = System.Drawing.Color.Transparent;
			this.mMessageTLP.ColumnCount = 4;
			this.mMessageTLP.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
			this.mMessageTLP.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.mMessageTLP.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.mMessageTLP.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.mMessageTLP.Controls.Add(this.mButtonsTLB, 0, 7);
			this.mMessageTLP.Controls.Add(this.mProgressBar, 0, 3);
			this.mMessageTLP.Controls.Add(this.mLabel, 2, 2);
			this.mMessageTLP.Controls.Add(this.mPictureBox, 1, 2);
			this.mMessageTLP.Controls.Add(this.mCheckBoxSkipChoice, 1, 4);
			this.mMessageTLP.Dock = System.Windows.Forms.DockStyle.Top;
			this.mMessageTLP.Location = new System.Drawing.Point(0, 0);
			this.mMessageTLP.Name = "mMessageTLP";
			this.mMessageTLP.RowCount = 7;
			this.mMessageTLP.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
			this.mMessageTLP.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.mMessageTLP.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.mMessageTLP.RowStyles.Add(new System.Windows.Forms.RowStyle());
			 this.mMessageTLP.RowStyles.Add(new System.Windows.Forms.RowStyle()); 
			this.mMessageTLP.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.mMessageTLP.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
			this.mMessageTLP.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.mMessageTLP.Size = new System.Drawing.Size(455, 131);
			this.mMessageTLP.TabIndex = 0;
			// 
			// mButtonsTLB
			// 
			this.mButtonsTLB.AutoSize = true;
			this.mButtonsTLB.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.mButtonsTLB.BackColor = System.Drawing.SystemColors.Control;
			this.mButtonsTLB.ColumnCount = 9;
			this.mMessageTLP.SetColumnSpan(this.mButtonsTLB, 4);
			this.mButtonsTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.mButtonsTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			
			this.mButtonsTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.mButtonsTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.mButtonsTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.mButtonsTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.mButtonsTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mButtonsTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.mButtonsTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			
			this.mButtonsTLB.Controls.Add(this.mButtonSkip, 6, 1);
			this.mButtonsTLB.Controls.Add(this.mButtonRename, 4, 1);
			this.mButtonsTLB.Controls.Add(this.mButtonCancel, 8, 1);
			this.mButtonsTLB.Controls.Add(this.mCopyButton, 1, 1);
			this.mButtonsTLB.Controls.Add(this.mButtonIgnore, 7, 1);
			this.mButtonsTLB.Controls.Add(this.mLogCheckBox, 0, 1);
			this.mButtonsTLB.Controls.Add(this.mButtonNo, 5, 1);
			this.mButtonsTLB.Controls.Add(this.mButtonYes, 3, 1);
			this.mButtonsTLB.Controls.Add(this.mSeparatorPanel, 0, 0);
			this.mButtonsTLB.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.mButtonsTLB.Location = new System.Drawing.Point(0, 95);
			this.mButtonsTLB.Margin = new System.Windows.Forms.Padding(0);
			this.mButtonsTLB.Name = "mButtonsTLB";
			this.mButtonsTLB.RowCount = 2;
			this.mButtonsTLB.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.mButtonsTLB.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.mButtonsTLB.Size = new System.Drawing.Size(455, 36);
			this.mButtonsTLB.TabIndex = 5;
			// 
			// mButtonSkip
			// 
			this.mButtonSkip.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.mButtonSkip.AutoSize = true;
			this.mButtonSkip.Location = new System.Drawing.Point(236, 6);
			this.mButtonSkip.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
			this.mButtonSkip.MinimumSize = new System.Drawing.Size(50, 25);
			this.mButtonSkip.Name = "mButtonSkip";
			this.mButtonSkip.Size = new System.Drawing.Size(70, 25);
			this.mButtonSkip.TabIndex = 6;
			this.mButtonSkip.Text = "Skip";
			this.mButtonSkip.UseVisualStyleBackColor = true;
			this.mButtonSkip.Visible = false;
			this.mButtonSkip.Click += new System.EventHandler(this.OnButtonIgnoreClick);
			// 
			// mButtonRename
			// 
			this.mButtonRename.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.mButtonRename.AutoSize = true;
			this.mButtonRename.Location = new System.Drawing.Point(90, 6);
			this.mButtonRename.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
			this.mButtonRename.MinimumSize = new System.Drawing.Size(50, 25);
			this.mButtonRename.Name = "mButtonRename";
			this.mButtonRename.Size = new System.Drawing.Size(70, 25);
			this.mButtonRename.TabIndex = 5;
			this.mButtonRename.Text = "Rename";
			this.mButtonRename.UseVisualStyleBackColor = true;
			this.mButtonRename.Visible = false;
			this.mButtonRename.Click += new System.EventHandler(this.OnButtonYesClick);

			// 
			// mCopyButton
			// 
			this.mCopyButton.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.mCopyButton.AutoSize = true;
			this.mCopyButton.Image = global::Studio.View.Controls.Properties.Resources.CopyHS;
			this.mCopyButton.Location = new System.Drawing.Point(100, 6);
			this.mCopyButton.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
			this.mCopyButton.MinimumSize = new System.Drawing.Size(50, 25);
			this.mCopyButton.Name = "mCopyButton";
			this.mCopyButton.Size = new System.Drawing.Size(58, 25);
			this.mCopyButton.TabIndex = 1;
			this.mCopyButton.Text = "&Copy";
			this.mCopyButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
			this.mCopyButton.UseVisualStyleBackColor = true;
			this.mCopyButton.Visible = false;
			this.mCopyButton.Click += new System.EventHandler(this.OnCopyHistory);
			// 
			// mLogCheckBox
			// 
			this.mLogCheckBox.Appearance = System.Windows.Forms.Appearance.Button;
			this.mLogCheckBox.AutoSize = true;
			this.mLogCheckBox.Image = global::Studio.View.Controls.Properties.Resources.FillDownHS;
			this.mLogCheckBox.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.mLogCheckBox.Location = new System.Drawing.Point(3, 6);
			this.mLogCheckBox.Margin = new System.Windows.Forms.Padding(3, 5, 3, 5);
			this.mLogCheckBox.MinimumSize = new System.Drawing.Size(50, 25);
			this.mLogCheckBox.Name = "mLogCheckBox";
			this.mLogCheckBox.Size = new System.Drawing.Size(94, 25);
			this.mLogCheckBox.TabIndex = 0;
			this.mLogCheckBox.Text = "Show &Details";
			this.mLogCheckBox.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
			this.mLogCheckBox.UseVisualStyleBackColor = true;
			this.mLogCheckBox.CheckedChanged += new System.EventHandler(this.OnShowHideLog);

			// 
			// mSeparatorPanel
			// 
			this.mSeparatorPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.mSeparatorPanel.BackColor = System.Drawing.SystemColors.ControlDark;
			this.mButtonsTLB.SetColumnSpan(this.mSeparatorPanel, 9);
			this.mSeparatorPanel.Location = new System.Drawing.Point(0, 0);
			this.mSeparatorPanel.Margin = new System.Windows.Forms.Padding(0);
			this.mSeparatorPanel.MaximumSize = new System.Drawing.Size(0, 1);
			this.mSeparatorPanel.MinimumSize = new System.Drawing.Size(0, 1);
			this.mSeparatorPanel.Name = "mSeparatorPanel";
			this.mSeparatorPanel.Size = new System.Drawing.Size(455, 1);
			this.mSeparatorPanel.TabIndex = 4;
			// 
			// mLabel
			// 
			this.mLabel.AutoSize = true;
			this.mLabel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.mLabel.ForeColor = System.Drawing.SystemColors.ControlText;
			this.mLabel.Location = new System.Drawing.Point(37, 7);
			this.mLabel.Margin = new System.Windows.Forms.Padding(0);
			this.mLabel.Name = "mLabel";
			this.mLabel.Padding = new System.Windows.Forms.Padding(10);
			this.mLabel.Size = new System.Drawing.Size(411, 33);
			this.mLabel.TabIndex = 0;
			this.mLabel.Text = "Operation in progress, please wait...";
			this.mLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.mLabel.UseMnemonic = false;
			// 
			// mPictureBox
			// 
			this.mPictureBox.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.mPictureBox.Image = global::Studio.View.Controls.Properties.Resources.Info_24x24_72;
			this.mPictureBox.Location = new System.Drawing.Point(10, 11);
			this.mPictureBox.Name = "mPictureBox";
			this.mPictureBox.Size = new System.Drawing.Size(24, 24);
			this.mPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.mPictureBox.TabIndex = 2;
			this.mPictureBox.TabStop = false;
			// 
			// mCheckBoxSkipChoice
			// 
			this.mCheckBoxSkipChoice.AutoSize = true;
			this.mMessageTLP.SetColumnSpan(this.mCheckBoxSkipChoice, 2);
			this.mCheckBoxSkipChoice.Location = new System.Drawing.Point(10, 68);
			this.mCheckBoxSkipChoice.Name = "mCheckBoxSkipChoice";
			this.mCheckBoxSkipChoice.Size = new System.Drawing.Size(135, 17);
			this.mCheckBoxSkipChoice.TabIndex = 6;
			this.mCheckBoxSkipChoice.Text = "Do this for all elements";
			this.mCheckBoxSkipChoice.UseVisualStyleBackColor = true;
			this.mCheckBoxSkipChoice.Visible = false;
			this.mCheckBoxSkipChoice.CheckedChanged += new System.EventHandler(this.OnCheckBoxSkipChoiceCheckedChanged);
			// 
			// ProgressDialog
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.AutoSize = true;
			this.BackColor = System.Drawing.Color.White;
			this.CancelButton = mButtonCancel;
			this.ClientSize = new System.Drawing.Size(455, 207);
			this.Controls.Add(this.mHistoryDataGridView);
			this.Controls.Add(this.mMessageTLP);
			this.DoubleBuffered = true;
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.Icon = Properties.Resources.studioIcon;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ProgressDialog";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = " Progress Dialog";
			((System.ComponentModel.ISupportInitialize)(this.mHistoryDataGridView)).EndInit();
			this.mMessageTLP.ResumeLayout(false);
			this.mMessageTLP.PerformLayout();
			this.mButtonsTLB.ResumeLayout(false);
			this.mButtonsTLB.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
