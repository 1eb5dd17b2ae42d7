using System.Windows.Forms;
using Studio.Infrastructure;
using System;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Model;
using Melrovex.Globalization;
namespace Studio.View.Module.IEC103.Dialogs.DesignVersion
{
    public partial class DialogDesignVersion : Form
    {
        AIec103FileByDotNet file;
        /// <summary>
        /// Defines the interpretation of <see cref="DVEntry.DPType"/> as analog  value
        /// </summary>
        private static int DPTYP_ANALOG = 1;
        /// <summary>
        /// Defines the interpretation of <see cref="DVEntry.DPType"/> as selectable value
        /// </summary>
        private static int DPTYP_AUSWAHLTAB = 2;

        /// <summary>
        /// Initializes a new instance of the DialogDesignVersion class
        /// </summary>
        public DialogDesignVersion(AFileSetting mfile)
        {
            InitializeComponent();
            // The as-cast leaves this null when the setting is of another type.
            this.file = mfile as AIec103FileByDotNet;
        }

        /// <summary>
        /// Runs the update command of the design version and refreshes the list
        /// </summary>
        private void OnUpdate(object sender, System.EventArgs e)
        {
            var cmd = CommandManager.GetCommand("UpdateDesignVersion");
            // The command works on the file; the list is refilled afterwards so it shows what the
            // command changed.
            cmd.Execute(file, new EventArgs());
            FillListView();
        }

        /// <summary>
        /// Runs the log file command of the design version and refreshes the list
        /// </summary>
        private void OnLogFile(object sender, System.EventArgs e)
        {
            var cmd = CommandManager.GetCommand("LogFileDesignVersion");
            cmd.Execute(file, new EventArgs());
            FillListView();
        }

        /// <summary>
        /// Initializes a new instance of <see cref="DialogDesignVersionEdit"/> to present the definition section of a design version.
        /// A list with "checkboxes" appears to allow changing the diesgn version according to hardware definition manually
        /// </summary>
        private void OnDefinition(object sender, System.EventArgs e)
        {
            // Reloaded first so the definition list reflects the file's current state.
            file.LoadDVInformation();
            using(var dialog = new DialogDesignVersionEdit(file.GetDVDefEntries()))
            {
                if(dialog.ShowDialog() == DialogResult.OK)
                {
                    // Keys are indices into the list returned by GetDVDefEntries; values are the
                    // new checked states. Only items whose state differs from the start are
                    // present.
                    foreach(var entry in dialog.ChangedDefinitions)
                    {
                        file.SetDVDefEntryChecked(entry.Key, entry.Value);
                    }
                }
            }
        }

        /// <summary>
        /// Sets the translation strings as soon als dialog loads
        /// </summary>
        private void OnLoad(object sender, System.EventArgs e)
        {
            this.Text = LanguageResources.GetString("DesignVersion");
            columnHeaderDescription.Text = LanguageResources.GetString("Description");
            columnHeaderComponentsFitted.Text = LanguageResources.GetString("ComponentsFitted");
            mButtonUpdate.Text = LanguageResources.GetString("Update");
            mButtonLogFile.Text = LanguageResources.GetString("LogFile") + "...";
            mButtonDefinition.Text = LanguageResources.GetString("Definition");
            mButtonClose.Text = LanguageResources.GetString("Close");
            FillListView();
        }

        /// <summary>
        /// Called when a list view entry is double clickedd
        /// </summary>
        private void OnDoubleClickListView(object sender, System.EventArgs e)
        {
            var listView = sender as ListView;
            if (listView == null) return;
            // FillListView adds rows in GetDVEntries order without sorting, so the row index is
            // also the entry index.
            int index = listView.SelectedItems[0].Index;
            // Reloaded before the edit data for this entry is read.
            file.LoadDVInformation();
            file.LoadDVEntryEditData(index);
            // Only list and analog types open an editor; any other type does nothing on double
            // click.
            if (file.GetDVEntryEditData().Type == DPTYP_AUSWAHLTAB)
            {
                using (var dialog = new DialogDesignVersionMPList(file.GetDVEntryEditData()))
                {
                    if (dialog.ShowDialog() == DialogResult.OK)
                    {
                        file.SetDVListEntryValue(index, dialog.SelectedValue);
                        FillListView();
                    }
                }
            }
            else if (file.GetDVEntryEditData().Type == DPTYP_ANALOG)
            {
                using (var dialog = new DialogDesignVersionMPLin(file.GetDVEntryEditData()))
                {
                    if (dialog.ShowDialog() == DialogResult.OK)
                    {
                        file.SetDVAnalogEntryValue(index, dialog.NewValue);
                        // Blocking is applied after the new value, and only when the dialog
                        // reports it.
                        if (dialog.Blocked) file.SetDVAnalogEntryBlocked(index);
                        FillListView();
                    }
                }
            }
        }

        /// <summary>
        /// Event handler for the Close button in the dialog
        /// </summary>
        private void OnCloseButtonClick(object sender, EventArgs e)
        {
            Close();
            this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Fill the list view with data
        /// </summary>
        private void FillListView()
        {
            // Cleared first so repeated refreshes do not duplicate rows; the information is
            // re-read on every fill.
            listViewModuleEntries.Items.Clear();
            file.LoadDVInformation();
            foreach (DVEntry entry in file.GetDVEntries())
            {
                ListViewItem item = new ListViewItem(entry.Description);
                item.SubItems.Add(entry.ComponentsFitted);
                listViewModuleEntries.Items.Add(item);
            }
        }
    }
}
