/*
 * Presents a modal picker that lists GOOSE publishers as a tree of sub-network, IED, control block
 * and dataset member (FCDA) nodes, and exposes the member the user picked through read-only
 * properties. The tree is built either from an SCL file or from one or more MCL scratchpads,
 * depending on which constructor ran, and Initialise_display rebuilds it whenever the sub-net
 * filter radios change. Callers construct the form, call PerformPreProcessing to fill the tree,
 * may call Limit_selection to narrow it to one IED or GoID, and then show it. Clicking a node
 * updates the status bar and copies that node's details into the m_Prop_ fields, which the public
 * properties return. Only FCDA nodes whose datatype counts as supported enable the Select button.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Linq;
using System.Windows.Forms;

namespace IEC61850_IED_Configurator
{
    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class frmQuickPick : Form
    {
        #region "TreeNode_Goose Support Class"
        /// <summary>
        /// Tree node for one dataset member that carries the GOOSE details read from SCL or MCL
        /// data, so a click can copy them into the form's return properties without another lookup.
        /// Both builders create this type only for FCDA-level nodes; subnet, IED and control block
        /// nodes are plain TreeNodes, which is why the click handler casts only after checking the
        /// FCDA image keys.
        /// </summary>
        private class TreeNode_Goose : TreeNode
        {
            private int m_Prop_Idx;
            private int m_Prop_ElmIdx;
            private MCLLib.enumGSEBaseType m_Prop_MCL_Type;
            /// <summary>
            /// String details start empty rather than null, so an unset detail reads as empty text.
            /// </summary>
            private string m_Prop_AppID = string.Empty;
            private string m_Prop_SrcPath = string.Empty;
            private string m_Prop_GoID = string.Empty;
            private string m_Prop_Name = string.Empty;
            private string m_Prop_LdInst = string.Empty;
            private string m_Prop_LnClass = string.Empty;
            private string m_Prop_Dataset = string.Empty;
            private string m_Prop_Datatype = string.Empty;
            private string m_Prop_ConfRev = string.Empty;
            private string m_Prop_MAC_Addr = string.Empty;

            /// <summary>
            /// Name is the key used by TreeNodeCollection lookups and Text is the label shown. The
            /// same image is used selected or not, so the icon doesn't change on click. The image
            /// key is also what the form tests to tell node kinds apart.
            /// </summary>
            public TreeNode_Goose(string Name, string Text, string Image) : base(Text)
            {
                this.Name = Name;
                this.ImageKey = Image;
                this.SelectedImageKey = Image;
            }

            #region "Properties"
            /// <summary>
            /// Held as text: the SCL builder stores a decimal string such as "26" or "0000", and
            /// the MCL builder stores the service's AppID through ToString.
            /// </summary>
            public string GOOSE_AppID
            {
                get
                {
                    return m_Prop_AppID;
                }

                set
                {
                    m_Prop_AppID = value;
                }
            }

            public string GOOSE_FCDA_Source_path
            {
                get
                {
                    return m_Prop_SrcPath;
                }

                set
                {
                    m_Prop_SrcPath = value;
                }
            }

            public string GOOSE_GoID
            {
                get
                {
                    return m_Prop_GoID;
                }

                set
                {
                    m_Prop_GoID = value;
                }
            }

            public string GOOSE_Name
            {
                get
                {
                    return m_Prop_Name;
                }

                set
                {
                    m_Prop_Name = value;
                }
            }

            public string GOOSE_LdInst
            {
                get
                {
                    return m_Prop_LdInst;
                }

                set
                {
                    m_Prop_LdInst = value;
                }
            }

            public string GOOSE_LnClass
            {
                get
                {
                    return m_Prop_LnClass;
                }

                set
                {
                    m_Prop_LnClass = value;
                }
            }

            public string GOOSE_Dataset
            {
                get
                {
                    return m_Prop_Dataset;
                }

                set
                {
                    m_Prop_Dataset = value;
                }
            }

            /// <summary>
            /// Backed by m_Prop_Datatype; holds the datatype name as text from the SCL lookup,
            /// shown in the status bar through the %t placeholder.
            /// </summary>
            public string GOOSE_FCDA_SCL_type
            {
                get
                {
                    return m_Prop_Datatype;
                }

                set
                {
                    m_Prop_Datatype = value;
                }
            }

            /// <summary>
            /// The mapped GSE base type. GetDataAttrIcon compares it with the supported list, and
            /// the form returns it as GOOSE_FCDA_Datatype.
            /// </summary>
            public MCLLib.enumGSEBaseType GOOSE_FCDA_MCL_type
            {
                get
                {
                    return m_Prop_MCL_Type;
                }

                set
                {
                    m_Prop_MCL_Type = value;
                }
            }

            public string GOOSE_ConfRev
            {
                get
                {
                    return m_Prop_ConfRev;
                }

                set
                {
                    m_Prop_ConfRev = value;
                }
            }

            /// <summary>
            /// 1-based position of the member in its dataset, counted in the order the FCDA
            /// elements are walked; shown through %d for FCDA nodes.
            /// </summary>
            public int GOOSE_Object_index
            {
                get
                {
                    return m_Prop_Idx;
                }

                set
                {
                    m_Prop_Idx = value;
                }
            }

            /// <summary>
            /// Both builders set this to 1.
            /// </summary>
            public int GOOSE_Element_index
            {
                get
                {
                    return m_Prop_ElmIdx;
                }

                set
                {
                    m_Prop_ElmIdx = value;
                }
            }

            public string GOOSE_MAC_Address
            {
                get
                {
                    return m_Prop_MAC_Addr;
                }

                set
                {
                    m_Prop_MAC_Addr = value;
                }
            }
            #endregion

            #region "Sub-routines"
            /// <summary>
            /// Copies every detail except GOOSE_AppID and GOOSE_MAC_Address, because the
            /// second-subnet copy must take those two from the second address configuration;
            /// callers set them straight after this call. The argument is only read, never
            /// reassigned.
            /// </summary>
            public void CopyFCDADetails(ref TreeNode_Goose fcdaNode)
            {
                this.GOOSE_FCDA_Source_path = fcdaNode.GOOSE_FCDA_Source_path;
                this.GOOSE_GoID = fcdaNode.GOOSE_GoID;
                this.GOOSE_Name = fcdaNode.GOOSE_Name;
                this.GOOSE_LdInst = fcdaNode.GOOSE_LdInst;
                this.GOOSE_LnClass = fcdaNode.GOOSE_LnClass;
                this.GOOSE_Object_index = fcdaNode.GOOSE_Object_index;
                this.GOOSE_Element_index = fcdaNode.GOOSE_Element_index;
                this.GOOSE_Dataset = fcdaNode.GOOSE_Dataset;
                this.GOOSE_FCDA_SCL_type = fcdaNode.GOOSE_FCDA_SCL_type;
                this.GOOSE_FCDA_MCL_type = fcdaNode.GOOSE_FCDA_MCL_type;
                this.GOOSE_ConfRev = fcdaNode.GOOSE_ConfRev;
            }
            #endregion
        }
        #endregion

        #region "MCL_Scratchpad_data Support Class"
        /// <summary>
        /// Pairs MCL scratchpad data with the path of its associated template, which
        /// Initialise_from_MCL opens as an SCL file to look up member datatypes. Clone returns this
        /// same instance, so the form's copy of a scratchpad is the caller's object, and a change
        /// made through either is seen through the other.
        /// </summary>
        public class cMCL_Scratchpad_data : ICloneable
        {
            public object Clone()
            {
                return this;
            }

            public MCLLib.cMCLData Scratchpad = new MCLLib.cMCLData();
            public string Associated_Template = string.Empty;
        }
        #endregion

        #region "Constant and Variable Declarations"
        /// <summary>
        /// Image keys double as node-kind tags. The click handler, Set_property_data and
        /// GetDataAttrIcon decide what to do by comparing ImageKey with these strings, so they must
        /// match the key names set on Images_tv.
        /// </summary>
        private const string IMAGE_KEY_SUBNET = "Sub_net";
        private const string IMAGE_KEY_IED = "IED";
        private const string IMAGE_KEY_PUBLISHER = "Publisher";
        private const string IMAGE_KEY_FCDA = "FCDA_Supported";
        private const string IMAGE_KEY_FCDA_UNSUPP = "FCDA_Unsupported";

        /// <summary>
        /// The first two values also serve as indexes: m_Subnets[(int)filter] picks the subnet name
        /// to match and the local subnet node under which matching IEDs go, so SHOW_SUBNET_01 and
        /// SHOW_SUBNET_02 must stay 0 and 1. SHOW_ALL is only compared, never used as an index.
        /// </summary>
        public enum GOOSE_SUBNET_FILTER
        {
            SHOW_SUBNET_01 = 0,
            SHOW_SUBNET_02 = 1,
            SHOW_ALL = 2
        }
        private const uint SUBNET_01 = 0U;
        private const uint SUBNET_02 = 1U;

        /// <summary>
        /// When non-empty, Initialise_display reads from this file and ignores m_MCL_Scratchpads;
        /// only the first constructor sets it.
        /// </summary>
        private string m_SCL_file = string.Empty;
        /// <summary>
        /// Names of the local sub-networks. Index 0 fills the first radio's %s and is the node
        /// SelectSubnetRootNode selects; index 1, if present, enables and labels the second radio.
        /// </summary>
        private string[] m_Subnets = new string[] { string.Empty };
        /// <summary>
        /// An IED with exactly this name is skipped when a single-subnet filter is active; SHOW_ALL
        /// doesn't check it.
        /// </summary>
        private string m_Ignore_IED = string.Empty;
        /// <summary>
        /// Starts empty so Initialise_display can test Length when no scratchpad constructor ran.
        /// </summary>
        private cMCL_Scratchpad_data[] m_MCL_Scratchpads = new cMCL_Scratchpad_data[0];
        /// <summary>
        /// Saved by PerformPreProcessing so the radio handler can rebuild with the same list; null
        /// means every datatype counts as supported.
        /// </summary>
        private System.Collections.ArrayList m_Datatypes;

        /// <summary>
        /// ForeColor that marks nodes as unconnected or empty. The click handler counts and labels
        /// nodes by comparing against this colour, so a node counts as connected purely by having
        /// any other ForeColor.
        /// </summary>
        private Color m_Unconnected_colour = SystemColors.GrayText;

        // Return properties:
        private string m_Prop_AppID = string.Empty;
        /// <summary>
        /// These fields are filled from the clicked FCDA node by Set_property_data; whatever was
        /// last set is what the public properties report after the dialog closes with OK.
        /// </summary>
        private string m_Prop_SrcPath = string.Empty;
        private string m_Prop_GoID = string.Empty;
        private string m_Prop_Name = string.Empty;
        private string m_Prop_LdInst = string.Empty;
        private string m_Prop_LnClass = string.Empty;
        private string m_Prop_Dataset = string.Empty;
        private MCLLib.enumGSEBaseType m_Prop_Datatype;
        private string m_Prop_ConfRev = string.Empty;
        private int m_Prop_ObjIdx;
        private int m_Prop_ElmIdx;
        private string m_Prop_MAC_Addr = string.Empty;
        #endregion

        #region "Constructors"
        /// <summary>
        /// Builds the picker from an SCL file. Subnet_name is cloned so later changes to the
        /// caller's array don't reach the form; it must be non-null and, because m_Subnets[0] is
        /// read later, hold at least one name. InitializeComponent must run first, because
        /// New_common and the Name assignments use the controls it creates.
        /// </summary>
        public frmQuickPick(string pSCL_Filename, string[] Subnet_name, string Ignore_IED_name)
        {
            InitializeComponent();
            m_Subnets = (string[])Subnet_name.Clone();
            m_SCL_file = pSCL_Filename;
            m_Ignore_IED = Ignore_IED_name;
            New_common();

            // Set the control names as the generator gets this wrong!
            OK_Button.Name = "OK_Button";
            Cancel_Button.Name = "Cancel_Button";
            tvQuickPick.Name = "tvQuickPick";
            radShowConnectedOnly.Name = "radShowConnectedOnly";
            radShowAll.Name = "radShowAll";
            radShowSubnet2.Name = "radShowSubnet2";
        }

        /// <summary>
        /// Builds the picker from one scratchpad, stored as a one-element array so
        /// Initialise_from_MCL treats it like the array form. Because Clone returns the same
        /// instance, the stored element is the caller's object.
        /// </summary>
        public frmQuickPick(ref cMCL_Scratchpad_data MCL_Scratchpad, string[] Subnet_name, string Ignore_IED_name)
        {
            InitializeComponent();
            m_Subnets = (string[])Subnet_name.Clone();
            m_Ignore_IED = Ignore_IED_name;
            // Grows the initially empty array to one slot before it is filled.
            Array.Resize(ref m_MCL_Scratchpads, 1);
            m_MCL_Scratchpads[0] = (cMCL_Scratchpad_data)MCL_Scratchpad.Clone();
            New_common();

            // Set the control names as the generator gets this wrong!
            OK_Button.Name = "OK_Button";
            Cancel_Button.Name = "Cancel_Button";
            tvQuickPick.Name = "tvQuickPick";
            radShowConnectedOnly.Name = "radShowConnectedOnly";
            radShowAll.Name = "radShowAll";
            radShowSubnet2.Name = "radShowSubnet2";
        }
        /// <summary>
        /// Builds the picker from several scratchpads. Array.Clone copies only the array, so the
        /// scratchpad objects are shared with the caller. m_SCL_file stays empty, which sends
        /// Initialise_display to the MCL builder when the array isn't empty.
        /// </summary>
        public frmQuickPick(ref cMCL_Scratchpad_data[] MCL_Scratchpads, string[] Subnet_name, string Ignore_IED_name)
        {
            InitializeComponent();
            m_Subnets = (string[])Subnet_name.Clone();
            m_Ignore_IED = Ignore_IED_name;
            m_MCL_Scratchpads = (cMCL_Scratchpad_data[])MCL_Scratchpads.Clone();
            New_common();

            // Set the control names as the generator gets this wrong!
            OK_Button.Name = "OK_Button";
            Cancel_Button.Name = "Cancel_Button";
            tvQuickPick.Name = "tvQuickPick";
            radShowConnectedOnly.Name = "radShowConnectedOnly";
            radShowAll.Name = "radShowAll";
            radShowSubnet2.Name = "radShowSubnet2";
        }
        #endregion

        #region "Public Functions"
        /// <summary>
        /// Must be called after construction and before the form is shown, because the tree stays
        /// empty until it runs. It fills the radio texts from m_Subnets, saves the datatype list
        /// for later rebuilds, gives help keywords to controls that lack one, and builds the tree
        /// for the first subnet or for all subnets. Radio states are left as the designer set them,
        /// so with bShowAll the first radio still appears checked. Returns Initialise_display's
        /// result: false on a failed SCL read, or when there is neither a file nor a scratchpad.
        /// </summary>
        public bool PerformPreProcessing(ArrayList Supported_datatypes = null, bool bShowAll = false)
        {
            // Set the form title
            Text = (new cFormTitles(string.Empty)).CompileFormTitle(cFormTitles.MyFormType.GOOSE_QUICK_PICK);

            // Tailor the radio buttons for the sub-nets
            radShowConnectedOnly.Text = radShowConnectedOnly.Text.Replace("%s", m_Subnets[0]);
            // The second radio's designer text contains a single '2', which Replace swaps for the
            // second subnet name. With only one subnet the radio stays visible but disabled.
            if (m_Subnets.Length > 1)
            {
                radShowSubnet2.Enabled = true;
                radShowSubnet2.Text = radShowSubnet2.Text.Replace("2", m_Subnets[1]);
            }
            else
            {
                radShowSubnet2.Enabled = false;
            }

            // Save the supported datatypes
            m_Datatypes = Supported_datatypes;

            // Extend the help keywords
            Register_controls_help_keyword(Controls, MyHelpProvider.GetHelpKeyword(this));

            // Update the visuals
            bool bSuccess = true;
            // The first build calls Initialise_display directly rather than going through the
            // radios, so Display_options_Changed and SelectSubnetRootNode don't run here and no
            // node is pre-selected.
            if (bShowAll)
            {
                bSuccess = Initialise_display(Supported_datatypes, GOOSE_SUBNET_FILTER.SHOW_ALL);
            }
            else
            {
                bSuccess = Initialise_display(Supported_datatypes, GOOSE_SUBNET_FILTER.SHOW_SUBNET_01);
            }
            return bSuccess;
        }

        /// <summary>
        /// Prunes the built tree to publishers matching GoID, and also to IED_Name when that is
        /// non-empty, and hides the three filter radios, which stops the user from rebuilding the
        /// tree. The tree's levels are subnet, IED, control block and FCDA; IED and control block
        /// nodes are matched on Text, which for a block is its GoID or, when that is empty, its
        /// name. Returns false for an empty GoID, when nothing survives even under SHOW_ALL, or on
        /// any exception.
        /// </summary>
        public bool Limit_selection(string IED_Name, string GoID, string Filter_error_msg)
        {
            // Check inputs
            if (string.IsNullOrEmpty(GoID))
            {
                return false;
            }

            try
            {
                // Go through the various child nodes and remove the IED or GoCB nodes that are no longer relevant
                var nRemove_sn = new System.Collections.ArrayList();
                // Remove the overview options if not required
                radShowConnectedOnly.Visible = false;
                radShowAll.Visible = false;
                radShowSubnet2.Visible = false;
                // Go through all the nodes
                foreach (TreeNode qpchild in tvQuickPick.Nodes)
                {
                    // First Go through the subnet size to find those that remain
                    var nRemove_ch = new System.Collections.ArrayList();
                    // Nodes to drop are collected into lists and removed only after each loop
                    // ends, so no collection is changed while it is being enumerated.
                    foreach (TreeNode ch in qpchild.Nodes)
                    {
                        // First go through the various IED elements to find those that remain
                        if (!string.IsNullOrEmpty(IED_Name) && !ch.Text.Equals(IED_Name))
                        {
                            // Move ahead if this doesn't match the required IED!
                            nRemove_ch.Add(ch);
                        }
                        else
                        {
                            // Now go through the various GoID sections to find those that remain
                            var nRemove_tch = new System.Collections.ArrayList();
                            foreach (TreeNode tch in ch.Nodes)
                            {
                                if (!tch.Text.Equals(GoID))
                                {
                                    nRemove_tch.Add(tch);
                                }
                            }

                            // Remove the elements that are no longer valid
                            foreach (TreeNode tch in nRemove_tch)
                            {
                                ch.Nodes.Remove(tch);
                            }

                            // Remove the IED we're examining if there are no valid elements
                            if (string.IsNullOrEmpty(IED_Name) && ch.Nodes.Count == 0)
                            {
                                nRemove_ch.Add(ch);
                            }
                        }
                    }

                    // Remove the elements that are no longer valid
                    foreach (TreeNode ch in nRemove_ch)
                    {
                        qpchild.Nodes.Remove(ch);
                    }

                    // Note any subnet that has zero elements
                    if (qpchild.Nodes.Count == 0)
                    {
                        nRemove_sn.Add(qpchild);
                    }
                }

                // Remove the subnets that are no longer valid
                foreach (TreeNode qpchild in nRemove_sn)
                {
                    tvQuickPick.Nodes.Remove(qpchild);
                }

                // When nothing is left under the current filter, checking radShowAll raises
                // CheckedChanged, and Display_options_Changed rebuilds the whole tree with
                // SHOW_ALL; the recursive call then prunes that tree. The recursion goes at most
                // one level deep, because radShowAll is checked on the second pass and an empty
                // result there returns false, so the warning is shown only by the outer call.
                if (tvQuickPick.Nodes.Count == 0 & !radShowAll.Checked)
                {
                    radShowAll.Checked = true;
                    if (!Limit_selection(IED_Name, GoID, Filter_error_msg))
                    {
                        cApplicationMessageBox.Show(Filter_error_msg, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return false;
                    }
                }
                else if (tvQuickPick.Nodes.Count == 0)
                {
                    return false;
                }
            }
            catch
            {
                return false;
            }
            return true;
        }
        #endregion

        #region "Properties"
        /// <summary>
        /// Converts the stored text using the Visual Basic conversion rules. The SCL builder stores
        /// decimal text, so "26" gives 26 and the unconnected "0000" gives 0.
        /// </summary>
        public int GOOSE_AppID
        {
            get
            {
                return Conversions.ToInteger(m_Prop_AppID);
            }
        }

        public string GOOSE_FCDA_Source_path
        {
            get
            {
                return m_Prop_SrcPath;
            }
        }

        public string GOOSE_GoID
        {
            get
            {
                return m_Prop_GoID;
            }
        }

        public string GOOSE_Name
        {
            get
            {
                return m_Prop_Name;
            }
        }

        public string GOOSE_LnClass
        {
            get
            {
                return m_Prop_LnClass;
            }
        }

        public string GOOSE_LdInst
        {
            get
            {
                return m_Prop_LdInst;
            }
        }

        public string GOOSE_Dataset
        {
            get
            {
                return m_Prop_Dataset;
            }
        }

        /// <summary>
        /// Returns the mapped MCL base type, not the SCL type name shown in the status bar.
        /// </summary>
        public MCLLib.enumGSEBaseType GOOSE_FCDA_Datatype
        {
            get
            {
                return m_Prop_Datatype;
            }
        }

        public string GOOSE_ConfRev
        {
            get
            {
                return m_Prop_ConfRev;
            }
        }

        /// <summary>
        /// 1-based position of the chosen member within its dataset.
        /// </summary>
        public int GOOSE_Object_index
        {
            get
            {
                return m_Prop_ObjIdx;
            }
        }

        public int GOOSE_Element_index
        {
            get
            {
                return m_Prop_ElmIdx;
            }
        }

        public string GOOSE_MAC_Address
        {
            get
            {
                return m_Prop_MAC_Addr;
            }
        }
        #endregion

        #region "GUI Event Functions"
        /// <summary>
        /// Runs for any click except the right button, including on a node that is already
        /// selected. It builds a status message from resource templates by replacing placeholders,
        /// enables Select only for supported FCDA nodes, and then copies or clears the return
        /// properties through Set_property_data. Subnet nodes match none of the image-key branches
        /// and get an empty status line with no image.
        /// </summary>
        private void tvQuickPick_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            // Ignore the right mouse button
            if (Equals(e.Button, MouseButtons.Right))
            {
                return;
            }

            // Extract the details based on the node selected
            string sStatusText = string.Empty;
            Image imageStatus = null;
            if (string.Equals(e.Node.ImageKey, IMAGE_KEY_IED))
            {
                // Count connected publishers
                sStatusText = My.Resources.GOOSE_QUICKPICK_IED_INFO.Replace("%s", e.Node.Text);
                sStatusText = sStatusText.Replace("%d", e.Node.Nodes.Count.ToString());
                var gocb_connected_cnt = default(int);
                foreach (TreeNode gocb in e.Node.Nodes)
                {
                    if (gocb.ForeColor != m_Unconnected_colour)
                    {
                        gocb_connected_cnt += 1;
                    }
                }
                sStatusText = sStatusText.Replace("%c", gocb_connected_cnt.ToString());
                imageStatus = Images_tv.Images[IMAGE_KEY_IED];
            }
            else if (string.Equals(e.Node.ImageKey, IMAGE_KEY_PUBLISHER))
            {
                // Show the name of the Control Block
                if (e.Node.ForeColor == m_Unconnected_colour)
                {
                    sStatusText = My.Resources.GOOSE_QUICKPICK_GOCB_UNCONNECTED.Replace("%s", e.Node.Text);
                }
                else
                {
                    sStatusText = My.Resources.GOOSE_QUICKPICK_GOCB_CONNECTED.Replace("%s", e.Node.Text);
                }
                imageStatus = Images_tv.Images[IMAGE_KEY_PUBLISHER];
            }
            else if (string.Equals(e.Node.ImageKey, IMAGE_KEY_FCDA) | string.Equals(e.Node.ImageKey, IMAGE_KEY_FCDA_UNSUPP))
            {
                // Show the datatype and the element index
                sStatusText = Conversions.ToString(Interaction.IIf(string.Equals(e.Node.ImageKey, IMAGE_KEY_FCDA), My.Resources.GOOSE_QUICKPICK_FCDA_INFO_SUPPORTED, My.Resources.GOOSE_QUICKPICK_FCDA_INFO_UNSUPPORTED)).Replace("%s", e.Node.Text);
                sStatusText = sStatusText.Replace("%t", ((TreeNode_Goose)e.Node).GOOSE_FCDA_SCL_type);
                sStatusText = sStatusText.Replace("%d", ((TreeNode_Goose)e.Node).GOOSE_Object_index.ToString());
                imageStatus = Images_tv.Images[e.Node.ImageKey];
            }
            Set_status_text(sStatusText, imageStatus);

            // Enable / disable the OK button
            OK_Button.Enabled = string.Equals(e.Node.ImageKey, IMAGE_KEY_FCDA);
            // A local copy is passed because Set_property_data takes its node by ref.
            var withEventatNode = e.Node;
            Set_property_data(ref withEventatNode);
        }

        /// <summary>
        /// Leaves the m_Prop_ fields as the last click set them; the caller reads those after
        /// ShowDialog returns OK.
        /// </summary>
        private void OK_Button_Click(object sender, EventArgs e)
        {
            // Trigger on OK
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// The reset runs before Close, so a caller that reads properties after Cancel sees the
        /// reset values.
        /// </summary>
        private void Cancel_Button_Click(object sender, EventArgs e)
        {
            // Trigger on Cancel - reset the props just to be sure
            DialogResult = DialogResult.Cancel;
            Reset_property_data();
            Close();
        }

        /// <summary>
        /// Wired to CheckedChanged on all three radios, so it runs for the radio being unchecked as
        /// well as for the one being checked. The filter is read from the radios' current states
        /// rather than from sender, and the tree is rebuilt on every call.
        /// </summary>
        private void Display_options_Changed(object sender, EventArgs e)
        {
            GOOSE_SUBNET_FILTER subnetIdx = GOOSE_SUBNET_FILTER.SHOW_SUBNET_01;
            if (!radShowConnectedOnly.Checked)
            {
                if (radShowSubnet2.Checked)
                {
                    subnetIdx = GOOSE_SUBNET_FILTER.SHOW_SUBNET_02;
                }
                else
                {
                    subnetIdx = GOOSE_SUBNET_FILTER.SHOW_ALL;
                }
            }
            Initialise_display(m_Datatypes, subnetIdx);
            // Runs after the rebuild because the nodes it selects are new, and it discards the
            // previous pick.
            SelectSubnetRootNode();
        }

        /// <summary>
        /// Finds the node by name, not by position. If no node matches, nothing changes, including
        /// the return properties and the Select button.
        /// </summary>
        private void SelectSubnetRootNode()
        {
            // Clear any previously selected node
            var quickPick_node = Find_SubNet_node(m_Subnets[0]);
            if (quickPick_node is object)
            {
                tvQuickPick.SelectedNode = quickPick_node;
                Set_status_text();
                OK_Button.Enabled = false;
                TreeNode nullNode = null;
                Set_property_data(ref nullNode);
            }
        }
        #endregion

        #region "Subroutines"
        /// <summary>
        /// Turns the address configuration's AppID text into a decimal string. A leading 0x is
        /// removed, the rest is left-padded to four hex digits, and Conversion.Val parses it as
        /// hex; for example "0x1A" becomes "1A", then "001A", then 26, stored as "26". An
        /// unconnected configuration stores "0000" without reading AppID.
        /// </summary>
        private void WriteAppIdToFcdaNode(ref TreeNode_Goose FcdaNode, ref SCLLib.cGooseAddressConfiguration gcbAddr)
        {
            if (gcbAddr.Connected)
            {
                string appId = gcbAddr.AppID;
                // StartsWith is case-sensitive here, so only a lower-case 0x prefix is removed.
                if (appId.StartsWith("0x"))
                {
                    appId = appId.Remove(0, 2);
                }
                FcdaNode.GOOSE_AppID = appId.PadLeft(4, '0');
                FcdaNode.GOOSE_AppID = Convert.ToInt32(Conversion.Val("&h" + FcdaNode.GOOSE_AppID)).ToString();
            }
            else
            {
                FcdaNode.GOOSE_AppID = "0000";
            }
        }

        /// <summary>
        /// dataTypeScl comes back from the SCL lookup and must not be null. The enumeration size is
        /// looked up only for ENUM types, and every other type is mapped with the default size.
        /// </summary>
        private void GetDataAttrType(ref SCLLib.cSCL scl, string iedName, SCLLib.cPath fcda, ref string dataTypeScl, ref MCLLib.enumGSEBaseType dataTypeMcl)
        {
            // Both results come back through ref parameters: dataTypeScl receives the type name,
            // and dataTypeMcl receives the GSE base type derived from that name and, for enums,
            // their size.
            string dataType_id = string.Empty;
            SCLLib.cSCL.ENUM_SIZE dataType_size = default(SCLLib.cSCL.ENUM_SIZE);
            var doName = "";
            dataTypeScl = scl.GetDataElementType(iedName, fcda, ref dataType_id, ref doName);
            // The name is upper-cased before comparing, so "Enum" and "ENUM" both trigger the size
            // lookup.
            if (string.Equals(dataTypeScl.ToUpperInvariant(), "ENUM"))
            {
                dataType_size = scl.DetermineEnumerationSize(dataType_id);
            }
            // A throwaway cMCL is created only to reach Get_GSE_Base_datatype.
            var tempMCL = new MCLLib.cMCL(null);
            dataTypeMcl = tempMCL.Get_GSE_Base_datatype(dataTypeScl, dataType_size);
        }

        /// <summary>
        /// Returns the supported-FCDA key when no list is given, so a null list treats every type
        /// as supported. With a list, the result is the unsupported key unless some entry equals
        /// dataTypeMCL, so an empty list marks every member unsupported. Entries must be
        /// enumGSEBaseType values, because the foreach casts each one.
        /// </summary>
        private string GetDataAttrIcon(MCLLib.enumGSEBaseType dataTypeMCL, ref ArrayList Supported_datatypes)
        {
            var GetDataAttrIco = IMAGE_KEY_FCDA;
            if (Supported_datatypes is object)
            {
                GetDataAttrIco = IMAGE_KEY_FCDA_UNSUPP;
                foreach (MCLLib.enumGSEBaseType supp_dtype in Supported_datatypes)
                {
                    if (dataTypeMCL == supp_dtype)
                    {
                        GetDataAttrIco = IMAGE_KEY_FCDA;
                        break;
                    }
                }
            }
            return GetDataAttrIco;
        }

        /// <summary>
        /// Case-insensitive search done by upper-casing both sides; returns the index of the first
        /// match or -1. For example, {"Ie110", "IE211"} searched for "ie211" returns 1. Callers use
        /// the index as the IED's slot for that subnet.
        /// </summary>
        private int FindSubnetInPublisher(string[] pubSubnets, string SubNetName)
        {
            var FindSubnetInPublish = -1;
            var nIdx = 0;
            SubNetName = SubNetName.ToUpper();
            foreach (string sName in pubSubnets)
            {
                if (string.Equals(pubSubnets[nIdx].ToUpper(), SubNetName))
                {
                    FindSubnetInPublish = nIdx;
                    break;
                }
                nIdx += 1;
            }
            return FindSubnetInPublish;
        }

        /// <summary>
        /// For each name, reuses the tree node that Find_SubNet_node finds or else adds a new gray
        /// root node, and stores it in SnNodes at the same index, so slot i pairs with the IED's
        /// i-th subnet. SnNodes needs at least as many slots as SubnetNames. Existing nodes keep
        /// their colour and font.
        /// </summary>
        private void AddPubSubnetNodes(ref string[] SubnetNames, ref TreeNode[] SnNodes)
        {
            // Create the nodes for the subnetNames
            uint nIdx = 0;
            foreach (string sName in SubnetNames)
            {
                SnNodes[(int)nIdx] = Find_SubNet_node(SubnetNames[(int)nIdx]);
                if (SnNodes[(int)nIdx] is null)
                {
                    SnNodes[(int)nIdx] = tvQuickPick.Nodes.Add(SubnetNames[(int)nIdx], SubnetNames[(int)nIdx], IMAGE_KEY_SUBNET, IMAGE_KEY_SUBNET);
                    // Show it as unconnected until proved otherwise
                    SnNodes[(int)nIdx].ForeColor = SystemColors.GrayText;
                }
                nIdx += 1;
            }
        }

        /// <summary>
        /// Adds one bold root node per entry of m_Subnets, in order, and returns them in an array
        /// of the same length. Index i holds the node for m_Subnets[i], which the filtered builders
        /// rely on when they index by the filter value.
        /// </summary>
        private TreeNode[] CreateLocalSubnetNodes()
        {
            var CreateLocalSubnetNodes1 = new TreeNode[0];
            Array.Resize(ref CreateLocalSubnetNodes1, m_Subnets.Length);
            int nIdx = 0;
            foreach (string sName in m_Subnets)
            {
                CreateLocalSubnetNodes1[nIdx] = Create_local_SubNet_node(m_Subnets[nIdx]);
                nIdx += 1;
            }
            return CreateLocalSubnetNodes1;
        }

        /// <summary>
        /// Paints a vertical gradient from the professional rafting colour to white into a bitmap
        /// sized to the form at this moment, and uses it as the background. The help file path
        /// joins the application's startup folder with the resource string.
        /// </summary>
        private void New_common()
        {

            // Initialise the background - as a transparent bitmap
            var background = new Bitmap(Size.Width, Size.Height, PixelFormat.Format32bppArgb);
            var g = Graphics.FromImage(background);
            var oRect = new RectangleF(0.0f, 0f, Size.Width, Size.Height);
            var oBrush = new LinearGradientBrush(oRect, ProfessionalColors.RaftingContainerGradientEnd, Color.White, LinearGradientMode.Vertical);
            g.FillRectangle(oBrush, oRect);
            BackgroundImage = background;
            g.Dispose();

            // Set the help file
            MyHelpProvider.HelpNamespace = Application.StartupPath + My.Resources.HelpFile;
        }

        /// <summary>
        /// Clears the tree and rebuilds it from whichever source is set, preferring the SCL file.
        /// With neither source, the tree stays empty and false is returned. Layout is suspended
        /// during the rebuild so the many Add calls don't each trigger a relayout.
        /// </summary>
        private bool Initialise_display(ArrayList Supported_datatypes, GOOSE_SUBNET_FILTER SubnetFilter)
        {
            bool bSucceed = false;

            // Clear / destroy the contents of the treeview
            tvQuickPick.SuspendLayout();
            tvQuickPick.Nodes.Clear();

            // Go through the SCL file or the MCL Scratchpads, extracting the GoCBs and associated FCDA information
            if (!string.IsNullOrEmpty(m_SCL_file))
            {
                bSucceed = Initialise_from_SCL(Supported_datatypes, SubnetFilter);
            }
            else if (m_MCL_Scratchpads.Length != 0)
            {
                bSucceed = Initialise_from_MCL(Supported_datatypes, SubnetFilter);
            }

            // Resume the layout
            tvQuickPick.ResumeLayout();
            return bSucceed;
        }

        /// <summary>
        /// Walks every IED in the SCL summary and, for each IED, its published control blocks and
        /// their dataset members, adding subnet, IED, block and FCDA nodes. Under a single-subnet
        /// filter, only connected IEDs on the chosen subnet, other than the ignored one, are added,
        /// under the local subnet node. Under SHOW_ALL every IED is added under a node for each
        /// subnet it names. Any exception is caught and makes the result false, leaving whatever
        /// nodes were already added.
        /// </summary>
        private bool Initialise_from_SCL(ArrayList Supported_datatypes, GOOSE_SUBNET_FILTER dispFilter)
        {
            bool functionReturnValue = true;
            int nIdx;
            // Catch unforeseen failures
            try
            {
                // Create the two sample nodes
                TreeNode[] quickPick_snNode = CreateLocalSubnetNodes();

                // Generate the IED summary
                var scl_ctrl = new SCLLib.cSCL(m_SCL_file);
                var iedSummary = scl_ctrl.GenerateIEDSummary();
                if (iedSummary is null)
                {
                    // No summary means there is nothing to list; this still counts as success,
                    // with only the local subnet nodes shown.
                    return true;
                }

                // Go through the IED summary, removing the access points we don't require
                foreach (SCLLib.cIEDIdentification ied in iedSummary)
                {
                    // Create the two nodes per IED (initially null)
                    TreeNode[] quickPick_iedNode = new TreeNode[1];
                    // -1 marks SHOW_ALL below; in filtered mode it is replaced by the IED's slot
                    // for the chosen subnet.
                    nIdx = -1;

                    // Get the subnet names from the IED summary
                    var iedSubnetNames = ied.GetSubnetNames();
                    // An IED with bRejuv has a second address configuration, so it gets two IED
                    // slots. The subnet node array is also sized to two, so SHOW_ALL can place
                    // nodes for both of the IED's subnets.
                    if (ied.bRejuv)
                    {
                        Array.Resize(ref quickPick_iedNode, 2);
                        Array.Resize(ref quickPick_snNode, 2);
                    }

                    // Do comparison of the subnet name with the idx.
                    // If they are the same, then add it as the IED to the quickPick region
                    if (dispFilter == GOOSE_SUBNET_FILTER.SHOW_ALL)
                    {
                        // If 'show all' is selected, then add the sn [Ie110, Ie211, Ie220, Ie310, etc]
                        // and the ied [_Generic_Io, LLNODN, etc] node to the treeview
                        string[] snName = ied.GetSubnetNames();
                        // Slot i of quickPick_snNode now holds the node for the IED's i-th subnet
                        // name, which the loop below relies on; these entries carry over to later
                        // IEDs.
                        AddPubSubnetNodes(ref snName, ref quickPick_snNode);

                        // Add the IED names
                        int lastSnIdx = iedSubnetNames.Length - 1;
                        for (int snIdx = 0, loopTo = lastSnIdx; snIdx <= loopTo; snIdx++)
                        {
                            // The IED gets one node under each subnet it names, stored in the
                            // matching slot.
                            quickPick_iedNode[(int)snIdx] = quickPick_snNode[(int)snIdx].Nodes.Add(ied.IEDName, ied.IEDName, IMAGE_KEY_IED, IMAGE_KEY_IED);
                        }
                    }
                    else
                    {
                        // Check if the current subnet is the one for the FilterIdx specified
                        nIdx = FindSubnetInPublisher(iedSubnetNames, m_Subnets[(int)dispFilter]);

                        // Abort if it equates to a negative idx, or if it's the one we're trying to ignore
                        if (!ied.Connected | nIdx < 0 | string.Equals(ied.IEDName, m_Ignore_IED))
                        {
                            // Reached when the IED isn't connected, doesn't name the chosen
                            // subnet, or is the ignored IED; the non-short-circuit | operators
                            // evaluate every condition.
                            continue;
                        }

                        // Record the IED node
                        quickPick_iedNode[nIdx] = quickPick_snNode[(int)dispFilter].Nodes.Add(ied.IEDName, ied.IEDName, IMAGE_KEY_IED, IMAGE_KEY_IED);
                    }

                    // Extract the GOOSE connections
                    var gcbList = scl_ctrl.ExtractGooseControlBlocks(ied.IEDName, ied.APName);
                    // An IED whose block list is null keeps its node but is never grayed, because
                    // the graying below sits inside this block.
                    if (gcbList is object)
                    {

                        // Go through the list of GOOSE Control Blocks, selecting those enabled to be 'published'
                        foreach (SCLLib.cGooseControlBlock gcb in gcbList)
                        {

                            // Extract the GOOSE address configuration
                            var gcbAddr = scl_ctrl.ExtractGooseAddressConfiguration(ied.IEDName, ied.APName, gcb.Name, gcb.LDName.Inst);
                            // Set only for bRejuv IEDs whose second configuration publishes; it
                            // gates the second-slot branches below.
                            var nScndIdx_addressUsed = false;
                            SCLLib.cGooseAddressConfiguration gcbAddr_ix2 = null;
                            if (ied.bRejuv)
                            {
                                // Extract the GOOSE configuration for Ix2, and check for 'publish' status
                                gcbAddr_ix2 = scl_ctrl.ExtractGooseIx2AddressConfig(ied.IEDName, ied.APName, gcb.Name, gcb.LDName.Inst);
                                nScndIdx_addressUsed = gcbAddr_ix2.bPublish;
                            }

                            // Only proceed if push is indicated for ix1 or ix2
                            if (gcbAddr.bPublish | nScndIdx_addressUsed)
                            {
                                // If the GoID is not set, then try to compile it together for better searching
                                if (string.IsNullOrEmpty(gcb.GoID))
                                {
                                    // A missing GoID is built as IED + LD + "/" + LN + "$GO$" +
                                    // block name and written back onto gcb. It then becomes the
                                    // node text that Limit_selection matches.
                                    gcb.GoID = string.Format("{0}{1}/{2}$GO${3}", ied.IEDName, gcb.LDName, gcb.LNName, gcb.Name);
                                }

                                // Add the GOOSE Control Block to the TreeView
                                TreeNode[] gcbNode = new TreeNode[2];
                                // nIdx < 0 only under SHOW_ALL. There, a block is added under each
                                // slot that publishes, whether connected or not, and unconnected
                                // ones are grayed.
                                if (nIdx < 0)
                                {
                                    // This works as we're dealing ALL GOOSE
                                    if (gcbAddr.bPublish)
                                    {
                                        gcbNode[0] = quickPick_iedNode[0].Nodes.Add(gcb.Name, Conversions.ToString(Interaction.IIf(string.IsNullOrEmpty(gcb.GoID), gcb.Name, gcb.GoID)), IMAGE_KEY_PUBLISHER, IMAGE_KEY_PUBLISHER);
                                        if (!gcbAddr.Connected)
                                        {
                                            gcbNode[0].ForeColor = m_Unconnected_colour;
                                        }
                                    }
                                    if (nScndIdx_addressUsed)
                                    {
                                        gcbNode[1] = quickPick_iedNode[1].Nodes.Add(gcb.Name, Conversions.ToString(Interaction.IIf(string.IsNullOrEmpty(gcb.GoID), gcb.Name, gcb.GoID)), IMAGE_KEY_PUBLISHER, IMAGE_KEY_PUBLISHER);
                                        if (!gcbAddr_ix2.Connected)
                                        {
                                            gcbNode[1].ForeColor = m_Unconnected_colour;
                                        }
                                    }
                                }
                                else if (Equals(nIdx, 0)) // Publisher is on subnet 0
                                {
                                    // On the first slot a block is listed only when it is
                                    // connected, publishing and has a dataset; otherwise the loop
                                    // moves to the next block.
                                    if (!gcbAddr.Connected | !gcbAddr.bPublish | string.IsNullOrEmpty(gcb.DataSet))
                                    {
                                        continue;
                                    }
                                    gcbNode[0] = quickPick_iedNode[0].Nodes.Add(gcb.Name, Conversions.ToString(Interaction.IIf(string.IsNullOrEmpty(gcb.GoID), gcb.Name, gcb.GoID)), IMAGE_KEY_PUBLISHER, IMAGE_KEY_PUBLISHER);
                                }
                                else if (Equals(nIdx, 1)) // Publisher is on subnet 1 (only valid for ver2-1 GOOSE)
                                {
                                    // The second slot follows the same rule, using the second
                                    // address configuration.
                                    if (!gcbAddr_ix2.Connected | !nScndIdx_addressUsed | string.IsNullOrEmpty(gcb.DataSet))
                                    {
                                        continue;
                                    }
                                    gcbNode[1] = quickPick_iedNode[1].Nodes.Add(gcb.Name, Conversions.ToString(Interaction.IIf(string.IsNullOrEmpty(gcb.GoID), gcb.Name, gcb.GoID)), IMAGE_KEY_PUBLISHER, IMAGE_KEY_PUBLISHER);
                                }

                                // Extract the FCDA details / configuration
                                var fcdaList = scl_ctrl.Extract_Dataset_definition(ied.IEDName, ied.APName, gcb.LDName, gcb.LNName, gcb.DataSet);
                                // A null member list leaves the block nodes childless and grays
                                // them in the else branch.
                                if (fcdaList is object)
                                {
                                    // Numbering restarts at 1 for each block and rises by one per
                                    // member, so the first member is object index 1.
                                    int nObjIdx = 1;
                                    foreach (SCLLib.cPath fcdaPath in fcdaList.FCDA_elements)
                                    {
                                        // Extract the IED / LD / LN / DO / DA variables
                                        string FullPath = ied.IEDName + @"\" + fcdaPath.LD.Inst + @"\" + fcdaPath.LN.SCL_name + @"\" + fcdaPath.DOName;
                                        // FullPath is IED\LD inst\LN name\DO, with .DA appended
                                        // when an attribute is named; for example IED1, LD0, LLN0,
                                        // Mod and stVal give IED1\LD0\LLN0\Mod.stVal.
                                        if (!string.IsNullOrEmpty(fcdaPath.DAName))
                                        {
                                            FullPath += "." + fcdaPath.DAName;
                                        }

                                        // Extract the datatype from the SCL file
                                        var dType_scl = string.Empty;
                                        var dType_mcl = default(MCLLib.enumGSEBaseType);
                                        GetDataAttrType(ref scl_ctrl, ied.IEDName, fcdaPath, ref dType_scl, ref dType_mcl);

                                        // Select the image based on support for the datatype
                                        string nodeImageKey = GetDataAttrIcon(dType_mcl, ref Supported_datatypes);

                                        // Record details of the GOOSE Control Block
                                        var fcdaNode = new TreeNode_Goose(nObjIdx.ToString() + ',' + FullPath, fcdaPath.SCL_name, nodeImageKey);
                                        // The node's key is the object index and FullPath joined
                                        // by a comma, such as 1,IED1\LD0\LLN0\Mod.stVal, and its
                                        // label is the path's SCL name.
                                        fcdaNode.GOOSE_FCDA_Source_path = FullPath;
                                        fcdaNode.GOOSE_GoID = gcb.GoID;
                                        fcdaNode.GOOSE_Name = gcb.Name;
                                        fcdaNode.GOOSE_LdInst = fcdaPath.LD.Inst;
                                        fcdaNode.GOOSE_LnClass = fcdaPath.LN.lnClass;
                                        fcdaNode.GOOSE_Object_index = nObjIdx;
                                        fcdaNode.GOOSE_Element_index = 1;
                                        // Built as IED name + LD inst + "/" + LN name + "$" +
                                        // dataset, for example IED1LD0/LLN0$DS1, with no separator
                                        // between the IED and the LD.
                                        fcdaNode.GOOSE_Dataset = ied.IEDName + gcb.LDName.Inst + "/" + gcb.LNName.SCL_name + "$" + gcb.DataSet;
                                        fcdaNode.GOOSE_FCDA_SCL_type = dType_scl;
                                        fcdaNode.GOOSE_FCDA_MCL_type = dType_mcl;
                                        fcdaNode.GOOSE_ConfRev = gcb.ConfRev;
                                        fcdaNode.GOOSE_MAC_Address = gcbAddr.MACAddress;
                                        // Written after the other details, as decimal text
                                        // produced by WriteAppIdToFcdaNode.
                                        WriteAppIdToFcdaNode(ref fcdaNode, ref gcbAddr);

                                        // Add the signal to the tree (if it's only connected or it is but it's not connected)
                                        if (gcbNode[0] is object)
                                        {
                                            // Add the FCDA node to the corresponding SubNet GoCB
                                            fcdaNode.ForeColor = gcbNode[0].ForeColor;
                                            // The member takes the block's colour before being
                                            // added, so members of an unconnected block are grayed
                                            // too.
                                            gcbNode[0].Nodes.Add(fcdaNode);
                                        }

                                        // Add the FCDA node to the second subnet as well, if indicated
                                        if (gcbNode[1] is object)
                                        {
                                            // A separate node is needed because a TreeNode can
                                            // belong to only one parent. It shares details through
                                            // CopyFCDADetails but takes its AppID and MAC from the
                                            // second configuration.
                                            var fcdaNode2 = new TreeNode_Goose(nObjIdx.ToString() + ',' + FullPath, fcdaPath.SCL_name, fcdaNode.ImageKey);
                                            fcdaNode2.CopyFCDADetails(ref fcdaNode);
                                            WriteAppIdToFcdaNode(ref fcdaNode2, ref gcbAddr_ix2);
                                            fcdaNode2.GOOSE_MAC_Address = gcbAddr_ix2.MACAddress;
                                            fcdaNode2.ForeColor = gcbNode[1].ForeColor;
                                            gcbNode[1].Nodes.Add(fcdaNode2);
                                        }

                                        // Get to the next element
                                        nObjIdx += 1;
                                    }
                                }
                                else
                                {
                                    // Color node gray as there is no signal in the GOOSE
                                    if (gcbNode[0] is object)
                                    {
                                        // Without a dataset definition the block has no members to
                                        // pick, so it is grayed.
                                        gcbNode[0].ForeColor = m_Unconnected_colour;
                                    }
                                    if (gcbNode[1] is object)
                                    {
                                        gcbNode[1].ForeColor = m_Unconnected_colour;
                                    }
                                }
                            }
                        }

                        // Color node gray as there are no GOOSE
                        if (quickPick_iedNode[0] is object && quickPick_iedNode[0].Nodes.Count == 0)
                        {
                            // An IED node left with no control blocks is grayed. The Length check
                            // guards the second slot, which exists only for bRejuv IEDs.
                            quickPick_iedNode[0].ForeColor = m_Unconnected_colour;
                        }
                        if (quickPick_iedNode.Length == 2 && quickPick_iedNode[1] is object && quickPick_iedNode[1].Nodes.Count == 0)
                        {
                            quickPick_iedNode[1].ForeColor = m_Unconnected_colour;
                        }
                    }
                }
            }
            catch
            {
                // A failure anywhere keeps the partly built tree but reports false to
                // Initialise_display.
                functionReturnValue = false;
            }
            return functionReturnValue;
        }
 
        /// <summary>
        /// Builds the same tree shape as the SCL builder, but IEDs, control blocks and datasets
        /// come from the scratchpads, and each template is opened as SCL only to look up member
        /// datatypes. Publishing services of type FCD are skipped. There is no catch here, so
        /// exceptions reach the caller; otherwise the method reports success. Blocks aren't grayed
        /// for being unconnected; only a missing dataset grays them.
        /// </summary>
        private bool Initialise_from_MCL(ArrayList Supported_datatypes, GOOSE_SUBNET_FILTER dispFilter)
        {
            // Create the two sample nodes
            TreeNode[] subnetNodes = CreateLocalSubnetNodes();
            foreach (cMCL_Scratchpad_data iedSummary in m_MCL_Scratchpads)
            {
                // -1 marks SHOW_ALL; a single-subnet filter replaces it with the IED's slot for
                // that subnet.
                int publishIdx = -1; // index to be used for the publisher scan

                // Create the two nodes per IED (initially null)
                TreeNode[] iedSubnetNode = new TreeNode[1];
                // A rejuvenated scratchpad has a second publishing slot, so both the IED slots and
                // the subnet node array are sized to two.
                if (iedSummary.Scratchpad.IsRejuvenated())
                {
                    Array.Resize(ref iedSubnetNode, 2);
                    Array.Resize(ref subnetNodes, 2);
                }

                // Do comparison of the subnet name with the idx. 
                // If they are the same, then add it as the IED to the quickPick region
                string[] iedSubnetNames = iedSummary.Scratchpad.GetSubnetNames();
                string iedName = iedSummary.Scratchpad.IEDDetails.IEDName;
                if (dispFilter == GOOSE_SUBNET_FILTER.SHOW_ALL)
                {
                    // If 'show all' is selected, then add the sn [Ie110, Ie211, Ie220, Ie310, etc]
                    // and the ied [_Generic_Io, LLNODN, etc] node to the treeview
                    AddPubSubnetNodes(ref iedSubnetNames, ref subnetNodes);

                    // Add the IED names
                    int lastSnIdx = iedSubnetNames.Length - 1;
                    for (int snIdx = 0, loopTo = lastSnIdx; snIdx <= loopTo; snIdx++)
                    {
                        // The IED gets one node under each subnet it names, stored in the matching
                        // slot.
                        iedSubnetNode[(int)snIdx] = subnetNodes[(int)snIdx].Nodes.Add(iedName, iedName, IMAGE_KEY_IED, IMAGE_KEY_IED);
                    }
                }
                else
                {
                    // Check if the current subnet is the one for the FilterIdx specified
                    publishIdx = FindSubnetInPublisher(iedSubnetNames, m_Subnets[(int)dispFilter]);

                    // Abort if it equates to a negative idx, or if it's the one we're trying to ignore
                    if (publishIdx < 0 | string.Equals(iedName, m_Ignore_IED))
                    {
                        // Reached when the IED doesn't name the chosen subnet or is the ignored
                        // IED; no connection check is made on this path.
                        continue;
                    }

                    // Record the IED node
                    iedSubnetNode[publishIdx] = subnetNodes[(int)dispFilter].Nodes.Add(iedName, iedName, IMAGE_KEY_IED, IMAGE_KEY_IED);
                }

                // Open the CID template to extract the fcda and other details
                SCLLib.cSCL scl_ctrl = new SCLLib.cSCL(iedSummary.Associated_Template);
                var scl_iedSummary = scl_ctrl.GenerateIEDSummary();
                // The template's first IED name is used for signal lookups, and it need not match
                // the scratchpad's IED name used for node text and paths. The summary must hold at
                // least one IED.
                string iedIdentifier = scl_iedSummary[0].IEDName;

                // Check out each of the publishing services (ignoring FCD)
                foreach (MCLLib.cService gscb in iedSummary.Scratchpad.Publishing.Services)
                {
                    // Compares the type's ToString result, so this rule depends on the enum member
                    // being named FCD.
                    if (gscb.Type.ToString() != "FCD")
                    {

                        // If the GoID is not set, then try to compile it together for better searching
                        if (string.IsNullOrEmpty(gscb.GoID))
                        {
                            // GCBName is split on backslashes. With at least two parts, the GoID
                            // becomes IED name + part 0 + "/" + part 1 + "$GO$" + control block
                            // name; for example IED1, LD0\LLN0 and gcb01 give
                            // IED1LD0/LLN0$GO$gcb01. With fewer parts the GoID stays empty and the
                            // node text falls back to GCBName.
                            string[] parse = gscb.GCBName.Split('\\');
                            if (parse.Length > 1)
                            {
                                gscb.GoID = string.Format("{0}{1}/{2}$GO${3}", iedSummary.Scratchpad.IEDDetails.IEDName, parse[0], parse[1], gscb.ControlBlock_Name);
                            }
                        }

                        // Add the GOOSE Control Block to the TreeView
                        TreeNode[] gcbNode = new TreeNode[2];
                        // Under SHOW_ALL each publishing slot gets a node regardless of
                        // connection, and the second slot only for rejuvenated scratchpads.
                        if (publishIdx < 0)
                        {
                            // This works as we're dealing ALL GO
                            if (gscb.bPublishIx1)
                            {
                                gcbNode[0] = iedSubnetNode[0].Nodes.Add(gscb.GCBName, Conversions.ToString(Interaction.IIf(string.IsNullOrEmpty(gscb.GoID), gscb.GCBName, gscb.GoID)), IMAGE_KEY_PUBLISHER, IMAGE_KEY_PUBLISHER);
                            }
                            if (gscb.bPublishIx2 && iedSummary.Scratchpad.IsRejuvenated())
                            {
                                gcbNode[1] = iedSubnetNode[1].Nodes.Add(gscb.GCBName, Conversions.ToString(Interaction.IIf(string.IsNullOrEmpty(gscb.GoID), gscb.GCBName, gscb.GoID)), IMAGE_KEY_PUBLISHER, IMAGE_KEY_PUBLISHER);
                            }
                        }
                        else if (publishIdx == 0) // Publisher is on subnet 0
                        {
                            // On the first slot a block needs Ix1 publishing and a dataset.
                            if (!gscb.bPublishIx1 | string.IsNullOrEmpty(gscb.DataSet))
                            {
                                continue;
                            }
                            gcbNode[0] = iedSubnetNode[0].Nodes.Add(gscb.GCBName, Conversions.ToString(Interaction.IIf(string.IsNullOrEmpty(gscb.GoID), gscb.GCBName, gscb.GoID)), IMAGE_KEY_PUBLISHER, IMAGE_KEY_PUBLISHER);
                        }
                        else if (publishIdx == 1) // Publisher is on subnet 1 (only valid for ver2-1 GOOSE)
                        {
                            // On the second slot a block needs Ix2 publishing, a dataset and a
                            // rejuvenated scratchpad.
                            if (!gscb.bPublishIx2 | string.IsNullOrEmpty(gscb.DataSet) | !iedSummary.Scratchpad.IsRejuvenated())
                            {
                                continue;
                            }
                            gcbNode[1] = iedSubnetNode[1].Nodes.Add(gscb.GCBName, Conversions.ToString(Interaction.IIf(string.IsNullOrEmpty(gscb.GoID), gscb.GCBName, gscb.GoID)), IMAGE_KEY_PUBLISHER, IMAGE_KEY_PUBLISHER);
                        }

                        // Add the FCDA details to the node
                        if (string.IsNullOrEmpty(gscb.DataSet))
                        {
                            // Color node gray as there are no GOOSE
                            if (gcbNode[0] is object)
                            {
                                // A block without a dataset can only appear under SHOW_ALL,
                                // because the filtered branches skip it; there it is grayed.
                                gcbNode[0].ForeColor = m_Unconnected_colour;
                            }
                            if (gcbNode[1] is object)
                            {
                                gcbNode[1].ForeColor = m_Unconnected_colour;
                            }
                        }
                        else
                        {
                            // Find the dataset that corresponds to what we require
                            foreach (MCLLib.cDataset dset in iedSummary.Scratchpad.Dataset.Definitions)
                            {
                                // The dataset is matched by prefixing the IED name to the full MMS
                                // dataset name. Every matching definition adds members, and with
                                // no match the block stays childless but keeps its colour.
                                if ((iedSummary.Scratchpad.IEDDetails.IEDName + dset.Full_MMS_Dataset_name).Equals(gscb.DataSet))
                                {
                                    int nObjIdx = 1;
                                    foreach (string fcda in dset.FCDA_Elements)
                                    {
                                        // Change the notation from IED/LLN0$DO$SPit$q to IED\LLN0\DO\SPit\q
                                        var path = (iedSummary.Scratchpad.IEDDetails.IEDName + @"\" + SCLLib.cRegExpressions.Replace_FC(fcda, "\\")).Replace("/", @"\");

                                        // Extract the DType from the SCL file
                                        string[] parse = path.Split('\\');
                                        var dType_scl = string.Empty;
                                        var dType_mcl = default(MCLLib.enumGSEBaseType);
                                        // parse[0] is the IED name, parse[1] and parse[2] pick the
                                        // logical node, and parse[3] is the DO; a path with fewer
                                        // than four segments throws and leaves this method. If the
                                        // lookup returns null, the types stay empty and default,
                                        // and GetDataAttrIcon judges the default enum value.
                                        SCLLib.cPath fcdaElem = scl_ctrl.Get_LogicalNode_signal_path(iedIdentifier, iedSummary.Scratchpad.CommunicationsConfig.APName, parse[1], parse[2]);
                                        if (fcdaElem is object)
                                        {
                                            // Only the DO level is looked up: FC comes from the
                                            // original reference, and DAName is cleared before the
                                            // type lookup.
                                            fcdaElem.FC = SCLLib.cRegExpressions.Get_ObjRef_FC(fcda);
                                            fcdaElem.DOName = parse[3];
                                            fcdaElem.DAName = string.Empty;
                                            GetDataAttrType(ref scl_ctrl, iedIdentifier, fcdaElem, ref dType_scl, ref dType_mcl);
                                        }

                                        // Select the image based on support for the datatype
                                        string nodeImageKey = GetDataAttrIcon(dType_mcl, ref Supported_datatypes);

                                        // Add the signal to the tree (if it's only connected or it is but it's not connected)
                                        var fcdaNode = new TreeNode_Goose(nObjIdx.ToString() + ',' + path, fcda, nodeImageKey);
                                        // AppID is the service's value as text and isn't passed
                                        // through WriteAppIdToFcdaNode; LdInst and LnClass are not
                                        // set on MCL-built nodes.
                                        fcdaNode.GOOSE_AppID = gscb.AppID.ToString();
                                        fcdaNode.GOOSE_FCDA_Source_path = path;
                                        fcdaNode.GOOSE_GoID = gscb.GoID;
                                        fcdaNode.GOOSE_Name = gscb.Name;
                                        fcdaNode.GOOSE_Object_index = nObjIdx;
                                        fcdaNode.GOOSE_Element_index = 1;
                                        fcdaNode.GOOSE_Dataset = gscb.DataSet;
                                        fcdaNode.GOOSE_FCDA_SCL_type = dType_scl;
                                        fcdaNode.GOOSE_FCDA_MCL_type = dType_mcl;
                                        fcdaNode.GOOSE_ConfRev = gscb.ConfRev.ToString();
                                        fcdaNode.GOOSE_MAC_Address = gscb.MACAddress;
                                        if (gcbNode[0] is object)
                                        {
                                            fcdaNode.ForeColor = gcbNode[0].ForeColor;
                                            gcbNode[0].Nodes.Add(fcdaNode);
                                        }

                                        // Add the Ix2 signal if it's only connected or it is but it's not connected
                                        if (gcbNode[1] is object)
                                        {
                                            // The second-slot copy shares the details but takes
                                            // AppID2 and MACAddress2.
                                            var fcdaNode2 = new TreeNode_Goose(nObjIdx.ToString() + ',' + path, fcda, fcdaNode.ImageKey);
                                            fcdaNode2.CopyFCDADetails(ref fcdaNode);
                                            fcdaNode2.GOOSE_AppID = gscb.AppID2.ToString();
                                            fcdaNode2.GOOSE_MAC_Address = gscb.MACAddress2;
                                            fcdaNode2.ForeColor = gcbNode[1].ForeColor;
                                            gcbNode[1].Nodes.Add(fcdaNode2);
                                        }
                                        nObjIdx += 1;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Depth-first search below Parent for a node whose trimmed Name equals Name exactly, using
        /// a case-sensitive comparison. It returns that node's Index, which is its position within
        /// its own parent, or -1. Trimming lets the space-padded names from
        /// Create_local_SubNet_node match plain subnet names.
        /// </summary>
        private int FindSubnetIdx(TreeNode Parent, ref string Name)
        {
            foreach (TreeNode rChild in Parent.Nodes)
            {
                if (Strings.Trim(rChild.Name).CompareTo(Name) == 0)
                {
                    return rChild.Index;
                }
                int childIdx = FindSubnetIdx(rChild, ref Name);
                if (childIdx >= 0)
                {
                    return childIdx;
                }
            }
            return -1;
        }

        /// <summary>
        /// Checks each root node first, then searches that root's subtree before moving on to the
        /// next root.
        /// </summary>
        private int FindSubnetIdx(ref TreeView Tree, ref string Name)
        {
            // Find the Subnet referenced in the Treeview + return the description
            foreach (TreeNode child in Tree.Nodes)
            {
                if (Strings.Trim(child.Name).CompareTo(Name) == 0)
                {
                    return child.Index;
                }
                int childIdx = FindSubnetIdx(child, ref Name);
                if (childIdx >= 0)
                {
                    return childIdx;
                }
            }
            return -1;
        }

        /// <summary>
        /// Returns tvQuickPick.Nodes at the index found, or null when no node matches. The tree is
        /// copied to a local for the ref call and assigned back through the tvQuickPick property,
        /// whose setter detaches and re-attaches the NodeMouseClick handler, leaving a single
        /// subscription.
        /// </summary>
        private TreeNode Find_SubNet_node(string Subnet_name)
        {

            // Lookup the SubNet node in the treeview
            var QuickPick_child = tvQuickPick;
            int nIdx = FindSubnetIdx(ref QuickPick_child, ref Subnet_name);
            tvQuickPick = QuickPick_child;
            if (nIdx >= 0)
            {
                return tvQuickPick.Nodes[nIdx];
            }
            return null;
        }

        /// <summary>
        /// Pads subnetName with trailing spaces until its width in the regular font reaches its
        /// width in bold, then adds a root node that uses the padded text as both key and label and
        /// sets the bold font. For example, a name a few pixels wider in bold gains a few spaces.
        /// Lookups still find the node because FindSubnetIdx trims names.
        /// </summary>
        private TreeNode Create_local_SubNet_node(string subnetName)
        {

            // Create the bold font.
            Font boldFont = new Font(tvQuickPick.Font, FontStyle.Bold);

            // Get the width of the text in the bold font.
            int txtWidth = TextRenderer.MeasureText(subnetName, boldFont).Width;

            // Create a specific subnet name that is at least as large as the text width,
            // to allow proper formatting in the tooltip
            Font regularFont = new Font(tvQuickPick.Font, FontStyle.Regular);
            while (TextRenderer.MeasureText(subnetName, regularFont).Width < txtWidth)
            {
                subnetName += " ";
            }

            // Add the node at the root level
            TreeNode newNode = tvQuickPick.Nodes.Add(subnetName, subnetName, IMAGE_KEY_SUBNET, IMAGE_KEY_SUBNET);
            newNode.NodeFont = boldFont;
            return newNode;
        }

        /// <summary>
        /// Calling this with no arguments clears both the text and the image.
        /// </summary>
        private void Set_status_text(string Text = "", Image Associated_image = null)
        {
            // Change the status bar text and image
            StatusLabel.Text = Text;
            StatusLabel.Image = Associated_image;
        }

        /// <summary>
        /// Copies the node's details into the return fields only for a supported FCDA node. A null
        /// node, any other node kind or an unsupported FCDA triggers a reset instead, which matches
        /// the rule that enables Select.
        /// </summary>
        private void Set_property_data(ref TreeNode Node)
        {
            // Must be an FCDA node, so save the property details
            if (Node is null)
            {
                Reset_property_data();
                return;
            }
            if (string.Equals(Node.ImageKey, IMAGE_KEY_FCDA))
            {
                var tag = (TreeNode_Goose)Node;
                m_Prop_AppID = tag.GOOSE_AppID;
                m_Prop_GoID = tag.GOOSE_GoID;
                m_Prop_Name = tag.GOOSE_Name;
                m_Prop_LdInst = tag.GOOSE_LdInst;
                m_Prop_LnClass = tag.GOOSE_LnClass;
                m_Prop_SrcPath = tag.GOOSE_FCDA_Source_path;
                m_Prop_Dataset = tag.GOOSE_Dataset;
                m_Prop_ConfRev = tag.GOOSE_ConfRev;
                m_Prop_Datatype = tag.GOOSE_FCDA_MCL_type;
                m_Prop_ObjIdx = tag.GOOSE_Object_index;
                m_Prop_ElmIdx = tag.GOOSE_Element_index;
                m_Prop_MAC_Addr = tag.GOOSE_MAC_Address;
            }
            else
            {
                Reset_property_data();
            }
        }

        /// <summary>
        /// Sets the listed return fields to empty text, the default datatype and zero indexes.
        /// </summary>
        private void Reset_property_data()
        {
            // Clear the properties
            m_Prop_AppID = string.Empty;
            m_Prop_SrcPath = string.Empty;
            m_Prop_GoID = string.Empty;
            m_Prop_Dataset = string.Empty;
            m_Prop_ConfRev = string.Empty;
            m_Prop_Datatype = default(MCLLib.enumGSEBaseType);
            m_Prop_ObjIdx = 0;
            m_Prop_ElmIdx = 0;
            m_Prop_MAC_Addr = string.Empty;
        }

        /// <summary>
        /// Walks the control tree recursively and gives every control without its own help keyword
        /// the form's keyword, with Topic navigation. Controls that already have a keyword, such as
        /// the tree and the radios, keep theirs.
        /// </summary>
        private void Register_controls_help_keyword(System.Windows.Forms.Control.ControlCollection Parent, string HelpKeyword)
        {
            foreach (Control child in Parent)
            {
                if (string.IsNullOrEmpty(MyHelpProvider.GetHelpKeyword(child)))
                {
                    MyHelpProvider.SetHelpKeyword(child, HelpKeyword);
                    MyHelpProvider.SetHelpNavigator(child, HelpNavigator.Topic);
                }
                if (child.Controls.Count > 0)
                {
                    Register_controls_help_keyword(child.Controls, HelpKeyword);
                }
            }
        }
        #endregion

    }
}
