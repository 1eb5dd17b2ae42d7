using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using Studio.Data.Facade;
using Studio.Infrastructure;
using Studio.View.Controls.Dialog;

namespace Studio.View.Module.Connection.TestConnection
{
    /// <summary>
    /// Progress dialog of a connection test: when the test worker ends with the properties read
    /// from the device (its result), they are listed in the dialog's log pane.
    /// </summary>
    public class TestConnectionDialog : ProgressDialog, ITestConnectionDialogView
    {
        protected TestConnectionDialog(Form ownerForm, string name, string label, IBackgroundOperation worker, bool autoClose, bool closeOnCancel)
            : base(ownerForm, name, label, BackgroundChoiceButtons.Cancel, worker, autoClose, closeOnCancel, true, true)
        {
        }

        public static TestConnectionDialog Create(string name, string label, IBackgroundOperation worker, bool autoClose, bool closeOnCancel)
        {
            Form ownerForm = Application.OpenForms.Count > 0 ? ServicesManager.Get<IApplicationController>().GetActiveForm() : null;
            return new TestConnectionDialog(ownerForm, name, label, worker, autoClose, closeOnCancel);
        }

        protected override ProgressDialogPresenter CreatePresenter(IBackgroundOperation worker)
        {
            return new TestConnectionDialogPresenter(this, worker);
        }

        public void ShowDeviceInformation(Dictionary<string, string> deviceInformation)
        {
            ShowLogPane(true);
            foreach (KeyValuePair<string, string> item in deviceInformation)
            {
                LogMessage(string.Format(CultureInfo.InvariantCulture, "{0}: {1}", item.Key, item.Value));
            }
        }

        private class TestConnectionDialogPresenter : ProgressDialogPresenter
        {
            public TestConnectionDialogPresenter(ITestConnectionDialogView view, IBackgroundOperation worker)
                : base(view, worker)
            {
            }

            protected override void OnRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
            {
                base.OnRunWorkerCompleted(sender, e);

                Dictionary<string, string> deviceInformation = e.Error == null && !e.Cancelled ? e.Result as Dictionary<string, string> : null;
                if (deviceInformation != null)
                {
                    ((ITestConnectionDialogView)ViewInstance).ShowDeviceInformation(deviceInformation);
                }
            }
        }
    }
}
