using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using FPNDataTypes;
using FPNLib;
using IEC61850_IED_Configurator;

namespace FPN_Editor
{
    /// <summary>
    /// The document window of one fPN project: the virtual IED (from the SCD) beside the physical IED
    /// (from the ICD). The map view lists both logical-node trees with their mapping; the compare view
    /// lists the virtual IED's nodes coloured by how the physical IED supports them.
    /// </summary>
    public class frmFpnView : Form
    {
        private readonly cFPNEngine mEngine;
        private readonly List<string> mMissingMandatoryDO = new List<string>();
        private cFPNMapNode mPhysTree;
        private cFPNMapNode mVirtTree;
        private cFPNMapNode mOutputTree;

        private readonly SplitContainer mSplit = new SplitContainer { Dock = DockStyle.Fill };
        private readonly TreeView tvVirtual = new TreeView { Dock = DockStyle.Fill, HideSelection = false };
        private readonly TreeView tvPhysical = new TreeView { Dock = DockStyle.Fill, HideSelection = false };
        private readonly Label lblVirtual = new Label { Dock = DockStyle.Top, Text = "Virtual IED" };
        private readonly Label lblPhysical = new Label { Dock = DockStyle.Top, Text = "Physical IED" };
        private readonly FlowLayoutPanel mButtons = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true };
        private readonly Button btnMap = new Button { Text = "Map" };
        private readonly Button btnUnmap = new Button { Text = "Unmap" };

        /// <summary>
        /// A new project: the physical IED from the ICD, the named virtual IED from the SCD.
        /// </summary>
        public frmFpnView(string icdPath, string scdPath, string virtIEDName, string physIEDType)
        {
            InitializeComponent();
            ScdPath = scdPath;
            IcdPath = icdPath;
            PhysIEDType = physIEDType;
            try
            {
                mEngine = new cFPNEngine(icdPath, scdPath, SchemaPath);
                string error = string.Empty;
                if (!mEngine.SetVirtIED(virtIEDName, ref error))
                    ErrorMessage = string.IsNullOrEmpty(error) ? string.Format(My.Resources.CannotSetVirtualIEDTo, virtIEDName) : error;
            }
            catch (Exception ex)
            {
                ErrorMessage = ex.Message;
            }
        }

        /// <summary>
        /// A saved project (.fpn).
        /// </summary>
        public frmFpnView(string projectPath)
        {
            InitializeComponent();
            try
            {
                if (!File.Exists(projectPath))
                    throw new FileNotFoundException(projectPath);
                mEngine = new cFPNEngine(projectPath, SchemaPath);
                ProjectPath = projectPath;
                Text = Path.GetFileName(projectPath);
            }
            catch (Exception ex)
            {
                ErrorMessage = ex.Message;
            }
        }

        /// <summary>
        /// The SCL schema the exports are checked against: Schemas\scl.xsd beside the program.
        /// </summary>
        public static string SchemaPath
        {
            get { return Path.Combine(Path.Combine(Application.StartupPath, "Schemas"), "scl.xsd"); }
        }

        public string ErrorMessage { get; private set; }
        public string ScdPath { get; private set; }
        public string IcdPath { get; private set; }
        public string PhysIEDType { get; private set; }
        public string ProjectPath { get; private set; }
        public FpnViewModeEnum ViewMode { get; private set; }

        public cFPNEngine Engine
        {
            get { return mEngine; }
        }

        public TreeView VirtualTree
        {
            get { return tvVirtual; }
        }

        public TreeView PhysicalTree
        {
            get { return tvPhysical; }
        }

        private void InitializeComponent()
        {
            Size = new Size(800, 560);
            mButtons.Controls.Add(btnMap);
            mButtons.Controls.Add(btnUnmap);
            mSplit.Panel1.Controls.Add(tvVirtual);
            mSplit.Panel1.Controls.Add(lblVirtual);
            mSplit.Panel2.Controls.Add(tvPhysical);
            mSplit.Panel2.Controls.Add(lblPhysical);
            Controls.Add(mSplit);
            Controls.Add(mButtons);
            btnMap.Click += (s, e) => RunAction(MapSelected);
            btnUnmap.Click += (s, e) => RunAction(UnmapSelected);
        }

        private void RunAction(Action action)
        {
            try
            {
                action();
            }
            catch (Exception ex)
            {
                cApplicationMessageBox.Show(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Builds the logical-node trees of both IEDs with their mapping (this also completes missing
        /// elements and notes the mandatory DOs the virtual IED lacks).
        /// </summary>
        public void LoadTree()
        {
            mEngine.GetMapperData(ref mPhysTree, ref mVirtTree, ref mOutputTree, mEngine.GetPhysicalDeviceType(), mMissingMandatoryDO);
            FillTree(tvVirtual, mVirtTree);
            FillTree(tvPhysical, mPhysTree);
        }

        public void LoadMapView()
        {
            ViewMode = FpnViewModeEnum.Map;
            btnMap.Enabled = btnUnmap.Enabled = true;
            mSplit.Panel2Collapsed = false;
            LoadTree();
        }

        /// <summary>
        /// Lists the virtual IED's nodes, coloured by the comparison with the physical IED.
        /// </summary>
        public void LoadCompareView()
        {
            ViewMode = FpnViewModeEnum.Compare;
            btnMap.Enabled = btnUnmap.Enabled = false;
            mEngine.FillComareViewDetails();
            tvVirtual.BeginUpdate();
            tvVirtual.Nodes.Clear();
            foreach (cFPNCompareNode node in mEngine.VirtualIedCompareNodes)
                tvVirtual.Nodes.Add(CompareNode(node));
            tvVirtual.EndUpdate();
            tvPhysical.Nodes.Clear();
            mSplit.Panel2Collapsed = true;
        }

        public StructFPNCompatibilitySummary GetCompatibilitySummary()
        {
            return mEngine.CompatibilitySummary;
        }

        /// <summary>
        /// Tells the user which mandatory DOs the virtual IED lacks (found while loading the trees).
        /// </summary>
        public void ReportMissingMandatoryDO()
        {
            if (mMissingMandatoryDO.Count == 0)
                return;
            cApplicationMessageBox.Show(string.Join(Environment.NewLine, mMissingMandatoryDO.ToArray()), MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// Maps the selected virtual node onto the selected physical node and reloads the trees. Two data
        /// objects are mapped directly; for two logical nodes the user pairs their data objects in
        /// frmMapDOI first.
        /// </summary>
        public void MapSelected()
        {
            cFPNMapNode nodeV = tvVirtual.SelectedNode == null ? null : tvVirtual.SelectedNode.Tag as cFPNMapNode;
            cFPNMapNode nodeP = tvPhysical.SelectedNode == null ? null : tvPhysical.SelectedNode.Tag as cFPNMapNode;
            if (nodeV == null || nodeP == null)
                return;
            if (nodeV.NodeType == FPNNodeType.LN && nodeP.NodeType == FPNNodeType.LN)
            {
                using (frmMapDOI dialog = new frmMapDOI(tvVirtual.SelectedNode, tvPhysical.SelectedNode, new List<KeyValuePair<string, string>>(), false))
                {
                    if (dialog.ShowDialog(this) != DialogResult.OK || dialog.doimapList.Count == 0)
                        return;
                    mEngine.MapNode(nodeV, nodeP, dialog.doimapList);
                }
            }
            else
                mEngine.MapNode(nodeV, nodeP);
            Modified = true;
            LoadTree();
        }

        /// <summary>
        /// Removes the mapping of the selected virtual node and reloads the trees.
        /// </summary>
        public void UnmapSelected()
        {
            cFPNMapNode nodeV = tvVirtual.SelectedNode == null ? null : tvVirtual.SelectedNode.Tag as cFPNMapNode;
            if (nodeV == null || !nodeV.IsMapped)
                return;
            mEngine.UnMap(nodeV.ElementPath, nodeV.NodeType);
            Modified = true;
            LoadTree();
        }

        public bool Modified { get; private set; }

        public void SaveProject(string path)
        {
            mEngine.SaveProject(path);
            ProjectPath = path;
            Text = Path.GetFileName(path);
            Modified = false;
        }

        private static void FillTree(TreeView tree, cFPNMapNode root)
        {
            tree.BeginUpdate();
            tree.Nodes.Clear();
            if (root != null)
                tree.Nodes.Add(MapNode(root));
            tree.EndUpdate();
        }

        private static TreeNode MapNode(cFPNMapNode node)
        {
            string text = node.Name;
            if (node.IsMapped && !string.IsNullOrEmpty(node.MappedNodePath))
                text += "  -> " + node.MappedNodePath;
            TreeNode treeNode = new TreeNode(text) { Tag = node, Name = node.Name };
            if (node.IsMapped)
                treeNode.ForeColor = Color.DarkGreen;
            if (node.ChildNodes != null)
                foreach (cFPNMapNode child in node.ChildNodes)
                    treeNode.Nodes.Add(MapNode(child));
            return treeNode;
        }

        private static TreeNode CompareNode(cFPNCompareNode node)
        {
            TreeNode treeNode = new TreeNode(node.Name) { Tag = node };
            if (!node.NodeColor.IsEmpty)
                treeNode.ForeColor = node.NodeColor;
            if (node.ChildNodes != null)
                foreach (cFPNCompareNode child in node.ChildNodes)
                    treeNode.Nodes.Add(CompareNode(child));
            return treeNode;
        }
    }
}
