using System;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Settings;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Proposes the COMTRADE name of a disturbance record (start date and time, time code, with the
    /// substation and device when the options say so, company) and the folder to save it in; both
    /// can be edited.
    /// </summary>
    public class DialogSaveAsDisturbances : DialogBase
    {
        private readonly TextBox mFileNameTextBox = new TextBox();
        private readonly TextBox mFolderTextBox = new TextBox();

        public DialogSaveAsDisturbances(DateTime dateTime, string timeCode, string substation, string device, string company, string folderName)
        {
            Text = LanguageResources.GetString("SaveAs");
            ClientSize = new System.Drawing.Size(460, 150);
            mFileNameTextBox.Text = ComposeFileName(dateTime, timeCode, substation, device, company);
            mFolderTextBox.Text = folderName;
            AddRows(LanguageResources.GetString("FileName"), mFileNameTextBox, LanguageResources.GetString("Folder"), mFolderTextBox);
        }

        public string FileName
        {
            get { return mFileNameTextBox.Text.Trim(); }
        }

        public string FolderName
        {
            get { return mFolderTextBox.Text.Trim(); }
        }

        /// <summary>
        /// date,time,time code[,substation,device],company with the date in the configured order.
        /// </summary>
        private static string ComposeFileName(DateTime dateTime, string timeCode, string substation, string device, string company)
        {
            string dateFormat;
            switch (Studio.Settings.Properties.Settings.Default.ComtradeFileNameOutputFormat)
            {
                case ComtradeFileNameFormat.DDMMYY:
                    dateFormat = "ddMMyy";
                    break;
                case ComtradeFileNameFormat.YYYYMMDD:
                    dateFormat = "yyyyMMdd";
                    break;
                default:
                    dateFormat = "yyMMdd";
                    break;
            }

            string name = string.Join(",", dateTime.ToString(dateFormat, CultureInfo.InvariantCulture), dateTime.ToString("HHmmssfff", CultureInfo.InvariantCulture), timeCode);
            if (Studio.Settings.Properties.Settings.Default.ComtradeAddLocationToFileName)
                name = string.Join(",", name, substation, device);
            name = string.Join(",", name, company);

            foreach (char invalid in Path.GetInvalidFileNameChars())
                name = name.Replace(invalid, '_');
            return name;
        }

        protected override void OnOk()
        {
            if (FileName.Length == 0 || FileName.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 || !Directory.Exists(FolderName))
            {
                ShowError(LanguageResources.GetString("InvalidFileName"));
                return;
            }
            base.OnOk();
        }
    }
}
