/*
 * Hosts the main wizard window: it sets the title from the product version, logs start-up details
 * and answers credential requests raised by FTP/HTTP streams. Credential requests are moved to the
 * UI thread and then filled either from stored auth data, within a limited number of attempts, or
 * from an authorization dialog. Closing is intercepted so that running work is cancelled first, an
 * optional confirmation is asked and leftover temporary report data can be deleted. ShowErrorBox
 * is a static helper that shows an error over the first open form from any thread.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

using TORVATRA.Driver.Abstract;
using TORVATRA.Wizard.Base;

using System.Diagnostics;
using TORVATRA.Logger;
using System.Globalization;

using Melrovex.Globalization;
using TORVATRA.Driver.Common;

namespace TORVATRA.Wizard
{
	/// <summary>
	/// Main TORVATRA Wizard Form.
	/// </summary>
	sealed class TORVATRAWizard : WizardBase
	{
		/// <summary>
		/// Library version
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		static string LibraryVersion
		{
			get
			{
				// Reads the version of the assembly that defines AbstractModelFile and returns an
				// empty string when no assembly is found.
				Assembly lib = Assembly.GetAssembly(typeof(AbstractModelFile));
				if (lib == null)
				{
					return string.Empty;
				}

				return lib.GetName().Version.ToString();
			}
		}

		#region Dialog Constructor 
		
		/// <summary>
		/// Constructor
		/// </summary>
		public TORVATRAWizard()
		{
			InitializeComponent();

            // Set after InitializeComponent, so it replaces the title set by the designer.
            Text = string.Format("{0} V{1}", Melrovex.Common.VersionInfo.AssemblyProduct, Melrovex.Common.VersionInfo.AssemblyVersionShortWithStage);
			
			// Any failure while gathering or logging start-up details is swallowed, so it cannot
			// stop the window from opening.
			try
			{
                TORVATRALog.Info(string.Format(CultureInfo.InvariantCulture, "{0} {1}.", Text, LanguageResources.GetString("Started")));

                TORVATRALog.Info(string.Format(CultureInfo.InvariantCulture, "Asembly Version: {0}", Melrovex.Common.VersionInfo.AssemblyVersionWithStage));
				TORVATRALog.Info(string.Format(CultureInfo.InvariantCulture, "Asembly File Version: {0}", Application.ProductVersion));
				TORVATRALog.Info(string.Format(CultureInfo.InvariantCulture, "Engine Version: {0}", LibraryVersion));
                TORVATRALog.Info(string.Format(CultureInfo.InvariantCulture, "{0}: {1}/{2}.", LanguageResources.GetString("User"), Environment.UserDomainName, Environment.UserName));
			}
			catch
			{
				// nothing to do...
			}

            // The event is static, so credential requests from every stream reach this form's
            // handler.
            FtpHttpStream.AuthenticationRequired += OnFtpHttpStreamAuthRequ;
		}

        private delegate void PassAuthDelegate(object sender, AuthReqEventArgs e);
        private void OnFtpHttpStreamAuthRequ(object sender, AuthReqEventArgs e)
        {
            // Invoke is synchronous: the handler runs again on the UI thread, and the raising
            // thread continues only after e has been filled in.
            if (InvokeRequired)
            {
                Invoke(new PassAuthDelegate(OnFtpHttpStreamAuthRequ), new object[] { sender, e });
                return;
            }

            // Without prompting, stored credentials are reused while the attempt counter is above
            // zero; once it reaches zero, the request is cancelled.
            if (!TORVATRAAuth.AskForAuth)
            {
                if (TORVATRAAuth.AttemptsCounter > 0)
                {
                    // AuthObject must be StdAuthData; any other type raises NotSupportedException
                    // on both paths.
                    var authData = TORVATRAAuth.AuthObject as Driver.ServiceSharedClasses.StdAuthData;
                    if (authData == null) throw new NotSupportedException();

                    e.Login = authData.Username;
                    e.Password = authData.Password;
                    TORVATRAAuth.DecrementAttempts();
                    TORVATRALog.Info(LanguageResources.GetString("ServerRequested"));
                    e.Canceled = false;
                }
                else
                {
                    TORVATRALog.Info(LanguageResources.GetString("MaximalAttemptsExceeded"));
                    e.Canceled = true;
                }
            }
            else
            {
                using (var dlg = new TORVATRA.Dialog.Authorization.AuthorizationDialog())
                {
                    dlg.ServerName = e.HostName;
                    dlg.ServerDescription = e.ServerDescritpion;

                    var authData = TORVATRAAuth.AuthObject as Driver.ServiceSharedClasses.StdAuthData;
                    if (authData == null) throw new NotSupportedException();

                    // The dialog is pre-filled only for a named user who is not the anonymous
                    // user, so anonymous accounts start with empty fields.
                    if (!string.IsNullOrEmpty(authData.Username) && !TORVATRAAuth.AnonymousUser.Equals(authData.Username))
                    {
                        dlg.UserName = authData.Username;
                        dlg.Password = authData.Password;
                    }

                    TORVATRALog.Info(LanguageResources.GetString("UserAnonymousCannotLogIn"));

                    // The dialog is owned by this form; any result other than OK cancels the
                    // request.
                    if (dlg.ShowDialog(this) == DialogResult.OK)
                    {
                        e.Login = dlg.UserName;
                        e.Password = dlg.Password;
                        e.Canceled = false;
                    }
                    else
                    {
                        TORVATRALog.Info(LanguageResources.GetString("OperationCanceled"));
                        e.Canceled = true;
                    }
                }
            }
        }

        private void InitializeComponent()
		{
            ComponentResourceManager resources = new ComponentResourceManager(typeof(TORVATRAWizard));
            this.mEmptyLabel = new Label();
            this.SuspendLayout();
            // 
            // mContentPanel
            // 
            this.mContentPanel.Size = new Size(640, 547);
            // 
            // mEmptyLabel
            // 
            this.mEmptyLabel.Location = new Point(0, 0);
            this.mEmptyLabel.Name = "mEmptyLabel";
            this.mEmptyLabel.Size = new Size(100, 23);
            this.mEmptyLabel.TabIndex = 0;
            // 
            // TORVATRAWizard
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.ClientSize = new Size(640, 580);
            this.DoubleBuffered = true;
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "TORVATRAWizard";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Data Model Manager";
            this.ResumeLayout(false);

        }

        #endregion Dialog Constructor

        /// <summary>
        /// Shows an error message box to the user.
        /// </summary>
        /// <param name="title"></param>
        /// <param name="subTitle"></param>
        /// <param name="message"></param>
        private delegate void ShowErrorBoxDelegate(string title, string subTitle, string message);
        public static void ShowErrorBox(string title, string subTitle, string message)
        {
            // The first open form is both the dialog owner and the thread to marshal to; with no
            // open forms, the box is shown without an owner on the calling thread.
            Form form = null;
            if (Application.OpenForms.Count>0)
            {
                form = Application.OpenForms[0];
            }
            if (form !=null && form.InvokeRequired)
            {
                form.Invoke(new ShowErrorBoxDelegate(ShowErrorBox), new object[] { title, subTitle, message });
                return;
            }
            // A blank line separates subtitle and message; for example, "Load failed" and "File
            // missing" give "Load failed", an empty line, then "File missing".
            var fullMessage = string.Format("{0}{1}{1}{2}", subTitle, Environment.NewLine, message);
            Framework.MessageBox.Show(form, fullMessage, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Label mEmptyLabel;

        #region Overrided Methods

        /// <summary>
        /// Raises the FormClosing event.
        /// </summary>
        /// <param name="e">A FormClosingEventArgs that contains the event data.</param>
        protected override void OnFormClosing(FormClosingEventArgs e)
		{
			try
			{
                // While the presenter is working and not flagged to close without cancelling, the
                // close is refused and turned into a cancel request.
                if ((this.Presenter != null) && this.Presenter.IsWorking && !this.Presenter.ClosingWithoutCancel)
				{
					e.Cancel = true;
					OnCancelButtonClick(this, e);
				}
				else
				{
					if (DriverSettings.PromoteOnClosing)
					{
						DialogResult result = Framework.MessageBox.Show(Application.OpenForms[0], LanguageResources.GetString("DoYouWantCloseTORVATRA"),
												LanguageResources.GetString("Question"), MessageBoxButtons.YesNo, MessageBoxIcon.Question);
						// Answering No keeps the window open and skips the temporary-data
						// question.
						e.Cancel = (result == DialogResult.No);

						if (e.Cancel)
						{ 
							TORVATRALog.Info(string.Format("{0}.", LanguageResources.GetString("OperationClosingAborted")));
							return;
                        }
                    }

					if (DriverSettings.TempDataExists)
					{
						// Either answer lets the close go on; only Yes deletes the temporary
						// reports folder.
						if (Framework.MessageBox.Show(Application.OpenForms[0], LanguageResources.GetString("TemporaryDataExists"),
												LanguageResources.GetString("Question"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
						{
                            IOServices.DeleteDirectory(DriverSettings.TempReportsDataPath);
						}
					}

					TORVATRALog.Info(string.Format("{0}...", LanguageResources.GetString("ApplicationClosing")));
				}
			}
			finally
			{
				// Placed in finally so the base handler and the FormClosing event run even after
				// the early return or an exception.
				base.OnFormClosing(e);
			}
		}

		protected override void OnFormClosed(FormClosedEventArgs e)
		{
			TORVATRALog.Info(string.Format("{0}.", LanguageResources.GetString("ApplicationClosed")));

			base.OnFormClosed(e);
		}

		#endregion Overrided Methods
	}
} 
