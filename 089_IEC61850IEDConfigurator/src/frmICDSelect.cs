using System.Collections.ObjectModel;
using System.Windows.Forms;

namespace IEC61850_IED_Configurator
{
    /// <summary>
    /// Asks which of several installed templates with the same unique ID to use.
    /// </summary>
    internal class frmICDSelect : Form
    {
        private readonly ListBox lstTemplates = new ListBox();

        public frmICDSelect(ReadOnlyCollection<frmNewMCL.cTemplate> Templates)
        {
            Text = My.Resources.TITLE_NEW_CONFIGURATION;
            Width = 520;
            Height = 260;
            StartPosition = FormStartPosition.CenterParent;
            lstTemplates.Dock = DockStyle.Fill;
            lstTemplates.DisplayMember = "Template_filename";
            foreach (frmNewMCL.cTemplate template in Templates)
                lstTemplates.Items.Add(template);
            if (lstTemplates.Items.Count > 0)
                lstTemplates.SelectedIndex = 0;
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true, FlowDirection = FlowDirection.RightToLeft };
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            Controls.Add(lstTemplates);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
            lstTemplates.DoubleClick += (s, e) => { DialogResult = DialogResult.OK; };
        }

        /// <summary>
        /// The chosen template (none chosen: null).
        /// </summary>
        public frmNewMCL.cTemplate Item
        {
            get { return lstTemplates.SelectedItem as frmNewMCL.cTemplate; }
        }
    }
}
