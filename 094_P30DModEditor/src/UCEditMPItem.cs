/*
 * A WinForms control that shows and edits one MP item: its address, reference description,
 * user-defined description, and write-protected and invisible flags. setDModAccess wires in the
 * CDModGUI data source, a CAssumeReminder and a change callback. fill then selects an item through
 * CDModGUI, loads its values into the controls and registers them with the reminder as the
 * baseline. Each edit handler reports the new value to the reminder under the same key and calls
 * the callback with true. The getters return Indeterminate for a flag whose checkbox is disabled.
 */
using System;
using System.Drawing;
using System.Drawing.Text;

using System.Text;
using System.Windows.Forms;

using P30DModEditor;
using P30DModEditor.Utils;

namespace P30DModEditor
{
    public partial class UCEditMPItem : UserControl
    {
        /// <summary>
        /// Callback given to setDModAccess; the handlers below invoke it with true after any
        /// description or flag change.
        /// </summary>
        public delegate void MarkChangedDelegate(bool _mark);

        MarkChangedDelegate MarkChanged;
        CAssumeReminder m_AssumeReminder;
        CDModGUI m_DModGUI = null;

        public UCEditMPItem()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Applies the font from CDModGUI but leaves MarkChanged and m_AssumeReminder null until
        /// setDModAccess is called.
        /// </summary>
        public UCEditMPItem(CDModGUI _DModGUI)
        {
            InitializeComponent();
            m_DModGUI = _DModGUI;

            String strFontName = m_DModGUI.getProturaFontName();
            // Obtain the object's font
            tbUsrDefDescrpt.Font = new Font(strFontName, tbUsrDefDescrpt.Font.Size);
            tbRefDescrpt.Font = new Font(strFontName, tbRefDescrpt.Font.Size);
        }

        /// <summary>
        /// fill and registerReminder use m_AssumeReminder without a null check, so this must run
        /// before fill.
        /// </summary>
        public void setDModAccess(CDModGUI _DModGUI, CAssumeReminder _AssumeReminder, MarkChangedDelegate _MarkChanged)
        {
            m_DModGUI = _DModGUI;
            MarkChanged = _MarkChanged;
            m_AssumeReminder = _AssumeReminder;

            String strFontName = m_DModGUI.getProturaFontName();
            // Obtain the object's font
            tbUsrDefDescrpt.Font = new Font(strFontName, tbUsrDefDescrpt.Font.Size);
            tbRefDescrpt.Font = new Font(strFontName, tbRefDescrpt.Font.Size);
        }

        public void setInfoText(String _strInfoText)
        {
            tbInfoFlag.Text = _strInfoText;
        }
        public void clearInfoText()
        {
            tbInfoFlag.Text = "";
        }
        /// <summary>
        /// The edit controls end up disabled, so getUsrDefReadOnly and getUsrDefInvisibility return
        /// Indeterminate until fill or enableEditItems runs.
        /// </summary>
        public void clear()
        {
            tbMPAddress.Text = "";
            tbRefDescrpt.Text = "";
            tbUsrDefDescrpt.Enabled = false;
            tbUsrDefDescrpt.Text = "";
            cbWriteProtected.Enabled = false;
            cbWriteProtected.CheckState = CheckState.Unchecked;
            cbInvisible.Enabled = false;
            cbInvisible.CheckState = CheckState.Unchecked;
        }
        public String getUsrDefDescrpt()
        {
            return tbUsrDefDescrpt.Text;
        }
        public void setUsrDefDescrpt(String strText)
        {
            tbUsrDefDescrpt.Text = strText;
        }
        /// <summary>
        /// Setting Text from code resets TextBox.Modified to false, so this reports only edits the
        /// user typed after the last assignment.
        /// </summary>
        public bool isUsrDefDescrptModified()
        {
            return tbUsrDefDescrpt.Modified;
        }
        public bool isReadOnlyFocused()
        {
            return (cbWriteProtected.Focused);
        }
        public void setCBReadOnly(CheckState csState)
        {
            cbWriteProtected.CheckState = csState;
        }
        public bool isInvisibleFocused()
        {
            return cbInvisible.Focused;
        }
        public void setCBInvisible(CheckState csState)
        {
            cbInvisible.CheckState = csState;
        }
        /// <summary>
        /// For example, if a read-only parameter left cbWriteProtected disabled, this returns
        /// Indeterminate even when the box shows Checked.
        /// </summary>
        public CheckState getUsrDefReadOnly()
        {
            CheckState csValue = CheckState.Indeterminate;
            if (cbWriteProtected.Enabled)
            {
                csValue = cbWriteProtected.CheckState;
            }
            return csValue;
        }
        public CheckState getUsrDefInvisibility()
        {
            CheckState csValue = CheckState.Indeterminate;
            if (cbInvisible.Enabled)
            {
                csValue = cbInvisible.CheckState;
            }
            return csValue;
        }
        public void enableEditItems()
        {
            tbUsrDefDescrpt.Enabled = true;
            cbInvisible.Enabled = true;
            cbWriteProtected.Enabled = true;
        }
        public void disableEditItems()
        {
            tbUsrDefDescrpt.Enabled = false;
            cbInvisible.Enabled = false;
            cbWriteProtected.Enabled = false;
        }
        /// <summary>
        /// Returns without change if no CDModGUI is attached; otherwise setMPAccess selects the
        /// item, and every read below refers to it.
        /// </summary>
        public void fill(String strAddr, int iMPIndex)
        {
            if (null == m_DModGUI)
            {
                return;
            }

            m_DModGUI.setMPAccess(strAddr, iMPIndex);

            CDModGUI.TMultiState mpType = m_DModGUI.getMPTypeGeneral();
            // Date or time items are handled as NotSupported, which only changes the info text
            // below.
            if (m_DModGUI.IsDateOrTime())
            {
                mpType = CDModGUI.TMultiState.NotSupported;
            }

            CDModGUI.SMPItemsOnChange item;
            item = m_DModGUI.getCurrentMPItem();
            cbWriteProtected.Enabled = true;
            // A read-only parameter takes priority over the not-editable message and locks the
            // write-protect box.
            if (m_DModGUI.getMPReadOnly() == CheckState.Checked)
            {
                tbInfoFlag.Text = P30DMEdt.ResourceManager.GetString("STR_ReadOnlyParam");
                cbWriteProtected.Enabled = false;
            }
            else if (mpType == CDModGUI.TMultiState.NotSupported)
            {
                tbInfoFlag.Text = P30DMEdt.ResourceManager.GetString("STR_ValueNotEditable");
            }
            else
            {
                tbInfoFlag.Text = "";
            }
            cbInvisible.Enabled = true;
            // Assigning CheckState or Text here can raise the change handlers, which send values
            // to the reminder and call MarkChanged(true) during loading.
            cbInvisible.CheckState = item.InvsblFlagUsrDef;
            cbWriteProtected.CheckState = item.ROFlagUsrDef;

            tbMPAddress.Text = m_DModGUI.getMPAddress();
            tbRefDescrpt.Text = m_DModGUI.getMPRefDescrption();

            tbUsrDefDescrpt.Enabled = true;
            String strDspDscrptn = item.RegDscrptUsrDef;
            tbUsrDefDescrpt.Text = strDspDscrptn.TrimEnd();
            // MaxLength limits only user typing; the description loaded above is not cut to 20
            // characters.
            tbUsrDefDescrpt.MaxLength = 20;

            // This must be always the very last method call in fill()
            registerReminder();
        }
        /// <summary>
        /// Records the current values as the baseline under the same keys the change handlers use
        /// with setState.
        /// </summary>
        public void registerReminder()
        {
            m_AssumeReminder.registerMember("regionalLanguage", tbUsrDefDescrpt.Text);
            m_AssumeReminder.registerMember("cbWriteProtected", cbWriteProtected.CheckState.ToString());
            m_AssumeReminder.registerMember("cbInvisible", cbInvisible.CheckState.ToString());
        }

        /// <summary>
        /// Both callees are checked for null because this handler can fire before setDModAccess has
        /// supplied them.
        /// </summary>
        private void cbInvisible_CheckStateChanged(object sender, EventArgs e)
        {
            if (m_AssumeReminder != null)
            {
                m_AssumeReminder.setState("cbInvisible", cbInvisible.CheckState.ToString());
            }
            if (MarkChanged != null)
            {
                MarkChanged(true);
            }
        }
        private void cbWriteProtected_CheckStateChanged(object sender, EventArgs e)
        {
            if (m_AssumeReminder != null)
            {
                m_AssumeReminder.setState("cbWriteProtected", cbWriteProtected.CheckState.ToString());
            }
            if (MarkChanged != null)
            {
                MarkChanged(true);
            }
        }
        private void tbUsrDefDescrpt_TextChanged(object sender, EventArgs e)
        {
            if (m_AssumeReminder != null)
            {
                m_AssumeReminder.setState("regionalLanguage", tbUsrDefDescrpt.Text);
            }
            if (MarkChanged != null)
            {
                MarkChanged(true);
            }
        }
    }
}
