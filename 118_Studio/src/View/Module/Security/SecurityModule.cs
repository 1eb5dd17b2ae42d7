/*
 * Guards studio startup. On install it locks the studio, optionally asks the user to accept a
 * disclaimer, checks the injected password manager, and, when a password is enabled, keeps
 * prompting until a valid password is entered. A refused disclaimer, a null or invalid password
 * manager, or a cancelled password dialog closes the application. The finally block unlocks the
 * studio on every path, including early returns and rethrown password-reading errors.
 */
using System;
using System.Windows.Forms;

using Studio.View.Controls;

using Studio.Data.Facade;
using Studio.Data.Library.Device;
using Studio.Data.Library;
using Studio.Data.Security;

using Studio.Infrastructure;
using Studio.Security;
using Studio.MsgBox;
using Studio.View.Library.Module;
using Studio.View.Module.Security.Dialogs;
using Studio.View.Module.Security.Workers;

namespace Studio.View.Module.Security
{
	public sealed class SecurityModule : AbstractViewModule
	{
		private IPasswordManager mPasswordManager;

		/// <summary>
		/// Filled by service injection. OnInstall treats a null value the same as an invalid
		/// manager and closes the application.
		/// </summary>
		[ServiceInjection(typeof(IPasswordManager))]
		public IPasswordManager PasswordManager
		{
			get
			{
				return this.mPasswordManager;
			}

			set
			{
				this.mPasswordManager = value;
			}
		}

		public override String Name
		{
			get
			{
				return "SecurityModule";
			}
		}

		protected override void OnInstall()
		{
			// Runs before the try, so the UnlockStudio in the finally block always pairs with this
			// lock once it has succeeded.
			CommandManager.GetCommand("LockStudioSimple").Execute();
			try
			{
				if (Studio.Settings.Properties.Settings.Default.ShowDisclaimer)
				{
					if (!AcceptDisclaimer())
					{
						ApplicationController.Close(true);
						return;
					}
				}

				if (!CheckPasswordManger())
				{
					ApplicationController.Close(true);
					return;
				}

				// If reading this setting fails, CheckIfPasswordEnabled shows an error and
				// rethrows. The exception leaves OnInstall after the studio is unlocked.
				if (CheckIfPasswordEnabled())
				{
					CheckPassword();
				}
			}
			finally
			{
				CommandManager.GetCommand("UnlockStudio").Execute();
			}
		}


		protected override void OnUninstall()
		{
		}


		
		private bool CheckPasswordManger()
		{
			if (this.PasswordManager == null || !this.PasswordManager.IsValid)
			{
				StudioMessageBox.Show(Melrovex.Globalization.LanguageResources.GetString("ReadingPasswordError"), Melrovex.Globalization.LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}

			return true;
		}


		private Boolean AcceptDisclaimer()
		{
			using (DisclaimerDialog dlgDiscailmer = new DisclaimerDialog())
			{
				Form parentForm;
				// The disclaimer is parented to the glass overlay while that overlay is visible,
				// otherwise to the application's active form.
				if (GlassForm.Instance.Visible)
				{
					parentForm = GlassForm.Instance;					
				}
				else
				{
					parentForm = ServicesManager.Get<IApplicationController>().GetActiveForm();
				}
				dlgDiscailmer.ShowDialog(parentForm);
				// Only a Result of 0 counts as acceptance. Any other value returns false, and
				// OnInstall then closes the application.
				if (dlgDiscailmer.Result == 0)
				{
					return true;
				}
			}
			return false;
		}

		private bool CheckIfPasswordEnabled()
		{
			bool isPasswordEnabled = true;

			try
			{
				isPasswordEnabled = this.PasswordManager.IsPasswordEnable;
			}
			catch (FilePasswordProviderException)
			{
				StudioMessageBox.Show(Melrovex.Globalization.LanguageResources.GetString("ReadingPasswordError"), Melrovex.Globalization.LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				throw;
			}

			return isPasswordEnabled;
		}


		private bool CheckIfVersionPresent()
		{
			bool isVersionPresent = false;

			try
			{
				isVersionPresent = this.PasswordManager.IsVersionPresent;
			}
			catch (FilePasswordProviderException)
			{
				StudioMessageBox.Show(Melrovex.Globalization.LanguageResources.GetString("ReadingPasswordError"), Melrovex.Globalization.LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				throw;
			}

			return isVersionPresent;
		}


		private void CheckPassword()
		{
			bool isOk = false;

			using (PasswordDialog passwordDialog = new PasswordDialog())
			{
				// The same dialog is shown again after each rejected password. Leaving by any
				// result other than OKClicked closes the application and returns at once.
				while (!isOk)
				{
					passwordDialog.ShowDialog();

					if (passwordDialog.Result != PasswordDialogResult.OKClicked)
					{
						this.ApplicationController.Close(true);
						return;
					}

					if (this.PasswordManager.ValidPassword(passwordDialog.EnteredPassword))
					{
						isOk = true;

						// After a valid password, the entered text is written back through
						// OverwritePassword, but only when a Windows serial is in use on Server
						// 2008 or later.
						if (this.PasswordManager.WindowsSerialUsed && PasswordTools.IsWinServer2008OrHigher)
						{
							this.PasswordManager.OverwritePassword(passwordDialog.EnteredPassword);
						}
					}
					else
					{
						StudioMessageBox.Show(Melrovex.Globalization.LanguageResources.GetString("ThePasswordEnteredIsNotValid"), Melrovex.Globalization.LanguageResources.GetString("S1StudioPassword"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					}
				}
			}

			if (!isOk)
			{
				ApplicationController.Close(true);
			}
		}
	}
}
