using System;
using System.IO;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Asks, before a logged cyclic readout, for the log file and whether to append to it. OK sets
    /// the readout's log file path and LogFile.Append/NewFile; Cancel sets LogFile.Cancel. Created
    /// and shown on the document's thread, as the readout runs on a worker.
    /// </summary>
    public class LogFileRecording : DialogBase
    {
        private readonly DocumentReadoutPresenter mPresenter;
        private readonly IWin32Window mOwner;
        private readonly TextBox mPathTextBox = new TextBox();
        private readonly CheckBox mAppendCheck = new CheckBox { AutoSize = true };
        private readonly Button mBrowseButton = new Button { Text = "...", AutoSize = true };

        private LogFileRecording(IWin32Window owner, DocumentReadoutPresenter presenter)
        {
            mOwner = owner;
            mPresenter = presenter;
            Text = LanguageResources.GetString("LogFile");
            ClientSize = new System.Drawing.Size(420, 140);
            mAppendCheck.Text = LanguageResources.GetString("Append");
            mPathTextBox.Text = presenter.LogFileConfiguration.LogFilePath;
            mAppendCheck.Checked = presenter.LogFile.Append;
            mBrowseButton.Click += OnBrowse;
            AddRows(LanguageResources.GetString("File"), mPathTextBox, null, mBrowseButton, null, mAppendCheck);
        }

        public static LogFileRecording Create(object view, DocumentReadoutPresenter presenter)
        {
            Control owner = view as Control;
            if (owner != null && owner.InvokeRequired)
                return (LogFileRecording)owner.Invoke(new Func<LogFileRecording>(() => new LogFileRecording(owner, presenter)));
            return new LogFileRecording(owner, presenter);
        }

        public void Start()
        {
            Control owner = mOwner as Control;
            if (owner != null && owner.InvokeRequired)
            {
                owner.Invoke(new MethodInvoker(Start));
                return;
            }
            mPresenter.LogFile.Cancel = ShowDialog(mOwner) != DialogResult.OK;
        }

        private void OnBrowse(object sender, EventArgs e)
        {
            using (SaveFileDialog dialog = new SaveFileDialog { Filter = "CSV (*.csv)|*.csv", OverwritePrompt = false, FileName = mPathTextBox.Text })
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    mPathTextBox.Text = dialog.FileName;
            }
        }

        protected override void OnOk()
        {
            string path = mPathTextBox.Text.Trim();
            if (path.Length == 0)
            {
                ShowError(LanguageResources.GetString("InvalidFileName"));
                return;
            }
            mPresenter.LogFileConfiguration.LogFilePath = path;
            mPresenter.LogFile.Append = mAppendCheck.Checked;
            mPresenter.LogFile.NewFile = !mAppendCheck.Checked || !File.Exists(path);
            base.OnOk();
        }
    }
}
