/*
 * Presents a Courier DNP3 settings file in a tree list view, edits its settings, and turns chosen
 * settings into fixed-width text rows for printing. Setting a file proxy puts a Courier file
 * driver, aimed at the proxy's directory and file name, on the presenter. EditSelectedItem sends
 * the four DNP3 point-list setting types to modal dialogs. Each dialog either commits a rebuilt
 * point list through SetPoints or hands back the list read before it opened. Other setting types
 * go to editors such as EditNumeric and EditIpAddress. AddSelectedItemForPrinting expands each
 * point-list setting into a heading node, a column header node and one node per point, laid out by
 * the setting's Dnp3Version in Courier New so that padded text lines up, while neighbouring CPI
 * and MPI binary-input rows are kept selected together.
 */
namespace Studio.View.Module.Courier.Documents
{
    using Melrovex.Globalization;
    using Melrovex.TreeListView;
    using Studio.Data.Driver;
    using Studio.Data.Driver.Courier;
    using Studio.Data.Driver.File;
    using Studio.Data.Facade.FilesManagement;
    using Studio.Data.Library;
    using Studio.Data.Model;
    using Studio.View.Module.Courier.Documents.Dialogs;
    using Studio.View.Module.Document;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.IO;
    using System.Windows.Forms;

    /// <summary>
    /// Specialises the DNP3 document for Courier files: it overrides the base hooks for file proxy
    /// setup, row selection, editing and printing, and exposes itself to callers through the
    /// IInternalEditor interface.
    /// </summary>
    public class CourierDNPDocument : DocumentDNP3, IInternalEditor
    {
        #region Members

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #endregion Members

        #region Constructors

        /// <summary>
        /// InitializeComponent creates the components container that Dispose later releases, and
        /// sets the form's auto-scale mode and text.
        /// </summary>
        public CourierDNPDocument()
        {
            this.InitializeComponent();
        }

        #endregion Constructors

        #region IInternalEditor Membres

        /// <summary>
        /// Implemented explicitly, so these members are reachable only through an IInternalEditor
        /// reference; the property reads and writes the inherited FileProxy unchanged.
        /// </summary>
        Studio.Data.Library.IFileProxy IInternalEditor.FileProxy
        {
            get { return FileProxy; }
            set { FileProxy = value; }
        }

        /// <summary>
        /// Forwards to the inherited Show with the given DockPanel.
        /// </summary>
        void IInternalEditor.Show(WinFormsUI.Docking.DockPanel panel)
        {
            base.Show(panel);
        }

        /// <summary>
        /// Forwards the proxy to the inherited LoadData with no Courier-specific handling.
        /// </summary>
        void IInternalEditor.LoadData(Studio.Data.Library.IFileProxy proxy)
        {
            base.LoadData(proxy);
        }

        #endregion IInternalEditor Membres

        #region Methods

        /// <summary>
        /// Format TreeListNode SubItem text
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        protected override string FormatCellAddress(ISetting element)
        {
            // Column and row are printed as uppercase hex with at least two digits, so column 10
            // and row 3 give "C:0A R:03", while a value of 300 takes three digits (12C) and widens
            // the cell.
            return string.Format("C:{0:X2} R:{1:X2}", element.Column, element.Row);
        }

        /// <summary>
        /// Set language
        /// </summary>
        /// <param name="file"></param>
        public void SetLanguage(AFileSetting file)
        {

        }

        /// <summary>
        /// Sets the item to be displayed by this view
        /// </summary>
        /// <param name="proxy">The item to be displayed</param>
        protected override void OnSetFileProxy(IFileProxy proxy)
        {
            // The base handling runs first; the rest only adds a file driver and leaves the proxy
            // itself untouched.
            base.OnSetFileProxy(proxy);

            var protocolType = proxy.ProtocolType;

            // The protocol type is cast to ProtocolTypeEnum for the support check but passed
            // uncast to GetManager; if the driver is unsupported or no manager is found,
            // Presenter.FileWrapper keeps whatever it held before.
            if (Presenter.DataFacade.IsDriverSupported((ProtocolTypeEnum)protocolType))
            {
                var manager = Presenter.DataFacade.Drivers.GetManager(protocolType);
                // A found manager is the only condition for creating the Courier driver below.
                if (manager != null)
                {
                    // A fresh ACourierDNPFile is built on every proxy change, so the presenter's
                    // previous wrapper is replaced rather than reused.
                    var driver = new ACourierDNPFile();

                    // The proxy path is split in two: for a path of cfg\relay.dnp, FilePath
                    // becomes cfg and FileName becomes relay.dnp.
                    driver.FilePath = Path.GetDirectoryName(proxy.Path);
                    driver.FileName = Path.GetFileName(proxy.Path);

                    Presenter.FileWrapper = driver;
                }
            }
        }

        protected override void OnTLVItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            // Base selection handling runs before the pairing logic, so the partner row changes
            // after the inherited reaction to the clicked row.
            base.OnTLVItemSelectionChanged(sender, e);

            // Relinking selection between CPI setting and MPI setting
            var tlvi = e.Item as TreeListNode;
            // Items that are not TreeListNode instances carry no setting and are ignored.
            if (tlvi == null)
            {
                return;
            }

            // Only Courier settings of the binary-input CPI or MPI type take part in the pairing;
            // every other row is left to the base behaviour.
            if (tlvi.DataObject is ACourierSetting)
            {
                var setting = tlvi.DataObject as ACourierSetting;
                var isCPI = setting.Type == ISetting.tagDataType.DNP3PointsBinInputsCPI;
                var isMPI = setting.Type == ISetting.tagDataType.DNP3PointsBinInputsMPI;

                if (isCPI || isMPI)
                {
                    // A CPI row's partner is the sibling just before it and an MPI row's partner
                    // the sibling just after it, so each MPI row is expected directly above its
                    // CPI row under the same parent: a CPI at sibling index 5 pairs with index 4,
                    // and an MPI at index 4 pairs with index 5.
                    var index = tlvi.Parent.Nodes.IndexOf(tlvi) + (isCPI ? -1 : 1);
                    var node = tlvi.Parent.Nodes[index];
                    if (node != null)
                    {
                        // Selected is written only when it differs, so if the partner's change
                        // raises this handler again, the first row already matches and the two
                        // rows do not keep toggling each other.
                        if (node.Selected != e.IsSelected)
                        {
                            node.Selected = e.IsSelected;
                        }
                    }
                }
            }
        }

        protected override void OnTLVMouseClick(object sender, MouseEventArgs e)
        {
            // Relinking selection between CPI setting and MPI setting
            var tlvi = TreeListView.GetItemAt(e.X, e.Y);
            // Unlike the selection handler, a click only adds the partner row to the selection and
            // never clears it; the row under the cursor is found from the click's X and Y.
            if (tlvi != null)
            {
                if (tlvi.DataObject is ACourierSetting)
                {
                    var setting = tlvi.DataObject as ACourierSetting;
                    var isCPI = setting.Type == ISetting.tagDataType.DNP3PointsBinInputsCPI;
                    var isMPI = setting.Type == ISetting.tagDataType.DNP3PointsBinInputsMPI;

                    if (isCPI || isMPI)
                    {
                        // Same neighbour rule as in OnTLVItemSelectionChanged: a CPI row looks one
                        // sibling back, an MPI row one sibling forward.
                        var index = tlvi.Parent.Nodes.IndexOf(tlvi) + (isCPI ? -1 : 1);
                        var node = tlvi.Parent.Nodes[index];
                        if (node != null)
                        {
                            // The tree list is focused and activated before the partner is
                            // selected, so the selection is made while the control has input
                            // focus.
                            TreeListView.Focus();
                            TreeListView.Select();
                            node.Selected = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Edit dnp3 points - Binary inputs
        /// </summary>
        /// <param name="tlvi"></param>
        /// <param name="setting"></param>
        protected bool EditDNP3PointsBinInputs(TreeListNode tlvi, ISetting setting)
        {
            // Settings that are not ACourierDNPSetting return false without opening a dialog,
            // which EditSelectedItem treats as no change.
            var dnp = setting as ACourierDNPSetting;
            if (dnp == null)
            {
                return false;
            }

            // Both lists are read before the dialog opens; the binary-input list is the one handed
            // back to the setting if the user cancels after making changes.
            var masterPoints = dnp.GetMasterPointsList();
            var binaryInputPoints = dnp.GetBinaryInputPointsList();

            // The dialog receives the setting itself along with the two lists; the rollback below
            // covers a session that changed things and was then cancelled.
            var dlg = new DialogDNP3PointsBinInputs(dnp, masterPoints, binaryInputPoints);

            // ShowDialog blocks until the dialog closes and makes this document its owner; the
            // outcome is read from DialogResult afterwards.
            dlg.ShowDialog(this);

            if (dlg.DialogResult == DialogResult.OK)
            {
                // On OK, whether anything is written depends only on IsModified; an OK with no
                // changes returns false and leaves the setting as it was.
                var hasChanged = dlg.IsModified;
                if (hasChanged)
                {
                    var points = new List<Dnp3PointConfigured>();

                    // Points are copied out of the dialog in index order from 0 to
                    // GetConfiguredPointsCount() - 1, so a count of 0 gives an empty list that
                    // still replaces the setting's points.
                    var countTotal = dlg.GetConfiguredPointsCount();
                    for (int i = 0; i < countTotal; i++)
                    {
                        Dnp3PointConfigured configured = dlg.GetPoint(i);
                        points.Add(configured);
                    }

                    // SetPoints takes the whole rebuilt list; the binary output, counter and
                    // analog input editors commit through the same call.
                    dnp.SetPoints(points);
                }

                // True here makes EditSelectedItem mark the row as changed before refreshing the
                // view.
                return hasChanged;
            }

            // Reached on any result other than OK, such as Cancel or closing the window.
            if (dlg.IsModified)
            {
                dnp.RestoreBinaryInputPointsList(binaryInputPoints);
            }

            return false;
        }

        /// <summary>
        /// Edit dnp3 points - Binary ouputs
        /// </summary>
        /// <param name="tlvi"></param>
        /// <param name="setting"></param>
        protected bool EditDNP3PointsBinOutputs(TreeListNode tlvi, ISetting setting)
        {
            // Mirrors EditDNP3PointsBinInputs for binary outputs: a non-DNP setting returns false,
            // OK with changes commits the dialog's points through SetPoints, and a modified but
            // cancelled session restores the output list read here.
            var dnp = setting as ACourierDNPSetting;
            if (dnp == null)
            {
                return false;
            }

            var masterPoints = dnp.GetMasterPointsList();
            var binaryOutputPoints = dnp.GetBinaryOutputPointsList();

            var dlg = new DialogDNP3PointsBinOutputs(dnp, masterPoints, binaryOutputPoints);

            dlg.ShowDialog(this);

            if (dlg.DialogResult == DialogResult.OK)
            {
                var hasChanged = dlg.IsModified;
                if (hasChanged)
                {
                    var points = new List<Dnp3PointConfigured>();

                    var countTotal = dlg.GetConfiguredPointsCount();
                    for (int i = 0; i < countTotal; i++)
                    {
                        Dnp3PointConfigured configured = dlg.GetPoint(i);
                        points.Add(configured);
                    }

                    dnp.SetPoints(points);
                }

                return hasChanged;
            }

            if (dlg.IsModified)
            {
                // Only the binary-output list is put back; the master list read above is only
                // passed to the dialog.
                dnp.RestoreBinaryOutputPointsList(binaryOutputPoints);
            }

            return false;
        }

        /// <summary>
        /// Edit dnp3 points - Counters
        /// </summary>
        /// <param name="tlvi"></param>
        /// <param name="setting"></param>
        protected bool EditDNP3PointsCounters(TreeListNode tlvi, ISetting setting)
        {
            // Counter editing follows the same three outcomes: no dialog for a non-DNP setting,
            // commit on OK with changes, restore on a modified cancel.
            var dnp = setting as ACourierDNPSetting;
            if (dnp == null)
            {
                return false;
            }

            var masterPoints = dnp.GetMasterPointsList();
            var counterPoints = dnp.GetCounterPointsList();

            // The counter dialog takes the same constructor shape as the others: the setting, the
            // master list and the list of its own point type.
            var dlg = new DialogDNP3PointsCounters(dnp, masterPoints, counterPoints);

            dlg.ShowDialog(this);

            if (dlg.DialogResult == DialogResult.OK)
            {
                var hasChanged = dlg.IsModified;
                if (hasChanged)
                {
                    var points = new List<Dnp3PointConfigured>();

                    var countTotal = dlg.GetConfiguredPointsCount();
                    for (int i = 0; i < countTotal; i++)
                    {
                        Dnp3PointConfigured configured = dlg.GetPoint(i);
                        points.Add(configured);
                    }

                    dnp.SetPoints(points);
                }

                return hasChanged;
            }

            if (dlg.IsModified)
            {
                // The counter list read before the dialog opened is handed back, undoing the
                // changes of a cancelled session.
                dnp.RestoreCounterPointsList(counterPoints);
            }

            return false;
        }

        /// <summary>
        /// Edit dnp3 points - Analog inputs
        /// </summary>
        /// <param name="tlvi"></param>
        /// <param name="setting"></param>
        protected bool EditDNP3PointsAnalogInputs(TreeListNode tlvi, ISetting setting)
        {
            // Analog input editing follows the same flow as the other three point-list editors,
            // with its own dialog and its own restore call.
            var dnp = setting as ACourierDNPSetting;
            if (dnp == null)
            {
                return false;
            }

            var masterPoints = dnp.GetMasterPointsList();
            var analogInputPoints = dnp.GetAnalogInputPointsList();

            var dlg = new DialogDNP3PointsAnalogInputs(dnp, masterPoints, analogInputPoints);

            dlg.ShowDialog(this);

            if (dlg.DialogResult == DialogResult.OK)
            {
                var hasChanged = dlg.IsModified;
                if (hasChanged)
                {
                    var points = new List<Dnp3PointConfigured>();

                    var countTotal = dlg.GetConfiguredPointsCount();
                    for (int i = 0; i < countTotal; i++)
                    {
                        Dnp3PointConfigured configured = dlg.GetPoint(i);
                        points.Add(configured);
                    }

                    dnp.SetPoints(points);
                }

                return hasChanged;
            }

            if (dlg.IsModified)
            {
                // Restores the analog input list read before the dialog opened; as with the other
                // editors, the cancelled path always returns false.
                dnp.RestoreAnalogInputPointsList(analogInputPoints);
            }

            return false;
        }

        /// <summary>
        /// Edit setting covering IP address validators
        /// </summary>
        /// <param name="tlvi"></param>
        /// <param name="ipAddressList"></param>
        protected override void EditSelectedItem(TreeListNode tlvi, Dictionary<string, string> ipAddressList = null)
        {
            // A null node and a node whose DataObject is not an ISetting both end the edit
            // silently.
            if (tlvi == null)
            {
                return;
            }

            var setting = tlvi.DataObject as ISetting;
            if (setting == null)
            {
                return;
            }

            // Disabled settings are never opened for editing; EditDisabled handles them whatever
            // their type.
            if (!setting.Enabled)
            {
                EditDisabled(tlvi);
                return;
            }

            // The value before editing is kept for IndicateValueChanges below; when a point-list
            // dialog reports a change, this copy is replaced by the text "modified" before it is
            // passed on.
            string previousValue = setting.Value;
            switch (setting.Type)
            {
                case ISetting.tagDataType.DNP3PointsBinInputs:
                    if (EditDNP3PointsBinInputs(tlvi, setting))
                    {
                        previousValue = "modified";
                    }
                    break;

                case ISetting.tagDataType.DNP3PointsBinOutputs:
                    if (EditDNP3PointsBinOutputs(tlvi, setting))
                    {
                        previousValue = "modified";
                    }
                    break;

                case ISetting.tagDataType.DNP3PointsCounters:
                    if (EditDNP3PointsCounters(tlvi, setting))
                    {
                        previousValue = "modified";
                    }
                    break;

                case ISetting.tagDataType.DNP3PointsAnalogInputs:
                    if (EditDNP3PointsAnalogInputs(tlvi, setting))
                    {
                        previousValue = "modified";
                    }
                    break;

                // Scalar types go to their own editors; IRGsub1 further down reuses the
                // IndexGlobal editor.
                case ISetting.tagDataType.Numeric:
                    EditNumeric(tlvi, setting);
                    break;

                case ISetting.tagDataType.IndexGlobal:
                    EditIndexGlobal(tlvi, setting);
                    break;

                case ISetting.tagDataType.IPAddress:
                    // Only settings named exactly "IP Address" or "Client IP Address" are edited
                    // with the caller's ipAddressList; every other IP address setting gets no
                    // list. The comparison is ordinal and case-sensitive, so a name of "ip
                    // address" falls into the second branch.
                    if (setting.Name.Equals("IP Address") || setting.Name.Equals("Client IP Address"))
                    {
                        EditIpAddress(tlvi, setting, ipAddressList);
                    }
                    else
                    {
                        EditIpAddress(tlvi, setting, null);
                    }
                    break;

                case ISetting.tagDataType.NumericUnit:
                    EditNumericUnit(tlvi, setting);
                    break;

                case ISetting.tagDataType.IRGsub1:
                    EditIndexGlobal(tlvi, setting);
                    break;

                // Unknown types are treated like disabled settings and return at once, skipping
                // the refresh below.
                default:
                    EditDisabled(tlvi);
                    return;
            }

            // Only the four point-list types reach IndicateValueChanges and UpdateView here, and
            // they do so whether or not the dialog reported a change; previousValue is still the
            // original value when nothing changed.
            switch (setting.Type)
            {
                case ISetting.tagDataType.DNP3PointsBinInputs:
                case ISetting.tagDataType.DNP3PointsBinOutputs:
                case ISetting.tagDataType.DNP3PointsCounters:
                case ISetting.tagDataType.DNP3PointsAnalogInputs:
                    IndicateValueChanges(setting, previousValue, tlvi);
                    UpdateView();
                    break;
            }
        }

        /// <summary>
        /// Get courier font
        /// </summary>
        private Font GetCourierFont(FontStyle style, int size)
        {
            // Courier New is fixed width, which the printing methods rely on: every column is
            // padded with spaces, so text only lines up when each character has the same width. A
            // new Font is created on every call.
            return new Font(new FontFamily("Courier New"), size, style);
        }

        /// <summary>
        /// Get courier font
        /// </summary>
        private Font GetCourierFont(FontStyle style)
        {
            // Size defaults to 8 points.
            return GetCourierFont(style, 8);
        }

        #region Printing

        #region Binary inputs

        /// <summary>
        /// Get Bin Input Header texts
        /// </summary>
        /// <param name="version"></param>
        protected string GetBinInputHeadersForPrinting(Dnp3Version version)
        {
            // Header cells are localised through LanguageResources; V1 has no MPI or Source
            // column, so it gets three cells while V2 to V4_0 get five. Any other version leaves
            // the list empty and yields an empty string.
            var values = new List<string>();

            switch (version)
            {
                case Dnp3Version.V1:
                    values.Add(LanguageResources.GetString("CPI"));
                    values.Add(LanguageResources.GetString("Description"));
                    values.Add(LanguageResources.GetString("Class"));
                    break;

                case Dnp3Version.V2:
                case Dnp3Version.V3:
                case Dnp3Version.V4:
                case Dnp3Version.V4_0:
                        values.Add(LanguageResources.GetString("CPI"));
                        values.Add(LanguageResources.GetString("MPI"));
                        values.Add(LanguageResources.GetString("Description"));
                        values.Add(LanguageResources.GetString("Source"));
                        values.Add(LanguageResources.GetString("Class"));
                        break;
            }

            // Headers go through the same formatter as the point rows, so the column titles take
            // the same widths as the data below them.
            return GetBinInputForPrinting(version, values);
        }

        /// <summary>
        /// Get Bin Input Point properties
        /// </summary>
        /// <param name="version"></param>
        /// <param name="point"></param>
        protected string GetBinInputPropertiesForPrinting(Dnp3Version version, int cpi, Dnp3PointBinaryInput point)
        {
            // cpi is the row's running position in the printout, not a field of the point; the
            // cell order must match the header order, because GetBinInputForPrinting reads cells
            // by position.
            var values = new List<string>();

            switch (version)
            {
                case Dnp3Version.V1:
                    values.Add(cpi.ToString());
                    values.Add(point.Desc);
                    values.Add(point.ClassString);
                    break;

                case Dnp3Version.V2:
                case Dnp3Version.V3:
                case Dnp3Version.V4:
                case Dnp3Version.V4_0:
                        values.Add(cpi.ToString());
                        values.Add(point.MpiString);
                        values.Add(point.Desc);
                        values.Add(point.Source);
                        values.Add(point.ClassString);
                        break;
            }

            return GetBinInputForPrinting(version, values);
        }

        /// <summary>
        /// Get Bin Input Point properties
        /// </summary>
        /// <param name="version"></param>
        /// <param name="point"></param>
        protected string GetBinInputPropertiesForPrinting(Dnp3Version version, Dnp3Point point)
        {
            // Builds a V1 filler row for a master point that has no binary input: a blank CPI and
            // class around the description. The V2 to V4_0 branch of the formatter needs five
            // cells, so this overload is called only from the V1 branch of
            // GetBinInputsForPrinting.
            var values = new List<string>();

            switch (version)
            {
                case Dnp3Version.V1:
                    values.Add(string.Empty);
                    values.Add(point.Desc);
                    values.Add(string.Empty);
                    break;
            }

            return GetBinInputForPrinting(version, values);
        }

        /// <summary>
        /// Get Bin Input as a string
        /// </summary>
        /// <param name="version"></param>
        protected string GetBinInputForPrinting(Dnp3Version version, List<string> values)
        {
            // values must hold as many cells as the version's branch reads, three for V1 and five
            // for V2 to V4_0; a null list or an unlisted version gives an empty string.
            var buffer = new System.Text.StringBuilder();
            if (values != null)
            {
                switch (version)
                {
                    case Dnp3Version.V1:
                        // The CPI is right aligned in 3 characters and the description left
                        // aligned in 17, followed by two spaces, so the class starts at character
                        // 24. For CPI 5, description Trip and class 1, the row is two spaces, 5, a
                        // space, Trip with 13 padding spaces, two more spaces, then 1. Alignment
                        // only pads, so a description longer than 17 characters pushes the class
                        // to the right.
                        buffer.AppendFormat("{0,3} ", values[0]);
                        buffer.AppendFormat("{0,-17}  ", values[1]);
                        buffer.AppendFormat("{0}", values[2]);
                        break;

                    case Dnp3Version.V2:
                    case Dnp3Version.V3:
                    case Dnp3Version.V4:
                    case Dnp3Version.V4_0:
                        // V2 to V4_0 add the MPI as a second right-aligned 3-character cell and a
                        // 12-wide left-aligned Source cell; the class stays last and unpadded.
                        buffer.AppendFormat("{0,3} ", values[0]);
                        buffer.AppendFormat("{0,3} ", values[1]);
                        buffer.AppendFormat("{0,-17} ", values[2]);
                        buffer.AppendFormat("{0,-12} ", values[3]);
                        buffer.AppendFormat("{0}", values[4]);
                        break;
                }
            }

            return buffer.ToString();
        }

        /// <summary>
        /// Get all BIn Inputs as list of nodes
        /// </summary>
        /// <param name="node"></param>
        /// <param name="setting"></param>
        protected List<TreeListNode> GetBinInputsForPrinting(TreeListNode node, ISetting setting)
        {
            // A setting that is not ACourierDNPSetting yields an empty list, so nothing is printed
            // for it.
            var list = new List<TreeListNode>();

            var dnp = setting as ACourierDNPSetting;
            if (dnp == null)
            {
                return list;
            }

            // Bold is for the two header rows, regular for point rows, and italic for unfitted
            // points in V2 to V4_0.
            var tahomaBold = GetCourierFont(FontStyle.Bold);
            var tahoma = GetCourierFont(FontStyle.Regular);
            var tahomaIt = GetCourierFont(FontStyle.Italic);

            var itemHead = new TreeListNode("Binary Inputs", 3, 4, false);
            itemHead.Font = tahomaBold;
            // The section heading becomes a sibling of the setting's node by taking its parent,
            // while the column header row and every point row are children of the heading; all
            // rows reuse the setting's image index.
            itemHead.Parent = node.Parent;
            itemHead.ImageIndex = node.ImageIndex;
            list.Add(itemHead);

            var itemHeadView = new TreeListNode(GetBinInputHeadersForPrinting(dnp.Version).ToString());
            itemHeadView.Font = tahomaBold;
            itemHeadView.Parent = itemHead;
            itemHeadView.ImageIndex = node.ImageIndex;
            list.Add(itemHeadView);

            // In V1 the master list fills the gaps between binary inputs, so it must have an entry
            // for every MPI that is skipped.
            var masterPoints = dnp.GetMasterPointsList();
            var binaryInputPoints = dnp.GetBinaryInputPointsList();

            switch (dnp.Version)
            {
                case Dnp3Version.V1:
                    {
                        // nodeMpi is the next master index to print and nodeCpi the next printed
                        // point number. The walk expects binary inputs in rising Mpi order; an
                        // input whose Mpi is below nodeMpi gets no filler rows but still advances
                        // both counters.
                        int nodeMpi = 0;
                        int nodeCpi = 0;

                        foreach (var binaryPoint in binaryInputPoints)
                        {
                            TreeListNode item = null;
                            // Every master index between the last printed input and this one gets
                            // a greyed filler row. For inputs with Mpi 0 and 3, the first prints
                            // as CPI 0 with no filler and leaves nodeMpi at 1; the second prints
                            // grey rows for master points 1 and 2, then itself as CPI 1, and
                            // leaves nodeMpi at 4.
                            for (; binaryPoint.Mpi > nodeMpi; nodeMpi++)
                            {
                                item = new TreeListNode(GetBinInputPropertiesForPrinting(dnp.Version, masterPoints[nodeMpi]).ToString());
                                item.Font = tahoma;
                                item.Parent = itemHead;
                                item.ImageIndex = node.ImageIndex;
                                item.ForeColor = System.Drawing.SystemColors.GrayText;
                                list.Add(item);
                            }

                            item = new TreeListNode(GetBinInputPropertiesForPrinting(dnp.Version, nodeCpi, binaryPoint).ToString());
                            item.Font = tahoma;
                            item.Parent = itemHead;
                            item.ImageIndex = node.ImageIndex;
                            list.Add(item);

                            // Steps past the MPI just printed; master points after the last binary
                            // input are not printed.
                            nodeMpi++;
                            nodeCpi++;
                        }
                    }
                    break;

                case Dnp3Version.V2:
                case Dnp3Version.V3:
                case Dnp3Version.V4:
                case Dnp3Version.V4_0:
                        {
                            // V2 to V4_0 print one row per input with no filler rows, numbering
                            // them from 0 in list order; the MPI column comes from the point
                            // itself.
                            int cpi = 0;
                            foreach (var binaryPoint in binaryInputPoints)
                            {
                                var item = new TreeListNode(GetBinInputPropertiesForPrinting(dnp.Version, cpi, binaryPoint).ToString());
                                item.Font = tahoma;
                                item.Parent = itemHead;
                                item.ImageIndex = node.ImageIndex;

                                // Unfitted inputs stay in the printout but are set in italic grey.
                                if (binaryPoint.Unfitted)
                                {
                                    item.Font = tahomaIt;
                                    item.ForeColor = System.Drawing.SystemColors.GrayText;
                                }

                                list.Add(item);
                                cpi++;
                            }
                        }
                        break;
            }

            return list;
        }

        #endregion

        #region Binary outputs

        /// <summary>
        /// Get Bin Output Header texts
        /// </summary>
        /// <param name="version"></param>
        protected string GetBinOutputHeadersForPrinting(Dnp3Version version)
        {
            // Only V2 to V4_0 have binary-output columns; for V1 the list stays empty, and
            // GetBinOutputForPrinting then returns an empty string for the header and for every
            // point row.
            var values = new List<string>();

            switch (version)
            {
                case Dnp3Version.V2:
                case Dnp3Version.V3:
                case Dnp3Version.V4:
                case Dnp3Version.V4_0:
                        values.Add(LanguageResources.GetString("CPI"));
                        values.Add(LanguageResources.GetString("MPI"));
                        values.Add(LanguageResources.GetString("Description"));
                        break;
            }

            return GetBinOutputForPrinting(version, values);
        }

        /// <summary>
        /// Get Bin Output Point properties
        /// </summary>
        /// <param name="version"></param>
        /// <param name="point"></param>
        protected string GetBinOutputPropertiesForPrinting(Dnp3Version version, int cpi, Dnp3PointBinaryOutput point)
        {
            // Cells are CPI, MPI and description, in the order that the header and the formatter
            // expect.
            var values = new List<string>();

            switch (version)
            {
                case Dnp3Version.V2:
                case Dnp3Version.V3:
                case Dnp3Version.V4:
                case Dnp3Version.V4_0:
                        values.Add(cpi.ToString());
                        values.Add(point.MpiString);
                        values.Add(point.Desc);
                        break;
            }

            return GetBinOutputForPrinting(version, values);
        }

        /// <summary>
        /// Get Bin Output as a string
        /// </summary>
        /// <param name="version"></param>
        protected string GetBinOutputForPrinting(Dnp3Version version, List<string> values)
        {
            // Needs three cells for V2 to V4_0: the CPI and MPI right aligned in 3 characters,
            // then the description unpadded. CPI 2 and MPI 14 give "  2  14 " before the
            // description.
            var buffer = new System.Text.StringBuilder();
            if (values != null)
            {
                switch (version)
                {
                    case Dnp3Version.V2:
                    case Dnp3Version.V3:
                    case Dnp3Version.V4:
                    case Dnp3Version.V4_0:
                        buffer.AppendFormat("{0,3} ", values[0]);
                        buffer.AppendFormat("{0,3} ", values[1]);
                        buffer.AppendFormat("{0}", values[2]);
                        break;
                }
            }

            return buffer.ToString();
        }

        /// <summary>
        /// Get all Bin Outputs as list of nodes
        /// </summary>
        /// <param name="node"></param>
        /// <param name="setting"></param>
        protected List<TreeListNode> GetBinOutputsForPrinting(TreeListNode node, ISetting setting)
        {
            var list = new List<TreeListNode>();

            var dnp = setting as ACourierDNPSetting;
            if (dnp == null)
            {
                return list;
            }

            // No italic font here: binary outputs get no unfitted styling and no master-list
            // filler rows.
            var tahomaBold = GetCourierFont(FontStyle.Bold);
            var tahoma = GetCourierFont(FontStyle.Regular);

            var itemHead = new TreeListNode("Binary Outputs", 3, 4, false);
            itemHead.Font = tahomaBold;
            itemHead.Parent = node.Parent;
            itemHead.ImageIndex = node.ImageIndex;
            list.Add(itemHead);

            var itemHeadView = new TreeListNode(GetBinOutputHeadersForPrinting(dnp.Version).ToString());
            itemHeadView.Font = tahomaBold;
            itemHeadView.Parent = itemHead;
            itemHeadView.ImageIndex = node.ImageIndex;
            list.Add(itemHeadView);

            var binaryOutputPoints = dnp.GetBinaryOutputPointsList();
            // Points are numbered from 0 in list order, whatever their MPI.
            int cpi = 0;
            foreach (var binaryPoint in binaryOutputPoints)
            {
                var item = new TreeListNode(GetBinOutputPropertiesForPrinting(dnp.Version, cpi, binaryPoint).ToString());
                item.Font = tahoma;
                item.Parent = itemHead;
                item.ImageIndex = node.ImageIndex;
                list.Add(item);
                cpi++;
            }

            return list;
        }

        #endregion

        #region Counters

        /// <summary>
        /// Get Counter Header texts
        /// </summary>
        /// <param name="version"></param>
        protected string GetCounterHeadersForPrinting(Dnp3Version version)
        {
            // V1 counters have four columns (CPI, description, units, class); V2 to V4_0 add MPI
            // and a final Frozen column.
            var values = new List<string>();

            switch (version)
            {
                case Dnp3Version.V1:
                    values.Add(LanguageResources.GetString("CPI"));
                    values.Add(LanguageResources.GetString("Description"));
                    values.Add(LanguageResources.GetString("Units"));
                    values.Add(LanguageResources.GetString("Class"));
                    break;

                case Dnp3Version.V2:
                case Dnp3Version.V3:
                case Dnp3Version.V4:
                case Dnp3Version.V4_0:
                        values.Add(LanguageResources.GetString("CPI"));
                        values.Add(LanguageResources.GetString("MPI"));
                        values.Add(LanguageResources.GetString("Description"));
                        values.Add(LanguageResources.GetString("Units"));
                        values.Add(LanguageResources.GetString("Class"));
                        values.Add(LanguageResources.GetString("Frozen"));
                        break;
            }

            return GetCounterForPrinting(version, values);
        }

        /// <summary>
        /// Get Counter Point properties
        /// </summary>
        /// <param name="version"></param>
        /// <param name="point"></param>
        protected string GetCounterPropertiesForPrinting(Dnp3Version version, int cpi, Dnp3PointCounter point)
        {
            var values = new List<string>();

            switch (version)
            {
                case Dnp3Version.V1:
                    values.Add(cpi.ToString());
                    values.Add(point.Desc);
                    values.Add(point.Unit);
                    // In V1 the fourth cell is not ClassString but a fixed text chosen from
                    // point.Frozen: "Running and Frozen" when true, otherwise "Running".
                    if (point.Frozen)
                    { values.Add("Running and Frozen"); }
                    else
                    { values.Add("Running"); }

                    break;

                case Dnp3Version.V2:
                case Dnp3Version.V3:
                case Dnp3Version.V4:
                case Dnp3Version.V4_0:
                        values.Add(cpi.ToString());
                        values.Add(point.MpiString);
                        values.Add(point.Desc);
                        values.Add(point.Unit);
                        values.Add(point.ClassString);
                        values.Add(point.FrozenString);
                        break;
            }

            return GetCounterForPrinting(version, values);
        }

        /// <summary>
        /// Get Counter Point properties
        /// </summary>
        /// <param name="version"></param>
        /// <param name="point"></param>
        protected string GetCounterPropertiesForPrinting(Dnp3Version version, Dnp3Point point)
        {
            // V1 filler row for a master point without a counter: only the description is filled,
            // and the other three cells are blank so that the formatter's four V1 reads succeed.
            var values = new List<string>();

            switch (version)
            {
                case Dnp3Version.V1:
                    values.Add(string.Empty);
                    values.Add(point.Desc);
                    values.Add(string.Empty);
                    values.Add(string.Empty);
                    break;
            }

            return GetCounterForPrinting(version, values);
        }

        /// <summary>
        /// Get Counter as a string
        /// </summary>
        /// <param name="version"></param>
        protected string GetCounterForPrinting(Dnp3Version version, List<string> values)
        {
            // V1 reads four cells and V2 to V4_0 read six. Every V1 cell, the last included, is
            // followed by a space, so V1 rows end in padding, while the V2 to V4_0 Frozen cell is
            // printed unpadded at the end.
            var buffer = new System.Text.StringBuilder();
            if (values != null)
            {
                switch (version)
                {
                    case Dnp3Version.V1:
                        buffer.AppendFormat("{0,3} ", values[0]);
                        buffer.AppendFormat("{0,-17} ", values[1]);
                        buffer.AppendFormat("{0,-6} ", values[2]);
                        buffer.AppendFormat("{0,-8} ", values[3]);
                        break;

                    case Dnp3Version.V2:
                    case Dnp3Version.V3:
                    case Dnp3Version.V4:
                    case Dnp3Version.V4_0:
                        // V2 to V4_0 widths: CPI and MPI right aligned in 3, then description 17,
                        // units 6 and class 8, all left aligned and each followed by a space, so
                        // the Frozen text starts at character 46 when no cell overflows.
                        buffer.AppendFormat("{0,3} ", values[0]);
                        buffer.AppendFormat("{0,3} ", values[1]);
                        buffer.AppendFormat("{0,-17} ", values[2]);
                        buffer.AppendFormat("{0,-6} ", values[3]);
                        buffer.AppendFormat("{0,-8} ", values[4]);
                        buffer.AppendFormat("{0}", values[5]);
                        break;
                }
            }

            return buffer.ToString();
        }

        /// <summary>
        /// Get all Counters as list of nodes
        /// </summary>
        /// <param name="node"></param>
        /// <param name="setting"></param>
        protected List<TreeListNode> GetCountersForPrinting(TreeListNode node, ISetting setting)
        {
            var list = new List<TreeListNode>();

            var dnp = setting as ACourierDNPSetting;
            if (dnp == null)
            {
                return list;
            }

            var tahomaBold = GetCourierFont(FontStyle.Bold);
            var tahoma = GetCourierFont(FontStyle.Regular);

            var itemHead = new TreeListNode("Counters", 3, 4, false);
            itemHead.Font = tahomaBold;
            itemHead.Parent = node.Parent;
            itemHead.ImageIndex = node.ImageIndex;
            list.Add(itemHead);

            var itemHeadView = new TreeListNode(GetCounterHeadersForPrinting(dnp.Version).ToString());
            itemHeadView.Font = tahomaBold;
            itemHeadView.Parent = itemHead;
            itemHeadView.ImageIndex = node.ImageIndex;
            list.Add(itemHeadView);

            var masterPoints = dnp.GetMasterPointsList();
            var counterPoints = dnp.GetCounterPointsList();

            switch (dnp.Version)
            {
                // Same gap-filling walk as for V1 binary inputs: master points between two
                // counters print as grey filler rows from masterPoints, and each counter is
                // numbered by its position among printed counters, not by its Mpi.
                case Dnp3Version.V1:
                    {
                        int nodeMpi = 0;
                        int nodeCpi = 0;

                        foreach (var counterPoint in counterPoints)
                        {
                            TreeListNode item = null;
                            for (; counterPoint.Mpi > nodeMpi; nodeMpi++)
                            {
                                item = new TreeListNode(GetCounterPropertiesForPrinting(dnp.Version, masterPoints[nodeMpi]).ToString());
                                item.Font = tahoma;
                                item.Parent = itemHead;
                                item.ImageIndex = node.ImageIndex;
                                item.ForeColor = System.Drawing.SystemColors.GrayText;
                                list.Add(item);
                            }

                            item = new TreeListNode(GetCounterPropertiesForPrinting(dnp.Version, nodeCpi, counterPoint).ToString());
                            item.Font = tahoma;
                            item.Parent = itemHead;
                            item.ImageIndex = node.ImageIndex;
                            list.Add(item);

                            // Moves past the counter's own MPI so that the next counter only fills
                            // the gap after it.
                            nodeMpi++;
                            nodeCpi++;
                        }
                    }
                    break;

                case Dnp3Version.V2:
                case Dnp3Version.V3:
                case Dnp3Version.V4:
                case Dnp3Version.V4_0:
                        {
                            // V2 to V4_0 counters are numbered from 0 in list order, with no
                            // filler rows.
                            int cpi = 0;
                            foreach (var counterPoint in counterPoints)
                            {
                                var item = new TreeListNode(GetCounterPropertiesForPrinting(dnp.Version, cpi, counterPoint).ToString());
                                item.Font = tahoma;
                                item.Parent = itemHead;
                                item.ImageIndex = node.ImageIndex;
                                list.Add(item);
                                cpi++;
                            }
                        }
                        break;
            }

            return list;
        }

        #endregion

        #region Analog inputs

        /// <summary>
        /// Get Analog Input Header texts
        /// </summary>
        /// <param name="version"></param>
        protected string GetAnalogInputHeadersForPrinting(Dnp3Version version)
        {
            // V1 analog inputs have five columns and V2 to V4_0 have eight, adding MPI,
            // ScalingGroup and Display; the column titles are looked up through LanguageResources.
            var values = new List<string>();

            switch (version)
            {
                case Dnp3Version.V1:
                    values.Add(LanguageResources.GetString("CPI"));
                    values.Add(LanguageResources.GetString("Description"));
                    values.Add(LanguageResources.GetString("Deadband"));
                    values.Add(LanguageResources.GetString("Units"));
                    values.Add(LanguageResources.GetString("Class"));
                    break;
                case Dnp3Version.V2:
                case Dnp3Version.V3:
                case Dnp3Version.V4:
                case Dnp3Version.V4_0:
                        values.Add(LanguageResources.GetString("CPI"));
                        values.Add(LanguageResources.GetString("MPI"));
                        values.Add(LanguageResources.GetString("Description"));
                        values.Add(LanguageResources.GetString("Deadband"));
                        values.Add(LanguageResources.GetString("Units"));
                        values.Add(LanguageResources.GetString("Class"));
                        values.Add(LanguageResources.GetString("ScalingGroup"));
                        values.Add(LanguageResources.GetString("Display"));
                        break;
            }

            return GetAnalogInputForPrinting(version, values);
        }

        /// <summary>
        /// Get Analog Input Point properties
        /// </summary>
        /// <param name="version"></param>
        /// <param name="point"></param>
        protected string GetAnalogInputPropertiesForPrinting(Dnp3Version version, int cpi, Dnp3PointAnalogInput point)
        {
            // The order here must line up with the positional reads in GetAnalogInputForPrinting;
            // deadband and display are taken from the point's ready-made string properties.
            var values = new List<string>();

            switch (version)
            {
                case Dnp3Version.V1:
                    values.Add(cpi.ToString());
                    values.Add(point.Desc);
                    values.Add(point.DeadbandString);
                    values.Add(point.Unit);
                    values.Add(point.ClassString);
                    break;
                case Dnp3Version.V2:
                case Dnp3Version.V3:
                case Dnp3Version.V4:
                case Dnp3Version.V4_0:
                        values.Add(cpi.ToString());
                        values.Add(point.MpiString);
                        values.Add(point.Desc);
                        values.Add(point.DeadbandString);
                        values.Add(point.Unit);
                        values.Add(point.ClassString);
                        values.Add(point.ScalingGroup);
                        values.Add(point.DisplayString);
                        break;
            }

            return GetAnalogInputForPrinting(version, values);
        }

        /// <summary>
        /// Get Analog Input Point properties
        /// </summary>
        /// <param name="version"></param>
        /// <param name="point"></param>
        protected string GetAnalogInputPropertiesForPrinting(Dnp3Version version, Dnp3Point point)
        {
            // Five cells for the V1 filler row, description only, matching the five V1 reads of
            // the formatter; it is called only from the V1 branch of GetAnalogInputsForPrinting.
            var values = new List<string>();

            switch (version)
            {
                case Dnp3Version.V1:
                    values.Add(string.Empty);
                    values.Add(point.Desc);
                    values.Add(string.Empty);
                    values.Add(string.Empty);
                    values.Add(string.Empty);
                    break;
            }

            return GetAnalogInputForPrinting(version, values);
        }

        /// <summary>
        /// Get Analog Input as a string
        /// </summary>
        /// <param name="version"></param>
        protected string GetAnalogInputForPrinting(Dnp3Version version, List<string> values)
        {
            // V1 reads five cells and V2 to V4_0 read eight; a null list or an unlisted version
            // returns an empty string.
            var buffer = new System.Text.StringBuilder();
            if (values != null)
            {
                switch (version)
                {
                    case Dnp3Version.V1:
                        buffer.AppendFormat("{0,3} ", values[0]);
                        buffer.AppendFormat("{0,-17} ", values[1]);
                        buffer.AppendFormat("{0,-8} ", values[2]);
                        buffer.AppendFormat("{0,-6} ", values[3]);
                        buffer.AppendFormat("{0,-8} ", values[4]);
                        break;

                    case Dnp3Version.V2:
                    case Dnp3Version.V3:
                    case Dnp3Version.V4:
                    case Dnp3Version.V4_0:
                        // V2 to V4_0 widths: CPI and MPI right aligned in 3, then left-aligned
                        // description 17, deadband 8, units 6, class 8 and scaling group 16, with
                        // display last and unpadded. Each padded cell is followed by one space, so
                        // the display starts at character 69 when no cell overflows.
                        buffer.AppendFormat("{0,3} ", values[0]);
                        buffer.AppendFormat("{0,3} ", values[1]);
                        buffer.AppendFormat("{0,-17} ", values[2]);
                        buffer.AppendFormat("{0,-8} ", values[3]);
                        buffer.AppendFormat("{0,-6} ", values[4]);
                        buffer.AppendFormat("{0,-8} ", values[5]);
                        buffer.AppendFormat("{0,-16} ", values[6]);
                        buffer.AppendFormat("{0}", values[7]);
                        break;
                }
            }

            return buffer.ToString();
        }

        /// <summary>
        /// Get all Analog Inputs as list of nodes
        /// </summary>
        /// <param name="node"></param>
        /// <param name="setting"></param>
        protected List<TreeListNode> GetAnalogInputsForPrinting(TreeListNode node, ISetting setting)
        {
            var list = new List<TreeListNode>();

            var dnp = setting as ACourierDNPSetting;
            if (dnp == null)
            {
                return list;
            }

            var tahomaBold = GetCourierFont(FontStyle.Bold);
            var tahoma = GetCourierFont(FontStyle.Regular);

            var itemHead = new TreeListNode("Analogue Inputs", 3, 4, false);
            itemHead.Font = tahomaBold;
            itemHead.Parent = node.Parent;
            itemHead.ImageIndex = node.ImageIndex;
            list.Add(itemHead);

            var itemHeadView = new TreeListNode(GetAnalogInputHeadersForPrinting(dnp.Version).ToString());
            itemHeadView.Font = tahomaBold;
            itemHeadView.Parent = itemHead;
            itemHeadView.ImageIndex = node.ImageIndex;
            list.Add(itemHeadView);

            var masterPoints = dnp.GetMasterPointsList();
            var analogInputPoints = dnp.GetAnalogInputPointsList();

            switch (dnp.Version)
            {
                // Gap-filling walk as for binary inputs and counters: any master index below an
                // input's Mpi that has not been printed yet gets a grey filler row before the
                // input itself.
                case Dnp3Version.V1:
                    {
                        int nodeMpi = 0;
                        int nodeCpi = 0;

                        foreach (var analogPoint in analogInputPoints)
                        {
                            TreeListNode item = null;
                            for (; analogPoint.Mpi > nodeMpi; nodeMpi++)
                            {
                                item = new TreeListNode(GetAnalogInputPropertiesForPrinting(dnp.Version, masterPoints[nodeMpi]).ToString());
                                item.Font = tahoma;
                                item.Parent = itemHead;
                                item.ImageIndex = node.ImageIndex;
                                item.ForeColor = System.Drawing.SystemColors.GrayText;
                                list.Add(item);
                            }

                            item = new TreeListNode(GetAnalogInputPropertiesForPrinting(dnp.Version, nodeCpi, analogPoint).ToString());
                            item.Font = tahoma;
                            item.Parent = itemHead;
                            item.ImageIndex = node.ImageIndex;
                            list.Add(item);

                            nodeMpi++;
                            nodeCpi++;
                        }
                    }
                    break;

                case Dnp3Version.V2:
                case Dnp3Version.V3:
                case Dnp3Version.V4:
                case Dnp3Version.V4_0:
                        {
                            // V2 to V4_0 analog inputs print one row each, numbered from 0 in list
                            // order.
                            int cpi = 0;
                            foreach (var analogPoint in analogInputPoints)
                            {
                                var item = new TreeListNode(GetAnalogInputPropertiesForPrinting(dnp.Version, cpi, analogPoint).ToString());
                                item.Font = tahoma;
                                item.Parent = itemHead;
                                item.ImageIndex = node.ImageIndex;
                                list.Add(item);
                                cpi++;
                            }
                        }
                        break;
            }

            return list;
        }

        #endregion

        /// <summary>
        /// Get node for printing
        /// </summary>
        /// <param name="node"></param>
        /// <param name="width"></param>
        /// <returns></returns>
        protected TreeListNode GetItemForPrinting(TreeListNode node, int width)
        {
            // Builds a two-column row for a scalar setting: the first sub-item text left aligned
            // in width characters, two spaces, then the second sub-item text.
            var tahoma = GetCourierFont(FontStyle.Regular);

            // The width is spliced into a composite format string at run time; a width of 16
            // produces "{0,-16}  ".
            var blankFormat = new System.Text.StringBuilder();
            blankFormat.Append("{0,-");
            blankFormat.AppendFormat("{0}", width);
            blankFormat.Append("}  ");

            var blankBuffer = new System.Text.StringBuilder();
            // The node must have at least two sub-items. With width 16, a name of Baud Rate (9
            // characters) gets 7 padding spaces plus 2 separator spaces before the value; a longer
            // name is not cut and pushes the value right.
            blankBuffer.AppendFormat(blankFormat.ToString(), node.SubItems[0].Text);
            blankBuffer.AppendFormat("{0}", node.SubItems[1].Text);

            // A new node is returned instead of the one shown, so the printed row can take the
            // Courier font without altering the tree list's own node; it keeps the original parent
            // and image.
            var item = new TreeListNode(blankBuffer.ToString());
            item.Font = tahoma;
            item.Parent = node.Parent;
            item.ImageIndex = node.ImageIndex;

            return item;
        }

        /// <summary>
        /// Adding item to printing
        /// </summary>
        /// <param name="list"></param>
        /// <param name="node"></param>
        /// <param name="asHead"></param>
        protected override void AddSelectedItemForPrinting(List<TreeListNode> list, TreeListNode node, bool asHead)
        {
            // A null node adds nothing to the list.
            if (node == null)
            {
                return;
            }

            // By default to the bottom of each document
            int index = list.Count;

            // Head item to the top of each document
            if (asHead)
            {
                // Inserting a block at 0 keeps the block's own order, so a head setting's heading,
                // column header and point rows stay in sequence at the top of the list.
                index = 0;
            }

            // Nodes without an ISetting are inserted unchanged at the chosen index; disabled
            // settings are left out of the printout entirely.
            var setting = node.DataObject as ISetting;
            if (setting != null)
            {
                if (!setting.Enabled)
                {
                    return;
                }

                switch (setting.Type)
                {
                    case ISetting.tagDataType.DNP3PointsBinInputs:
                        // Each point-list type inserts its whole block of rows at the chosen
                        // index; an empty block, from a setting that is not ACourierDNPSetting,
                        // adds nothing.
                        list.InsertRange(index, GetBinInputsForPrinting(node, setting));
                        break;

                    case ISetting.tagDataType.DNP3PointsBinOutputs:
                        list.InsertRange(index, GetBinOutputsForPrinting(node, setting));
                        break;

                    case ISetting.tagDataType.DNP3PointsCounters:
                        list.InsertRange(index, GetCountersForPrinting(node, setting));
                        break;

                    case ISetting.tagDataType.DNP3PointsAnalogInputs:
                        list.InsertRange(index, GetAnalogInputsForPrinting(node, setting));
                        break;

                    case ISetting.tagDataType.Numeric:
                        // Name column widths differ by type: 16 for Numeric, 9 for IndexGlobal,
                        // and 28 for IPAddress, NumericUnit and IRGsub1.
                        list.Insert(index, GetItemForPrinting(node, 16));
                        break;

                    case ISetting.tagDataType.IndexGlobal:
                        list.Insert(index, GetItemForPrinting(node, 9));
                        break;

                    case ISetting.tagDataType.IPAddress:
                        // These three types are printed only when their parent row is not hidden,
                        // so node.Parent must be non-null here.
                        if (!node.Parent.Hidden)
                        {
                            list.Insert(index, GetItemForPrinting(node, 28));
                        }
                        break;

                    case ISetting.tagDataType.NumericUnit:
                        if (!node.Parent.Hidden)
                        {
                            list.Insert(index, GetItemForPrinting(node, 28));
                        }
                        break;

                    case ISetting.tagDataType.IRGsub1:
                        if (!node.Parent.Hidden)
                        {
                            list.Insert(index, GetItemForPrinting(node, 28));
                        }
                        break;

                    default:
                        // Any other setting type is printed as its original node rather than a
                        // rebuilt Courier row.
                        list.Insert(index, node);
                        break;
                }
            }
            else
            {
                list.Insert(index, node);
            }
        }

        #endregion Printing

        #endregion Methods

        #region Utilities

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Only managed disposal releases the designer container; the base class disposal runs
            // afterwards in both cases.
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Text = "CourierDNPDocument";
        }

        #endregion Utilities
    }
}
