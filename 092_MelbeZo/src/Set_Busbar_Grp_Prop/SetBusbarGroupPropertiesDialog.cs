/*
 * Builds a modal dialog that shows a busbar group's type and, for some types, lets the user pick
 * one or two free breaker CTs to link to. The constructor takes a per-breaker "already linked"
 * flag array and the zero-based group type, then fills and enables the CT lists to suit that type.
 * Callers may then use SetSelected and SetEditMode before showing the dialog. Apply checks the
 * choices, and the FormClosed handler parses the chosen entries back into 1-based breaker numbers
 * in the public return fields.
 */
using System;
using System.Data;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using MelbeZo.Main;
using MelbeZo.Globals;

namespace Set_Busbar_Grp_Prop
{
    public partial class SetBusbarGroupPropertiesDialog : Form
    {
        /// <summary>
        /// Zero-based group type indexes as passed to the constructor; the number shown in the
        /// label is one higher.
        /// </summary>
        private const int BB_GRP_TYPE_1_INDEX = 0;
        private const int BB_GRP_TYPE_2_INDEX = 1;
        private const int BB_GRP_TYPE_3_INDEX = 2;
        private const int BB_GRP_TYPE_4_INDEX = 3;
        private const int BB_GRP_TYPE_5_INDEX = 4;
        private const int BB_GRP_TYPE_6_INDEX = 5;

        /// <summary>
        /// Loaded from resources in ChangeLanguage, which must run before the label text is built
        /// from it.
        /// </summary>
        private string BB_GRP_LABEL_PREFIX;

        /// <summary>
        /// Set in FormClosed to the 1-based breaker number parsed from the chosen entry; left
        /// unchanged (0 by default) when the list is disabled or has no selection.
        /// </summary>
        public int i32RetLinkedCT1Index;
        public int i32RetLinkedCT2Index;

        /// <summary>
        /// Set through SetEditMode; decides whether Cancel asks for confirmation.
        /// </summary>
        private bool inEditMode;

        public SetBusbarGroupPropertiesDialog(bool[] boLinkedFdrList, int i32BbGrpTypeIndex)
        {
            InitializeComponent();

            // Overwrites the designer texts and sets BB_GRP_LABEL_PREFIX, so it must come before
            // the label is built below.
            ChangeLanguage();

            // For example, index 3 gives the prefix followed by "4".
            lblBbGrpTypeValue.Text = BB_GRP_LABEL_PREFIX + (i32BbGrpTypeIndex + 1).ToString();

            switch (i32BbGrpTypeIndex)
            {
                case BB_GRP_TYPE_1_INDEX:
                case BB_GRP_TYPE_2_INDEX:
                case BB_GRP_TYPE_3_INDEX:
                    // Setting DialogResult on a modal form during Load closes it as soon as it is
                    // shown, so types 1 to 3 return OK with no input and with empty CT lists.
                    DialogResult = DialogResult.OK;
                    this.Load += (sender, e) => { DialogResult = DialogResult.OK; };
                    break;
                case BB_GRP_TYPE_4_INDEX:
                case BB_GRP_TYPE_5_INDEX:
                    cboBbCT1.Enabled = true;
                    cboBbCT2.Enabled = false;
                    if (null != boLinkedFdrList)
                    {
                        // Only breakers whose flag is false are offered; entry text is the prefix
                        // plus the 1-based breaker number, so {true, false, false} yields entries
                        // for 2 and 3.
                        for (int i32BreakerIndex = 0; i32BreakerIndex < boLinkedFdrList.Length; i32BreakerIndex++)
                        {
                            if (false == boLinkedFdrList[i32BreakerIndex])
                            {
                                cboBbCT1.Items.Add(PREFIX.CT_NODE_TEXT + (i32BreakerIndex + 1).ToString());
                            }
                        }
                        if (0 != cboBbCT1.Items.Count)
                        {
                            cboBbCT1.SelectedIndex = 0;
                        }
                    }
                    break;
                case BB_GRP_TYPE_6_INDEX:
                    cboBbCT1.Enabled = true;
                    cboBbCT2.Enabled = true;
                    if(null != boLinkedFdrList)
                    {
                        for(int i32BreakerIndex = 0; i32BreakerIndex < boLinkedFdrList.Length; i32BreakerIndex++)
                        {
                            if(false == boLinkedFdrList[i32BreakerIndex])
                            {
                                cboBbCT1.Items.Add(PREFIX.CT_NODE_TEXT + (i32BreakerIndex + 1).ToString());
                                cboBbCT2.Items.Add(PREFIX.CT_NODE_TEXT + (i32BreakerIndex + 1).ToString());
                            }
                        }
                        // Both lists get the same entries, so CT1's count covers CT2; both start
                        // on the first entry, which Apply rejects as equal until one is changed.
                        if(0 != cboBbCT1.Items.Count)
                        {
                            cboBbCT1.SelectedIndex = 0;
                            cboBbCT2.SelectedIndex = 0;
                        }
                    }
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Call after construction to preselect the breakers already linked, given as 1-based
        /// numbers.
        /// </summary>
        public void SetSelected(int i32LinkedCT1Index, int i32LinkedCT2Index)
        {
            SetCTSelected(cboBbCT1, i32LinkedCT1Index);
            SetCTSelected(cboBbCT2, i32LinkedCT2Index);
        }

        /// <summary>
        /// Parses the number after the prefix in each entry and selects the first match; a number
        /// not in the list leaves the current selection, and a disabled list is skipped.
        /// </summary>
        private static void SetCTSelected(ComboBox cboBbCT, int i32LinkedCTIndex)
        {
            if (false == cboBbCT.Enabled)
            {
                return;
            }

            for (int i32CTIndex = 0; i32CTIndex < cboBbCT.Items.Count; i32CTIndex++)
            {
                if (i32LinkedCTIndex == Convert.ToInt32((cboBbCT.Items[i32CTIndex].ToString()).Substring(PREFIX.CT_NODE_TEXT.Length)))
                {
                    cboBbCT.SelectedIndex = i32CTIndex;
                    break;
                }
            }
        }

        public void SetEditMode(bool on)
        {
            inEditMode = on;
        }

        private void btnApply_Click(object sender, EventArgs e)
        {
            // Both lists enabled (type 6, or any type whose lists the constructor left untouched):
            // each needs a selection and the two must differ.
            if (cboBbCT1.Enabled && cboBbCT2.Enabled)
            {
                if (-1 == cboBbCT1.SelectedIndex)
                {
                    MsgBox.Show(MSG.CT1_NOT_ASSOCITATED, MsgType.Error, MsgBoxButtons.Ok);
                    return;
                }
                if (-1 == cboBbCT2.SelectedIndex)
                {
                    MsgBox.Show(MSG.CT2_NOT_ASSOCITATED, MsgType.Error, MsgBoxButtons.Ok);
                    return;
                }
                if (cboBbCT1.SelectedIndex == cboBbCT2.SelectedIndex)
                {
                    MsgBox.Show(MSG.CT1_AND_CT2_EQUAL, MsgType.Error, MsgBoxButtons.Ok);
                    return;
                }
            }
            else if( true == cboBbCT1.Enabled && false == cboBbCT2.Enabled)
            {
                if(-1 == cboBbCT1.SelectedIndex)
                {
                    MsgBox.Show(MSG.CT1_NOT_ASSOCITATED, MsgType.Error, MsgBoxButtons.Ok);
                    return;
                }
            }

            // Also reached with no checks when neither branch above applies.
            DialogResult = DialogResult.OK;
            this.Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // When editing, Cancel closes at once; when creating, it asks first and stays open if
            // the user declines.
            if (true == inEditMode)
            {
                this.Close();
            }
            else if (DialogResult.OK == MsgBox.Show(MSG.CANCEL_BB_GRP_CREATION, MsgType.Error, MsgBoxButtons.OkCancel))
            {
                this.Close();
            }
        }

        /// <summary>
        /// Runs on every close, including Cancel, so callers should check DialogResult before using
        /// the returned indexes.
        /// </summary>
        private void SetBbGrpProp_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (true == cboBbCT1.Enabled)
            {
                if( -1 != cboBbCT1.SelectedIndex)
                {
                    string strCT1Text = cboBbCT1.Items[cboBbCT1.SelectedIndex].ToString();
                    i32RetLinkedCT1Index = Convert.ToInt32(strCT1Text.Substring(PREFIX.CT_NODE_TEXT.Length));
                }
            }
            if (true == cboBbCT2.Enabled)
            {
                if (-1 != cboBbCT2.SelectedIndex)
                {
                    string strCT2Text = cboBbCT1.Items[cboBbCT2.SelectedIndex].ToString();
                    i32RetLinkedCT2Index = Convert.ToInt32(strCT2Text.Substring(PREFIX.CT_NODE_TEXT.Length));
                }
            }
        }

        /// <summary>
        /// Replaces the designer texts with resource strings looked up by key, and loads the prefix
        /// used for the group type label.
        /// </summary>
        private void ChangeLanguage()
        {
            this.Text = Program.m_ResourceManager.GetString("BGP_01_Title");
            lblBbCT1.Text = Program.m_ResourceManager.GetString("BGP_lblBbCT1");
            lblBbCT2.Text = Program.m_ResourceManager.GetString("BGP_lblBbCT2");
            lblBbGrpType.Text = Program.m_ResourceManager.GetString("BGP_lblBbGrpType");
            grpLinkWithP746.Text = Program.m_ResourceManager.GetString("BGP_grpLinkWithP746");
            btnApply.Text = Program.m_ResourceManager.GetString("BGP_btnApply");
            btnCancel.Text = Program.m_ResourceManager.GetString("BGP_btnCancel");
            BB_GRP_LABEL_PREFIX = Program.m_ResourceManager.GetString("BGP_BB_GRP_LABEL_PREFIX");
        }
    }
}
