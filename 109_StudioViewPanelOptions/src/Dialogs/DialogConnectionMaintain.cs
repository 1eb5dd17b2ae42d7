/*
 * Lets the user choose, for each connection parameter in TO_SHOW, whether it is hidden, shown or
 * fixed in three contexts (Create, Edit, QConnect). Each choice is stored as bit flags in the
 * Type* integers of a ConnectionParameters. The constructor reads those integers through
 * GetParameterType, GetParameters turns each one into a list row with three hide/show/fix cells,
 * and PopulateList adds the rows in TO_SHOW order. Clicking a cell records its row and column in
 * mCoeff and opens the shared combo box over it. Choosing an entry runs SelectedValueChanged,
 * which clears that column's two bits, sets the chosen one and writes the integer back through
 * SetParameterType, and callers read the result from Connection.
 */
using System;
using System.Windows.Forms;
using Melrovex.Globalization;
using System.Collections.Generic;
using Studio.Data.Facade.Connection;
using Studio.View.Controls;
using Studio.View.Library.Classes;

namespace Studio.View.Panel.Options.Dialogs
{
    public partial class DialogConnectionMaintain : Form
    {

        #region Private fields

        /// <summary>
        /// Parameter set whose Type* flag integers are read to fill the list and written on every
        /// combo selection.
        /// </summary>
        private ConnectionParameters mConn;

        /// <summary>
        /// Editor for each list column, indexed by subitem number and handed to StartEditing; a
        /// null entry means that column gets no editor.
        /// </summary>
        private Control[] mEditors;
        /// <summary>
        /// Row index and zero-based flag column of the last clicked cell, set by SubItemClicked and
        /// read by SelectedValueChanged.
        /// </summary>
        private int[] mCoeff;

        #endregion

        #region Static fields

        /// <summary>
        /// Parameters listed in the dialog, in row order. SelectedValueChanged maps a list row
        /// index straight back into this array, so rows must follow this order and this array only.
        /// </summary>
        private static ParameterTypeEnum[] TO_SHOW = new ParameterTypeEnum[] {
            ParameterTypeEnum.Password,
            ParameterTypeEnum.DeviceAddress,
            ParameterTypeEnum.ComPort,
            ParameterTypeEnum.BaudRate,
            ParameterTypeEnum.Framing,
            ParameterTypeEnum.Parity,
            ParameterTypeEnum.DataBits,
            ParameterTypeEnum.StopBits,
            ParameterTypeEnum.ActiveRTS,
            ParameterTypeEnum.ActiveRTSOnSend,
            ParameterTypeEnum.ActiveDTR,
            ParameterTypeEnum.BusyHoldOff,
            ParameterTypeEnum.BusyCount,
            ParameterTypeEnum.ResetResponse,
            ParameterTypeEnum.ResponseTime,
            ParameterTypeEnum.TryCount,
            ParameterTypeEnum.TransmitDelayTime,
            ParameterTypeEnum.GlobalTransmitTime,
            ParameterTypeEnum.BayAddres,
            ParameterTypeEnum.DeviceAttachedToBay,
            ParameterTypeEnum.IPAddress,
            ParameterTypeEnum.UseFixedIncomingTCPPort,
            ParameterTypeEnum.FixedIncomingPort
        };
        #endregion

        #region Construct/destruct

        /// <summary>
        /// The call order matters: controls are created, texts localized, the parameter set stored,
        /// and only then are columns and rows built from it.
        /// </summary>
        public DialogConnectionMaintain(ConnectionParameters conn)
        {
            InitializeComponent();

            UpdateStrings();

            // Must be set before GetParameters runs, because GetParameterType reads every flag
            // value from mConn.
            mConn = conn;
            // Columns and the combo box are set up before any row is added.
            PrepareList();

            PopulateList(GetParameters());
        }

        #endregion

        #region Class events

        /// <summary>Handles OK button click.</summary>
        /// <param name="sender">An Object that contains the event data.</param>
        /// <param name="e">An EventArgs that contains the event data.</param>
        private void OnCloseClick(object sender, EventArgs e)
        {
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Returns the flag integer stored in mConn for param; an enum value without a case yields
        /// 0.
        /// </summary>
        private int GetParameterType(ParameterTypeEnum param)
        {
            int type = 0;
            switch (param)
            {
                case ParameterTypeEnum.ProtocolType: type = mConn.TypeProtocolType;
                    break;
                case ParameterTypeEnum.DeviceType: type = mConn.TypeDeviceType;
                    break;
                case ParameterTypeEnum.PortType: type = mConn.TypePortType;
                    break;
                case ParameterTypeEnum.Name: type = mConn.TypeName;
                    break;
                case ParameterTypeEnum.BuildIn: type = mConn.TypeBuildIn;
                    break;
                case ParameterTypeEnum.Password: type = mConn.TypePassword;
                    break;
                case ParameterTypeEnum.DeviceAddress: type = mConn.TypeDeviceAddress;
                    break;
                case ParameterTypeEnum.ComPort: type = mConn.TypeComPort;
                    break;
                case ParameterTypeEnum.BaudRate: type = mConn.TypeBaudRate;
                    break;
                case ParameterTypeEnum.Framing: type = mConn.TypeFraming;
                    break;
                case ParameterTypeEnum.Parity: type = mConn.TypeParity;
                    break;
                case ParameterTypeEnum.DataBits: type = mConn.TypeDataBits;
                    break;
                case ParameterTypeEnum.StopBits: type = mConn.TypeStopBits;
                    break;
                case ParameterTypeEnum.ActiveRTS:
                    type = mConn.TypeActiveRTS;
                    break;
                case ParameterTypeEnum.ActiveRTSOnSend:
                    type = mConn.TypeActiveRTSOnSend;
                    break;
                case ParameterTypeEnum.ActiveDTR: type = mConn.TypeActiveDTR;
                    break;
                case ParameterTypeEnum.BusyHoldOff: type = mConn.TypeBusyHoldOff;
                    break;
                case ParameterTypeEnum.BusyCount: type = mConn.TypeBusyCount;
                    break;
                case ParameterTypeEnum.ResetResponse:
                    type = mConn.TypeResetResponse;
                    break;
                case ParameterTypeEnum.ResponseTime: type = mConn.TypeResponseTime;
                    break;
                case ParameterTypeEnum.TryCount: type = mConn.TypeTryCount;
                    break;
                case ParameterTypeEnum.TransmitDelayTime: type = mConn.TypeTransmitDelayTime;
                    break;
                case ParameterTypeEnum.GlobalTransmitTime:
                    type = mConn.TypeGlobalTransmitTime;
                    break;
                case ParameterTypeEnum.BayAddres: type = mConn.TypeBayAddres;
                    break;
                case ParameterTypeEnum.DeviceAttachedToBay:
                    type = mConn.TypeDeviceAttachedToBay;
                    break;
                case ParameterTypeEnum.IPAddress: type = mConn.TypeIPAddress;
                    break;
                case ParameterTypeEnum.TelegramRecordingToFile:
                    type = mConn.TypeTelegramRecordingToFile;
                    break;
                case ParameterTypeEnum.FileName: type = mConn.TypeFileName;
                    break;
                case ParameterTypeEnum.ResetComunicationUnit:
                    type = mConn.TypeResetComunicationUnit;
                    break;
                case ParameterTypeEnum.UseFixedIncomingTCPPort:
                    type = mConn.TypeUseFixedIncomingTCPPort;
                    break;
                case ParameterTypeEnum.FixedIncomingPort:
                    type = mConn.TypeFixedIncomingPort;
                    break;
            }
            return type;
        }

        /// <summary>
        /// Counterpart of GetParameterType: stores type into the matching mConn property, and an
        /// enum value without a case changes nothing.
        /// </summary>
        private void SetParameterType(ParameterTypeEnum param, int type)
        {
            switch (param)
            {
                case ParameterTypeEnum.ProtocolType:
                    mConn.TypeProtocolType = type;
                    break;
                case ParameterTypeEnum.DeviceType:
                    mConn.TypeDeviceType = type;
                    break;
                case ParameterTypeEnum.PortType:
                    mConn.TypePortType = type;
                    break;
                case ParameterTypeEnum.Name:
                    mConn.TypeName = type;
                    break;
                case ParameterTypeEnum.BuildIn:
                    mConn.TypeBuildIn = type;
                    break;
                case ParameterTypeEnum.Password:
                    mConn.TypePassword = type;
                    break;
                case ParameterTypeEnum.DeviceAddress:
                    mConn.TypeDeviceAddress = type;
                    break;
                case ParameterTypeEnum.ComPort:
                    mConn.TypeComPort = type;
                    break;
                case ParameterTypeEnum.BaudRate:
                    mConn.TypeBaudRate = type;
                    break;
                case ParameterTypeEnum.Framing:
                    mConn.TypeFraming = type;
                    break;
                case ParameterTypeEnum.Parity:
                    mConn.TypeParity = type;
                    break;
                case ParameterTypeEnum.DataBits:
                    mConn.TypeDataBits = type;
                    break;
                case ParameterTypeEnum.StopBits:
                    mConn.TypeStopBits = type;
                    break;
                case ParameterTypeEnum.ActiveRTS:
                    mConn.TypeActiveRTS = type;
                    break;
                case ParameterTypeEnum.ActiveRTSOnSend:
                    mConn.TypeActiveRTSOnSend = type;
                    break;
                case ParameterTypeEnum.ActiveDTR:
                    mConn.TypeActiveDTR = type;
                    break;
                case ParameterTypeEnum.BusyHoldOff:
                    mConn.TypeBusyHoldOff = type;
                    break;
                case ParameterTypeEnum.BusyCount:
                    mConn.TypeBusyCount = type;
                    break;
                case ParameterTypeEnum.ResetResponse:
                    mConn.TypeResetResponse = type;
                    break;
                case ParameterTypeEnum.ResponseTime:
                    mConn.TypeResponseTime = type;
                    break;
                case ParameterTypeEnum.TryCount:
                    mConn.TypeTryCount = type;
                    break;
                case ParameterTypeEnum.TransmitDelayTime:
                    mConn.TypeTransmitDelayTime = type;
                    break;
                case ParameterTypeEnum.GlobalTransmitTime:
                    mConn.TypeGlobalTransmitTime = type;
                    break;
                case ParameterTypeEnum.BayAddres:
                    mConn.TypeBayAddres = type;
                    break;
                case ParameterTypeEnum.DeviceAttachedToBay:
                    mConn.TypeDeviceAttachedToBay = type;
                    break;
                case ParameterTypeEnum.IPAddress:
                    mConn.TypeIPAddress = type;
                    break;
                case ParameterTypeEnum.TelegramRecordingToFile:
                    mConn.TypeTelegramRecordingToFile = type;
                    break;
                case ParameterTypeEnum.FileName:
                    mConn.TypeFileName = type;
                    break;
                case ParameterTypeEnum.ResetComunicationUnit:
                    mConn.TypeResetComunicationUnit = type;
                    break;
                case ParameterTypeEnum.UseFixedIncomingTCPPort:
                    mConn.TypeUseFixedIncomingTCPPort = type;
                    break;
                case ParameterTypeEnum.FixedIncomingPort:
                    mConn.TypeFixedIncomingPort = type;
                    break;
            }
        }

        /// <summary>
        /// Builds one row per TO_SHOW entry: the enum name, then one hide/show/fix cell for each of
        /// the Create, Edit and QConnect columns.
        /// </summary>
        private ListViewItem[] GetParameters()
        {
            List<ListViewItem> list = new List<ListViewItem>();

            foreach (ParameterTypeEnum param in TO_SHOW)
            {
                // The row text is the enum member name itself, not a localized label.
                ListViewItem item = new ListViewItem(Enum.GetName(typeof (ParameterTypeEnum), param));

                int type = GetParameterType(param);

                // Create column uses masks 1 (show) and 2 (fix); fix is tested last, so it wins
                // when both tests pass, and hide remains when neither does.
                string subitem = "hide";
                if (ConnectionParameters.TestConnectionParameterType(type, 1))
                    subitem = "show";
                if (ConnectionParameters.TestConnectionParameterType(type, 2))
                    subitem = "fix";
                item.SubItems.Add(subitem);

                // Edit column uses masks 4 and 8, and the QConnect column below uses 16 and 32,
                // the same pairs SelectedValueChanged clears and sets.
                subitem = "hide";
                if (ConnectionParameters.TestConnectionParameterType(type, 4))
                    subitem = "show";
                if (ConnectionParameters.TestConnectionParameterType(type, 8))
                    subitem = "fix";
                item.SubItems.Add(subitem);

                subitem = "hide";
                if (ConnectionParameters.TestConnectionParameterType(type, 16))
                    subitem = "show";
                if (ConnectionParameters.TestConnectionParameterType(type, 32))
                    subitem = "fix";
                item.SubItems.Add(subitem);

                // Keeps the enum on the row, although SelectedValueChanged finds the parameter by
                // row index through TO_SHOW instead.
                item.Tag = param;

                list.Add(item);
            }

            return list.ToArray();
        }

        /// <summary>
        /// Fills the shared in-place editor with the three choices and hooks up the handler that
        /// writes the selection back.
        /// </summary>
        private void InitializeComboBox()
        {
            // Item values 0, 1 and 2 are what SelectedValueChanged switches on: 0 leaves both bits
            // of the column cleared, 1 sets the show bit and 2 sets the fix bit.
            ComboBoxItem<int> item0 = new ComboBoxItem<int>("hide", 0);
            ComboBoxItem<int> item1 = new ComboBoxItem<int>("show", 1);
            ComboBoxItem<int> item2 = new ComboBoxItem<int>("fix", 2);

            mComboBox.Items.Add(item0);
            mComboBox.Items.Add(item1);
            mComboBox.Items.Add(item2);

            mComboBox.FlatStyle = FlatStyle.Popup;

            // Subscribed once here; each selection change writes straight into mConn, with no
            // separate apply step on OK.
            mComboBox.SelectedIndexChanged += SelectedValueChanged;
        }

        private void PrepareList()
        {
            mParamsListView.Columns.Add("Parameter", 100);
            // A width of -2 sizes the column to its header text; PopulateList later resizes every
            // column to header size again.
            mParamsListView.Columns.Add("Create", -2);
            mParamsListView.Columns.Add("Edit", -2);
            mParamsListView.Columns.Add("QConnect", -2);
            
            InitializeComboBox();
            
            // Column 0 (Parameter) maps to null so the name is not editable, and columns 1 to 3
            // (Create, Edit, QConnect) all map to the same combo box.
            mEditors = new Control[] { null, mComboBox, mComboBox, mComboBox, mComboBox, null };

            mParamsListView.DoubleClickActivation = false;
        }

        private void PopulateList(ListViewItem[] array)
        {
            // BeginUpdate and EndUpdate keep the list from repainting while rows are added and
            // columns resized.
            mParamsListView.BeginUpdate();


            mParamsListView.Items.AddRange(array);

            foreach (ColumnHeader column in mParamsListView.Columns)
            {
                // Sizes every column, including the 100-pixel Parameter column, to its header
                // text.
                column.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
            }

            mParamsListView.EndUpdate();
        }

        /// <summary>
        /// Handles the SubItemClicked event of the mParamsListView control.
        /// </summary>
        /// <param name="sender">An Object that contains the event data.</param>
        /// <param name="e">An SubItemEventArgs that contains the event data.</param>
        private void SubItemClicked(object sender, SubItemEventArgs e)
        {
            // Converts the subitem to a flag-column index: subitem 1 (Create) becomes 0, 2 (Edit)
            // becomes 1 and 3 (QConnect) becomes 2, the values SelectedValueChanged switches on.
            mCoeff = new int[] {e.Item.Index, e.SubItem - 1};

            // Hands the clicked column's editor from mEditors to the list view, together with the
            // row and subitem to edit.
            mParamsListView.StartEditing(mEditors[e.SubItem], e.Item, e.SubItem);
        }

        #endregion

        #region Control events

        /// <summary>
        /// Runs on each combo selection and turns the chosen hide/show/fix value into the flag bits
        /// of the clicked cell's column.
        /// </summary>
        private void SelectedValueChanged(object sender, EventArgs e)
        {
            // Ends in-place editing before the flags are recomputed.
            mParamsListView.EndEditing(true);

            ComboBoxItem<int> cbItem = ((ComboBox) sender).SelectedItem as ComboBoxItem<int>;
            if (cbItem == null)
                return;

            // The row index equals the TO_SHOW index because GetParameters builds rows in TO_SHOW
            // order and PopulateList adds them unchanged.
            ParameterTypeEnum type = TO_SHOW[mCoeff[0]];
            int value = GetParameterType(type);
            int bsCreate = 0;
            int bsEdit = 0;
            // Picks the column's bit pair: bsCreate holds its show bit and bsEdit its fix bit. A
            // column index outside 0 to 2 leaves both at 0, so the value is written back
            // unchanged.
            switch (mCoeff[1])
            {
                case 0:
                    bsCreate = 1;
                    bsEdit = 2;
                    break;
                case 1:
                    bsCreate = 4;
                    bsEdit = 8;
                    break;
                case 2:
                    bsCreate = 16;
                    bsEdit = 32;
                    break;
            }
            // Clearing both bits first keeps the three choices exclusive within one column.
            // Example: Edit column, value 7, choose fix: 7 & ~4 & ~8 = 3, then 3 | 8 = 11;
            // choosing hide would leave 3.
            value &= ~bsCreate;
            value &= ~bsEdit;

            // Item 0 (hide) matches no case, so the column keeps both bits cleared.
            switch (cbItem.Item)
            {
                case 1:
                    value |= bsCreate;
                    break;
                case 2:
                    value |= bsEdit;
                    break;
            }

            // Writes the combined integer back, leaving the other two columns' bits as they were.
            SetParameterType(type, value);
        }

        #endregion

        /// <summary>Gets the ConnectionParameters instance.</summary>
        public ConnectionParameters Connection
        {
            // Returns mConn, into which every selection has been written through SetParameterType.
            get { return mConn; }
        }

        #region Private methods

        /// <summary>Update multilingual strings.</summary>
        private void UpdateStrings()
        {
            // Replaces the designer's fixed English texts with localized strings looked up by key;
            // it runs after InitializeComponent, so the controls already exist.
            mInfoLabel.Text = LanguageResources.GetString("HereYouCanMaintainDefaultParametersOfConnections");
            mCloseBtn.Text = LanguageResources.GetString("OK");

            Text = LanguageResources.GetString("DefaultConnectionMaintain");
        }

        #endregion
    }
}
