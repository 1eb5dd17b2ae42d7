using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using Studio.Security;
using Studio.View.Module.Security;
using Studio.View.Module.Security.Dialogs;
using Xunit;

namespace StudioModules.Tests
{
    /// <summary>
    /// The security module's start-up: the disclaimer, then the application password. One class, so
    /// the tests run one after the other on the shared password file.
    /// </summary>
    public class SecurityModuleTests
    {
        private const string Password = "Relay#2026";

        private static int InstallCountingCloses(SecurityModule module)
        {
            int closes = 0;
            System.EventHandler<CancelEventArgs> onClosing = (sender, e) => { closes++; e.Cancel = true; };
            TestEnvironment.Controller.OnClosing += onClosing;
            try
            {
                Assert.True(module.Install());
            }
            finally
            {
                TestEnvironment.Controller.OnClosing -= onClosing;
                module.Uninstall();
            }
            return closes;
        }

        private static void SetStoredPassword(string password)
        {
            File.Delete(Path.Combine(TestEnvironment.PasswordFolder, "Configuration.bin"));
            TestEnvironment.Passwords.OverwritePassword(" ");
            if (password != null)
                TestEnvironment.Passwords.ChangePassword(password, string.Empty);
        }

        [Fact]
        public void Install_WithoutPassword_StartsWithoutAsking()
        {
            TestEnvironment.Init();
            SetStoredPassword(null);
            bool asked = false;
            int closes = 0;
            ModalDialogs.WithModalAnswer(form => asked = true, () => closes = InstallCountingCloses(new SecurityModule()));
            Assert.False(asked);
            Assert.Equal(0, closes);
        }

        [Fact]
        public void Install_AsksThePasswordUntilItIsRight_AndCloseOnCancel()
        {
            TestEnvironment.Init();
            SetStoredPassword(Password);

            // wrong password first (the error box is answered too), then the right one
            int tries = 0;
            int closes = 0;
            ModalDialogs.WithModalAnswer(form =>
            {
                if (form is PasswordDialog)
                {
                    TestEnvironment.Find<TextBox>(form, "mPasswordBox").Text = tries++ == 0 ? "wrong" : Password;
                    TestEnvironment.Find<Button>(form, "mOKButton").PerformClick();
                }
                else
                {
                    form.Close();
                }
            }, () => closes = InstallCountingCloses(new SecurityModule()));
            Assert.Equal(2, tries);
            Assert.Equal(0, closes);

            // cancelling the password closes the application
            ModalDialogs.WithModalAnswer(form =>
            {
                if (form is PasswordDialog)
                    TestEnvironment.Find<Button>(form, "mCancelButton").PerformClick();
            }, () => closes = InstallCountingCloses(new SecurityModule()));
            Assert.Equal(1, closes);
        }

        [Fact]
        public void Install_WithoutPasswordStorage_ClosesTheApplication()
        {
            TestEnvironment.Init();
            File.Delete(Path.Combine(TestEnvironment.PasswordFolder, "Configuration.bin"));
            int closes = 0;
            ModalDialogs.WithModalAnswer(form => form.Close(), () => closes = InstallCountingCloses(new SecurityModule()));
            Assert.Equal(1, closes);
        }

        // Declining the disclaimer ends the application through Application.Exit, which would end
        // every later dialog of the test run too, so only its acceptance is run here.
        [Fact]
        public void Install_ShowsTheDisclaimer_AndGoesOnOnceAccepted()
        {
            TestEnvironment.Init();
            SetStoredPassword(null);
            Studio.Settings.Properties.Settings.Default.ShowDisclaimer = true;
            bool shown = false;
            int closes = 0;
            try
            {
                ModalDialogs.WithModalAnswer(form =>
                {
                    if (form is DisclaimerDialog)
                    {
                        shown = true;
                        TestEnvironment.Find<CheckBox>(form, "mAcceptCheckBox").Checked = true;
                        TestEnvironment.Find<Button>(form, "mOkButton").PerformClick();
                    }
                }, () => closes = InstallCountingCloses(new SecurityModule()));
            }
            finally
            {
                Studio.Settings.Properties.Settings.Default.ShowDisclaimer = false;
            }
            Assert.True(shown);
            Assert.Equal(0, closes);
        }

        [Fact]
        public void ChangePassword_NeedsTheOldPassword()
        {
            TestEnvironment.Init();
            SetStoredPassword(Password);
            PasswordManager manager = TestEnvironment.Passwords;

            Assert.True(manager.IsPasswordEnable);
            Assert.True(manager.ValidPassword(Password));
            Assert.False(manager.ValidPassword("relay#2026"));
            Assert.Throws<IncorrectPasswordException>(() => manager.ChangePassword("other", "wrong"));

            // an empty new password switches the protection off
            manager.ChangePassword(string.Empty, Password);
            Assert.False(manager.IsPasswordEnable);
            Assert.True(manager.ValidPassword("anything"));
        }
    }
}
