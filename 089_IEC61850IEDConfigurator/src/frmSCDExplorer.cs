/*
 * Shows a list of IEDs in a list view grouped by subnetwork, lets the user pick one, and hands the
 * picked names back through Items and SelectedItems once the dialog closes with OK. Constructors
 * store the IED list or lists and set which side panels are visible, but none of them loads the
 * list view. The caller must call PerformPreProcessing, which runs ProcessIEDs to fill it.
 * ProcessIEDs chooses the full or the matching list from the filter radio buttons, and switching
 * the radio buttons runs it again. Selection changes fill the details panel and enable OK.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using SCLLib;
using static FPNLib.cFPNEngine;

namespace IEC61850_IED_Configurator
{
	public partial class frmSCDExplorer
	{
		/// <summary>
		/// The full list. matchingIEDsList is set only by the constructor that takes a filter flag
		/// and stays null in every other constructor.
		/// </summary>
		private List<cIEDData> IEDsList;
		private List<cIEDData> matchingIEDsList;
		private string baseIEDName;
		/// <summary>
		/// Only the filtering constructor sets this to true. When it is false, ProcessIEDs always
		/// shows IEDsList, so a null matchingIEDsList is never read.
		/// </summary>
		private bool filterSupported;
		private string schemaVersion = string.Empty;

		#region " Constructors "

		public frmSCDExplorer()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();

			// Gives each control the name of its wrapping property instead of the designer's
			// underscore name. The same block is repeated at the end of every constructor.
			_mnuView_View_Icons.Name = "mnuView_View_Icons";
			_mnuView_View_Tiles.Name = "mnuView_View_Tiles";
			_mnuView_View_List.Name = "mnuView_View_List";
			_mnuView_View_Details.Name = "mnuView_View_Details";
			_mnuView_ShowInGroups.Name = "mnuView_ShowInGroups";

			_lstExplorer.Name = "lstExplorer";

			_btnOk.Name = "btnOk";
			_btnCancel.Name = "btnCancel";
		}

		public frmSCDExplorer(string baseIEDName, List<cIEDData> IEDslist, List<cIEDData> matchingIEDslist, bool isFilterEnabled, string schemaVersion)
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();

			IEDsList = IEDslist;
			matchingIEDsList = matchingIEDslist;
			this.schemaVersion = schemaVersion;
			this.MultiSelect = false;

			GCollapsableGroupBoxIEDDetails.Visible = false;

			this.baseIEDName = baseIEDName;
			this.lblVirtualIED.Text = baseIEDName;

			filterSupported = true;

			this.lblSchema.Text = this.schemaVersion;

			// The radio button is forced to "all" before CheckedChanged is subscribed below, so
			// this change does not trigger a reload.
			if (!isFilterEnabled)
			{
				this.rbtAllDevices.Checked = true;
				this.rbtAllDevices.Enabled = false;
				this.rbtMatchingDevices.Enabled = false;
			}

			rbtMatchingDevices.CheckedChanged += rbtMatchingDevices_CheckedChanged;

			_mnuView_View_Icons.Name = "mnuView_View_Icons";
			_mnuView_View_Tiles.Name = "mnuView_View_Tiles";
			_mnuView_View_List.Name = "mnuView_View_List";
			_mnuView_View_Details.Name = "mnuView_View_Details";
			_mnuView_ShowInGroups.Name = "mnuView_ShowInGroups";

			_lstExplorer.Name = "lstExplorer";

			_btnOk.Name = "btnOk";
			_btnCancel.Name = "btnCancel";

		}

		/// <summary>
		/// Each identification is copied into a new cIEDData so the list view code works on one
		/// type. MelrovexIED maps to IsSEIED.
		/// </summary>
		public frmSCDExplorer(cIEDIdentification[] IEDslist, string schemaVersion)
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();

			// With the filter panel hidden and filterSupported left false, only this copied list
			// is ever displayed.
			List<cIEDData> tempList = new List<cIEDData>();
			foreach (cIEDIdentification iedData in IEDslist)
			{
				cIEDData tempIEDData = new cIEDData()
				{
					Name = iedData.IEDName,
					ConfigRev = iedData.ConfigRev,
					Type = iedData.IEDType,
					IsSEIED = iedData.MelrovexIED,
					APName = iedData.APName,
					SubnetworkName = iedData.SubNetworkName
				};
				tempList.Add(tempIEDData);
			}
			IEDsList = tempList;
			this.schemaVersion = schemaVersion;
			this.MultiSelect = false;

			GCollapsableGroupBoxFilter.Visible = false;
			GCollapsableGroupBoxIEDDetails.Visible = false;

			this.lblSchema.Text = this.schemaVersion;

			rbtMatchingDevices.CheckedChanged += rbtMatchingDevices_CheckedChanged;

			_mnuView_View_Icons.Name = "mnuView_View_Icons";
			_mnuView_View_Tiles.Name = "mnuView_View_Tiles";
			_mnuView_View_List.Name = "mnuView_View_List";
			_mnuView_View_Details.Name = "mnuView_View_Details";
			_mnuView_ShowInGroups.Name = "mnuView_ShowInGroups";

			_lstExplorer.Name = "lstExplorer";

			_btnOk.Name = "btnOk";
			_btnCancel.Name = "btnCancel";

		}
		public frmSCDExplorer(List<cIEDData> IEDslist, string schemaVersion)
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();

			IEDsList = IEDslist;
			this.schemaVersion = schemaVersion;
			this.MultiSelect = false;

			GCollapsableGroupBoxFilter.Visible = false;
			GCollapsableGroupBoxIEDDetails.Visible = false;

			this.lblSchema.Text = this.schemaVersion;

			rbtMatchingDevices.CheckedChanged += rbtMatchingDevices_CheckedChanged;

			_mnuView_View_Icons.Name = "mnuView_View_Icons";
			_mnuView_View_Tiles.Name = "mnuView_View_Tiles";
			_mnuView_View_List.Name = "mnuView_View_List";
			_mnuView_View_Details.Name = "mnuView_View_Details";
			_mnuView_ShowInGroups.Name = "mnuView_ShowInGroups";

			_lstExplorer.Name = "lstExplorer";

			_btnOk.Name = "btnOk";
			_btnCancel.Name = "btnCancel";

		}

		#endregion

		#region " Accessors "
		/// <summary>
		/// Returns the text, that is the IED name, of every list item. It returns null rather than
		/// an empty array when the list is empty, so callers must check for null.
		/// </summary>
		public string[] Items
		{
			get
			{
				if (lstExplorer != null && lstExplorer.Items != null && lstExplorer.Items.Count > 0)
				{
					List<string> returnVal = new List<string>();
					foreach (ListViewItem item in lstExplorer.Items)
					{
						returnVal.Add(item.Text);
					}
					return returnVal.ToArray();
				}
				else
				{
					return null;
				}
			}

		}

		/// <summary>
		/// Same null rule as Items. Because MultiSelect is set to false in the parameter
		/// constructors, this normally holds at most one name.
		/// </summary>
		public string[] SelectedItems
		{
			get
			{
				if (lstExplorer != null && lstExplorer.SelectedItems != null && lstExplorer.SelectedItems.Count > 0)
				{
					List<string> returnVal = new List<string>();
					foreach (ListViewItem item in lstExplorer.SelectedItems)
					{
						returnVal.Add(item.Text);
					}
					return returnVal.ToArray();
				}
				else
				{
					return null;
				}
			}
		}

		public bool MultiSelect
		{
			get
			{
				return lstExplorer.MultiSelect;
			}
			set
			{
				lstExplorer.MultiSelect = value;
			}
		}

		#endregion

		#region " Public Methods "

		/// <summary>
		/// The total label counts the full IEDsList, not the rows shown. For example, 5 IEDs with 2
		/// matching and the matching filter on give 2 rows but "5". It returns false only when
		/// ProcessIEDs caught an exception.
		/// </summary>
		public bool PerformPreProcessing()
		{
			bool ret = ProcessIEDs();

			int iedCount = 0;
			if (IEDsList != null)
				iedCount = IEDsList.Count;
			lblTotalIED.Text = iedCount.ToString();

			return (ret);
		}

		#endregion

		#region " Helpers "

		#region " Control Handlers "

		private void OK_Button_Click(object sender, EventArgs e)
		{
			DialogResult = DialogResult.OK;
		}

		private void Cancel_Button_Click(object sender, EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}

		#endregion

		#region " Private methods "

		private bool ProcessIEDs()
		{
			try
			{
				// With the filter supported and "matching" checked, the matching list is shown. In
				// every other case the full list is shown.
				if (!filterSupported || (filterSupported && rbtAllDevices.Checked))
				{
					ReloadListViewData(IEDsList);
				}
				else
				{
					ReloadListViewData(matchingIEDsList);
				}

				// The list and the "no compatible IEDs" panel both fill Panel2, so exactly one of
				// them is made visible.
				if (lstExplorer.Items.Count == 0)
				{
					lstExplorer.Visible = false;
					pnlNoMatchingIEDs.Visible = true;
				}
				else
				{
					lstExplorer.Visible = true;
					pnlNoMatchingIEDs.Visible = false;
				}
			}
			catch (Exception ex)
			{
				// An error is reported to the user and false is returned. The list may be left
				// partly filled.
				cApplicationMessageBox.Show(ex.Message + "\r\n" + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return (false);
			}

			return (true);
		}

		/// <summary>
		/// Clearing both items and groups first makes each reload a full rebuild. A null list
		/// leaves the view empty, which ProcessIEDs then shows as "no compatible IEDs".
		/// </summary>
		private void ReloadListViewData(List<cIEDData> IEDsList)
		{
			lstExplorer.Items.Clear();
			lstExplorer.Groups.Clear();
			if (IEDsList == null)
			{
				return;
			}

			foreach (cIEDData iedData in IEDsList)
			{
				// The string indexer returns null for an unknown group key, so each subnetwork
				// gets one group, created when it is first seen. The group is created before the
				// name check, so an IED with no name can leave an empty group.
				ListViewGroup lvg = lstExplorer.Groups[iedData.SubnetworkName];
				if (lvg == null)
				{
					lvg = lstExplorer.Groups.Add(iedData.SubnetworkName, My.Resources.VALUE_SUBNETWORK + ": " + iedData.SubnetworkName);
				}
				string imgKey = "relay";
				lstExplorer.ShowItemToolTips = true;

				if(!string.IsNullOrEmpty(iedData.Name))
				{
					// The item key joins subnetwork, IED name and AP name, for example
					// "SN1:IED1:AP1". The shown text is the name only.
					ListViewItem lvi1 = lstExplorer.Items.Add(iedData.SubnetworkName + ":" + iedData.Name + ":" + iedData.APName, iedData.Name, imgKey);
					lvi1.ToolTipText = iedData.APName;
					lvi1.SubItems.Add(iedData.SubnetworkName);
					// The list has only three columns, so in Details view Type appears under
					// Description and ConfigRev is not shown.
					lvi1.SubItems.Add(iedData.Type);
					lvi1.SubItems.Add(iedData.ConfigRev);
					lvg.Items.Add(lvi1);
					// The selection handler reads ConfigRev and Type back from this clone.
					lvi1.Tag = iedData.Clone();
				}
			}
		}

		/// <summary>
		/// Clears the check mark on every View entry and on any sub-entries, so the click handlers
		/// below can then check just one.
		/// </summary>
		private void TurnOffAllViewCheckMarks()
		{
			foreach (ToolStripMenuItem mnu in mnuView_View.DropDownItems)
			{
				mnu.Checked = false;
				if (mnu.DropDownItems.Count > 0)
				{
					foreach (System.Object obj in mnu.DropDownItems)
					{
						((ToolStripMenuItem)obj).Checked = false;
					}
				}
			}
		}

		#endregion

		#endregion

		#region " Events Handlers "

		private void mnuView_View_Tiles_Click(object sender, EventArgs e)
		{
			TurnOffAllViewCheckMarks();
			lstExplorer.View = View.Tile;
			mnuView_View_Tiles.Checked = true;
		}

		private void mnuView_View_List_Click(object sender, EventArgs e)
		{
			TurnOffAllViewCheckMarks();
			lstExplorer.View = View.List;
			mnuView_View_List.Checked = true;
		}

		private void mnuView_View_Details_Click(object sender, EventArgs e)
		{
			TurnOffAllViewCheckMarks();
			lstExplorer.View = View.Details;
			mnuView_View_Details.Checked = true;
		}

		private void mnuView_View_Icons_Click(object sender, EventArgs e)
		{
			TurnOffAllViewCheckMarks();
			lstExplorer.View = View.LargeIcon;
			mnuView_View_Icons.Checked = true;
		}

		/// <summary>
		/// No selection hides the details and disables OK. One selected item fills the details from
		/// its Tag. Several selected items hide the details but keep OK enabled.
		/// </summary>
		private void lstExplorer_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
		{
			if (lstExplorer.SelectedItems.Count == 0)
			{
				GCollapsableGroupBoxIEDDetails.Visible = false;
				this.btnOk.Enabled = false;
				return;
			}
			if (lstExplorer.SelectedItems.Count == 1)
			{
				GCollapsableGroupBoxIEDDetails.Visible = true;
				lblIEDName.Text = lstExplorer.SelectedItems[0].Text;
				cIEDData ied = (cIEDData)(lstExplorer.SelectedItems[0].Tag);
				lblConfigRev.Text = ied.ConfigRev;
				lblType.Text = ied.Type;
			}
			else
			{
				GCollapsableGroupBoxIEDDetails.Visible = false;
			}
			this.btnOk.Enabled = true;
		}

		private void mnuView_ShowInGroups_Click(object sender, EventArgs e)
		{
			// With CheckOnClick set, Checked has already been toggled when Click fires, so the
			// groups follow the new state.
			lstExplorer.ShowGroups = mnuView_ShowInGroups.Checked;
		}

		/// <summary>
		/// CheckedChanged fires on both check and uncheck, so switching either radio button reloads
		/// the list. The reload drops the selection, so the details panel is hidden first.
		/// </summary>
		private void rbtMatchingDevices_CheckedChanged(object sender, EventArgs e)
		{
			GCollapsableGroupBoxIEDDetails.Visible = false;
			this.ProcessIEDs();
		}

		private void lstExplorer_KeyDown(object sender, KeyEventArgs e)
		{
			// Ctrl+A marks every item selected. Each change raises ItemSelectionChanged.
			if (e.KeyCode == Keys.A && e.Control)
			{
				foreach (System.Object o in lstExplorer.Items)
				{
					((ListViewItem)o).Selected = true;
				}
			}
		}


		private void _lstExplorer_DoubleClick(object sender, EventArgs e)
		{
			// A double-click accepts the dialog only when exactly one item is selected.
			if (_lstExplorer.SelectedItems.Count != 1)
				return;
			DialogResult = System.Windows.Forms.DialogResult.OK;
		}
		#endregion
	}
}
