/*
 * Lets the user pick a virtual IED from an SCD/SSD file and a physical IED file, then opens an
 * frmFpnView child window in map or compare mode, or expands the dialog to show a compatibility
 * report. The browse handlers store the chosen paths in private fields (mSCDFilename,
 * mBrowseICDPath, mPhysIEDType) and copy them into public fields that the caller reads after the
 * dialog closes. OK runs its steps in a fixed order: an optional temp copy of the SCD with
 * LLN0/LPHD added, optional data-type-template validation, optional schema validation, and then
 * either the report or the map view. Any path that sets DialogResult to Retry is caught by the
 * closing handler, which keeps the dialog open. The compatibility checkbox controls whether OK
 * closes the dialog or expands it in place.
 */
using IEC61850_IED_Configurator;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using CommonsLib;
using FPNLib;
using SCLLib;
using FPNDataTypes;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using static FPNLib.cFPNEngine;

namespace FPN_Editor
{
	public partial class frmFpnIedSel : Form
	{
		/// <summary>
		/// Path of the SCD handed to every frmFpnView. OkBtn_Click repoints it at a temporary copy
		/// when the AddMissingLLN0LPHD setting is on.
		/// </summary>
		private string mSCDFilename;
		/// <summary>
		/// Set by OpenSubstationConfigFile to the first IED picked in frmSCDExplorer, or to empty
		/// when none was picked. BrowseSCDBtn_Click then selects it in the combo box.
		/// </summary>
		private string mSelVirtIEDName;
		/// <summary>
		/// The file being processed right now. It is the SCD chosen in BrowseSCDBtn_Click (possibly
		/// replaced by a converted path) or the ICD chosen in BrowseICDBtn_Click, and it is empty
		/// after a cancelled ICD browse.
		/// </summary>
		private string mFilename;
		/// <summary>
		/// Physical IED path from the constructor. VirtIEDComboBox_SelectedIndexChanged copies it
		/// out through PhysIEDFilename when mOpenFlag is set.
		/// </summary>
		private string mPhysIEDFilename;
		/// <summary>
		/// Type string from the constructor or from frmNewMCL.Template_Type. It is passed to every
		/// frmFpnView that this form builds.
		/// </summary>
		private string mPhysIEDType;
		/// <summary>
		/// The view built by InitializeFPNView, CompareBtn_Click or LoadCompatabilityReport. Its
		/// ErrorMessage decides whether Map and Compare are enabled. MapBtn_Click and
		/// CancelBtn_Click set it to null, so the next action builds a fresh view.
		/// </summary>
		private frmFpnView mFPNView;
		/// <summary>
		/// Physical path given at construction. BrowseICDBtn_Click compares mBrowseICDPath against
		/// it to decide whether OK should be enabled.
		/// </summary>
		private string mInitFile = string.Empty;
		/// <summary>
		/// Full path of the physical IED file. While it is empty, InitializeFPNView,
		/// CompareBtn_Click and LoadCompatabilityReport all return without doing anything.
		/// </summary>
		private string mBrowseICDPath = string.Empty;
		
		/// <summary>
		/// Placeholder panel that LoadCompatabilityReport shows in place of grdIncompatibleClasses
		/// when the report lists no incompatible classes.
		/// </summary>
		Panel mPnlIncompatibleLnClasses = new Panel();
		Label mlblIncompatibleLnClasses = new Label() { Text = My.Resources.Required_number_of_LN_instances_exist_for_all_LN_Casses, Font = new Font("Microsoft Sans Serif", 12), Width = 10, TextAlign = ContentAlignment.TopCenter };
		/// <summary>
		/// Placeholder panel that LoadCompatabilityReport shows in place of lstUnsupportedLnClasses
		/// when the report lists no unsupported classes.
		/// </summary>
		Panel mPnlUnsupportedLnClasses = new Panel();
		Label mlblUnsupportedLnClasses = new Label() { Text = My.Resources.All_LN_Classes_are_supported, Font = new Font("Microsoft Sans Serif", 12), Width = 10, TextAlign = ContentAlignment.MiddleCenter };

		/// <summary>
		/// When true, the map and compare views are built but not shown. The caller then works from
		/// the public fields instead.
		/// </summary>
		private bool mOpenFlag;

		/// <summary>
		/// Virtual IED name given at construction. Selecting a different name enables OK, and
		/// BrowseICDBtn_Click publishes this value through IEDName.
		/// </summary>
		private string mIEDName;

		// To determin whether it is the first time to load the file or not
		private int mCount;

		/// <summary>
		/// Results read by the caller after the dialog closes. OkBtn_Click overwrites IEDName with
		/// the current combo selection.
		/// </summary>
		public string IEDName = string.Empty;
		public string SCDFilename = string.Empty;
		public string PhysIEDFilename = string.Empty;
		public string PhysIEDType = string.Empty;
		/// <summary>
		/// Only CompareBtn_Click sets this, to Compare.
		/// </summary>
		public FpnViewModeEnum FPNViewMode;

		/// <summary>
		/// Builds the designer layout. The parameterised constructor chains to this one before it
		/// fills the controls.
		/// </summary>
		public frmFpnIedSel()
		{
			FormClosing += FpnIedSelDlg_FormClosing;
			Load += FpnIedSelDlg_Load;
			FormClosed += FpnIedSelDlg_FormClosed;

			// Rebuilds the placeholder labels with their resource texts. They are only shown when
			// a report list is empty.
			mlblIncompatibleLnClasses = new Label() { Text = My.Resources.Required_number_of_LN_instances_exist_for_all_LN_Casses, Font = new Font("Microsoft Sans Serif", 12), Width = 10, TextAlign = ContentAlignment.TopCenter };
			mlblUnsupportedLnClasses = new Label() { Text = My.Resources.All_LN_Classes_are_supported, Font = new Font("Microsoft Sans Serif", 12), Width = 10, TextAlign = ContentAlignment.MiddleCenter };

			// InitializeComponent must run first, because it creates the controls that the
			// following lines rename.
			InitializeComponent();

			// Replaces the underscore-prefixed names that InitializeComponent assigned with names
			// that lack the underscore.
			MapBtn.Name = "MapBtn";
			VirtIEDComboBox.Name = "VirtIEDComboBox";
			BrowseSCDBtn.Name = "BrowseSCDBtn";
			txtBrowseICD.Name = "txtBrowseICD";
			BrowseICDBtn.Name = "BrowseICDBtn";
			CompareBtn.Name = "CompareBtn";
			CancelBtn1.Name = "CancelBtn1";
			BoxCompactivityChckbx.Name = "BoxCompactivityChckbx";
			CancelBtn.Name = "CancelBtn";
			OkBtn.Name = "OkBtn";
		}

		/// <summary>
		/// initializes the FPNView filepath, virtemplate filepath, iedname
		/// and physdevicename, iades.
		/// </summary>
		/// <remarks></remarks>
		
		private void InitializeFPNView()
		{
			// Leaves mFPNView untouched when there is no virtual IED or no physical file.
			// OkBtn_Click then stops if mFPNView is still null.
			if (VirtIEDComboBox.Items.Count == 0 || string.IsNullOrEmpty(mBrowseICDPath))
				return;

			// Sets OK before the view is built. Error paths later replace it with Retry so that
			// FpnIedSelDlg_FormClosing cancels the close.
			DialogResult = DialogResult.OK;

			// The wait cursor stays on when this method returns; LoadMap's finally block or
			// OkBtn_Click's error branch resets it.
			Cursor = Cursors.WaitCursor;

			// The status bar update only happens when this form has an MDI parent.
			IMainForm mdiMainForm = (IMainForm)MdiParent;
			if (mdiMainForm != null)
				mdiMainForm.UpdatePrimaryStatus(My.Resources.LoadingMappingView);

			// Builds the view from the physical file, the SCD, the selected virtual IED name and
			// the physical type. Callers check its ErrorMessage afterwards rather than relying on
			// an exception.
			mFPNView = new frmFpnView(mBrowseICDPath, mSCDFilename, VirtIEDComboBox.SelectedItem.ToString(), mPhysIEDType);
		}

		/// <summary>
		/// Every operation on the physicaldevice, virtualdevice
		/// instances will occur in the FPNView class
		/// Creating frmFPN Mdi Child  because need every device instance of ied,i.e
		/// need to show fpnView to view the ied exists in physdevice and physical 
		/// device both have same instances and find the unmapped instances </summary>
		/// <remarks></remarks>

		private void LoadMap()
		{

			// Requires mFPNView to be non-null. OkBtn_Click calls this only after
			// InitializeFPNView, and MapBtn_Click relies on an earlier report or OK having built
			// the view.
			try
			{

				Cursor = Cursors.WaitCursor;

				// A construction error shows a message and sets Retry, so the dialog stays open
				// for a different selection.
				if (!string.IsNullOrEmpty(mFPNView.ErrorMessage))
				{
					cApplicationMessageBox.Show(mFPNView.ErrorMessage + @"
" + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);
					this.DialogResult = DialogResult.Retry;
					return;
				}
				// LoadMapView must run before Show so the window opens already populated. Missing
				// mandatory DOs are reported only once the view is visible.
				mFPNView.LoadMapView();
				mFPNView.Text = My.Resources.NewFPNProject;
				// Using the dialog's Owner as the MDI parent places the view in the main window
				// rather than inside this dialog.
				mFPNView.MdiParent = this.Owner;
				mFPNView.Dock = DockStyle.Fill;
				mFPNView.Show();
				mFPNView.ReportMissingMandatoryDO();
			}
			catch (Exception ex)
			{
				cApplicationMessageBox.Show(ex.Message + @"
" + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			finally
			{
				// Ensure that this message will be reset even ...
				IMainForm mdiMainForm = (IMainForm)MdiParent;
				// Runs after success, failure or an early return, so the status text and cursor
				// are never left in the loading state.
				if (mdiMainForm != null)
					mdiMainForm.ResetStatus();

				Cursor = Cursors.Default;
			}
		}

		/// <summary>
		/// Triggers the fpn Map page
		/// instances will occur into the FPNView class</summary>
		/// <remarks></remarks>

		private void MapBtn_Click(object sender, EventArgs e)
		{
			// MapBtn carries DialogResult OK, so the dialog closes after this click unless LoadMap
			// set Retry. Clearing mFPNView ensures the next map or compare action builds a fresh
			// view.
			if (!mOpenFlag)
				LoadMap();
			mFPNView = null;
		}

		/// <summary>
		/// Triggered on compare button click
		/// Doesn't lauch the existing editor fpn view page rather created 
		/// new one to view both instance of mapping and unmapping instance
		/// of physical and the virtual devices </summary>
		/// <remarks></remarks>

		private void CompareBtn_Click(object sender, EventArgs e)
		{
			try
			{
				// Uses the same guard as InitializeFPNView: both a virtual IED list and a physical
				// file are required.
				if (VirtIEDComboBox.Items.Count == 0 || string.IsNullOrEmpty(mBrowseICDPath))
					return;

				// OK together with the Compare mode tells the caller which kind of view was
				// produced.
				DialogResult = DialogResult.OK;
				FPNViewMode = FpnViewModeEnum.Compare;

				Cursor = Cursors.WaitCursor;

				Cursor = Cursors.WaitCursor;

				IMainForm mdiMainForm = (IMainForm)MdiParent;
				if (mdiMainForm != null)
					mdiMainForm.UpdatePrimaryStatus(My.Resources.LoadingComparisionInformation);

				// Reuses a view already built for the report; otherwise it creates one with the
				// same arguments as InitializeFPNView.
				if (mFPNView == null)
				{
					mFPNView = new frmFpnView(mBrowseICDPath, mSCDFilename, VirtIEDComboBox.SelectedItem.ToString(), mPhysIEDType);
				}

				if (!string.IsNullOrEmpty(mFPNView.ErrorMessage))
				{
					cApplicationMessageBox.Show(mFPNView.ErrorMessage + @"
" + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
				else
				{
					// With mOpenFlag set, the compare view is built and checked but not shown.
					if (!mOpenFlag)
					{
						mFPNView.Text = My.Resources.NewFPNProject;
						mFPNView.MdiParent = this.Owner;
						mFPNView.Dock = DockStyle.Fill;
						// Loads the comparison data before Show, matching the order that LoadMap
						// uses for the map view.
						mFPNView.LoadCompareView();
						mFPNView.Show();

					}
				}
			}
			catch (Exception ex)
			{
				cApplicationMessageBox.Show(ex.Message + @"
" + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			finally
			{
				// Always restores the cursor and the main window's status text, even after an
				// exception.
				Cursor = Cursors.Default;
				// Ensure that this message will be reset even ...
				IMainForm mdiMainForm = (IMainForm)MdiParent;
				if (mdiMainForm != null)
					mdiMainForm.ResetStatus();

				Cursor = Cursors.Default;
			}
		}

		/// <summary>
		/// changeIEDOption chooses which side the user may change. VirtualIED enables the combo box
		/// and SCD browse and locks ICD browse; any other value does the reverse.
		/// </summary>
		public frmFpnIedSel(string physIEDPath, string scdPath, string iedName, string[] iedNames, string ICDFileType, bool openFlag, ChangeIEDModeEnum changeIEDOption) : this()
		{
			this.mOpenFlag = openFlag;
			if (changeIEDOption == ChangeIEDModeEnum.VirtualIED)
			{
				VirtIEDComboBox.Enabled = true;
				BrowseSCDBtn.Enabled = true;
				BrowseICDBtn.Enabled = false;
			}
			else
			{
				VirtIEDComboBox.Enabled = false;
				BrowseSCDBtn.Enabled = false;
				BrowseICDBtn.Enabled = true;
			}

			// Copies the IED names in order. An empty array leaves the combo box empty, which
			// keeps OK, map and compare from proceeding.
			for (int i = 0; i <= iedNames.Count() - 1; i++)
			{
				VirtIEDComboBox.Items.Add(iedNames[i]);
			}

			mIEDName = iedName;
			// This selection raises VirtIEDComboBox_SelectedIndexChanged while mBrowseICDPath is
			// still empty.
			VirtIEDComboBox.SelectedItem = iedName;
			mBrowseICDPath = physIEDPath;
			// Records the starting physical file so that BrowseICDBtn_Click can tell whether the
			// user actually picked a different one.
			if (!string.IsNullOrEmpty(mBrowseICDPath))
			{
				mInitFile = mBrowseICDPath;
				// Only the file name is displayed. Setting Text raises txtBrowseICD_TextChanged.
				txtBrowseICD.Text = Path.GetFileName(mBrowseICDPath);
			}
			else
				mInitFile = string.Empty;

			mPhysIEDFilename = physIEDPath;
			mSCDFilename = scdPath;
			mPhysIEDType = ICDFileType;
		}

		/// <summary>
		/// Triggered when onchange of the select scdfile browse button
		/// Validates whether it is a valid scl file for that the schema
		/// should satisfy th criteria given by iec61850-6 standards document </summary>
		/// <remarks></remarks>

		private void BrowseSCDBtn_Click(object sender, EventArgs e)
		{
			// Flow: pick a file, check that its type is supported, let frmSCDExplorer choose the
			// virtual IEDs, and commit the SCD path only when that dialog returns OK.
			OpenFileDialog o = new OpenFileDialog();

			// Both results start as None so the finally block can tell whether the file dialog or
			// the explorer was cancelled.
			DialogResult ddResult = DialogResult.None;
			DialogResult ssResult = DialogResult.None;

			try
			{
				//Disable 'Browse' button
				BrowseSCDBtn.Enabled = false;

				//Configure a new instance of the OpenFileDialog class
				o.Multiselect = false;
				o.Title = My.Resources.TITLE_IMPORT_SCL;
				// Offers three filter entries: SCD and SSD together, SCD only, and SSD only.
				o.Filter = My.Resources.FILETYPE_SCD_AND_SSD + " (scd, ssd)|*.ssd;*.scd|" + My.Resources.FILETYPE_SCD + " (scd)|*.scd|" + My.Resources.FILETYPE_SSD + " (ssd)|*.ssd";

				//Change cursor state
				Cursor = Cursors.WaitCursor;

				//Shows the 'Open File' Dialog box and returns OpenFileDialog.OK if OK button is clicked by User
				ddResult = o.ShowDialog(this);

				//Validate user has clicked OK
				if (ddResult == DialogResult.OK)
				{
					Cursor = Cursors.WaitCursor;

					// Multiselect is off, so this loop runs at most once.
					foreach (string s in o.FileNames)
					{
						// Each chosen file is checked by CSupportFileExtension before it is
						// opened; unsupported files only produce a warning.
						CSupportFileExtension fileExt = new CSupportFileExtension(s, CSupportFileExtension.OPERATION.SCL_FILE_DETETION, "2");

						fileExt.Execute();

						if (fileExt.IsSupported)
						{
							// mFilename must be set first, because OpenSubstationConfigFile reads
							// the file from it.
							mFilename = s;

							ssResult = OpenSubstationConfigFile();

							// A cancelled or aborted explorer leaves the previous SCD path in
							// place.
							if (ssResult == DialogResult.OK)
							{
								mSCDFilename = s;
								SCDFilename = mSCDFilename;
								// Selects the IED picked in the explorer, now that the combo box
								// holds the new IED list.
								VirtIEDComboBox.SelectedItem = mSelVirtIEDName;
							}

						}
						else
						{
							//Warn user that the file is not supported
                            cApplicationMessageBox.Show(My.Resources.ERROR_UNSUPPORTED_FILE + " - " + s + Constants.vbCrLf + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);

						}


					}


				}

				//Enable 'Browse' button
				BrowseSCDBtn.Enabled = true;
			}
			catch (Exception ex)
			{
				//Enable 'Browse' button
				BrowseSCDBtn.Enabled = true;

                // Also receives the wrapped fatal-error exception rethrown by
                // OpenSubstationConfigFile.
                cApplicationMessageBox.Show(ex.Message + Constants.vbCrLf + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			finally
			{
				Cursor = Cursors.Default;
				// Ensure that this message will be reset even ...
				IMainForm mdiMainForm = (IMainForm)MdiParent;
				if (mdiMainForm != null)
					mdiMainForm.ResetStatus();

				Cursor = Cursors.Default;

				// OK is enabled only when a physical file and at least one virtual IED exist and
				// neither the file dialog nor the explorer was cancelled or aborted.
				if (string.IsNullOrEmpty(mBrowseICDPath) | VirtIEDComboBox.Items.Count == 0)
				{
					OkBtn.Enabled = false;
				}
				else if (ddResult == DialogResult.Cancel | ssResult == DialogResult.Cancel | ssResult == DialogResult.Abort)
				{
					OkBtn.Enabled = false;
				}
				else
					OkBtn.Enabled = true;
			}
		}

		/// <summary>
		/// Show's another Child frmSCDExpoler form for choosing a valid virtualdevice
		/// in case of openFile from the menu File --> Map drawings
		/// Chooses only those virtualdevices whose server location is specified by tag
		/// accesspoint --> Server</summary>
		/// <remarks></remarks>
		private DialogResult OpenSubstationConfigFile()
		{
			// Open the .scd file and get a list of the .icd files
			ConvertSSD ss = new ConvertSSD();

			// Declared outside the try block so that the catch block can close the explorer if it
			// was created.
			frmSCDExplorer f = null;
			Cursor = Cursors.WaitCursor;
			try
			{
				// The reader is built from the file as the user chose it, before any revision
				// conversion below.
				cSCL objSCDReader = new cSCL(mFilename);

				Cursor = Cursors.WaitCursor;

				// Status messages here go to the Owner rather than to the MdiParent.
				IMainForm mdiMainForm = (IMainForm)this.Owner;
				if (mdiMainForm != null)
					mdiMainForm.UpdatePrimaryStatus(My.Resources.STATUS_READING_MODEL_TEMPLATES);

				string templateToFetch = string.Empty;

				// For a revision-A file, mFilename is replaced with the path returned by
				// Change2RevisionB.
				if (ss.HasRevisionA(mFilename))
				{
					mFilename = ss.Change2RevisionB(mFilename);
				}

				// Keeps only IEDs that have a server and maps each one to cIEDData. The query runs
				// when ToList is called below.
				var iedSummary = objSCDReader.GenerateIEDSummary(false).Where(x=>x.HasServer).Select(x => new cIEDData
				{
					Name = x.IEDName,
					ConfigRev = x.ConfigRev,
					Type = x.IEDType,
					IsSEIED = x.MelrovexIED,
					APName = x.APName,
					SubnetworkName = x.SubNetworkName
				});

				f = new frmSCDExplorer(iedSummary.ToList(), templateToFetch);

				f.StartPosition = FormStartPosition.CenterParent;
				// The explorer is shown only when its preprocessing succeeds; otherwise its
				// DialogResult is still the form default, None.
				if (f.PerformPreProcessing())
				{
					if (mdiMainForm != null)
						mdiMainForm.UpdatePrimaryStatus(My.Resources.STATUS_TEMPLATES_READ);

					f.ShowDialog();

					if (f.DialogResult == DialogResult.OK)
					{
						VirtIEDComboBox.BeginUpdate();
						// The combo box is fully replaced by the explorer's Items, so IEDs from a
						// previous SCD do not remain.
						VirtIEDComboBox.Items.Clear();
						if ((f.Items != null) && f.Items.Length > 0)
						{
							for (int i = 0, loopTo = f.Items.Length - 1; i <= loopTo; i++)
							{
								VirtIEDComboBox.Items.Add(f.Items[i]);
							}
						}

						VirtIEDComboBox.EndUpdate();

						// With no selection, the name is empty, and BrowseSCDBtn_Click then
						// selects nothing in the combo box.
						if (f.SelectedItems == null || f.SelectedItems.Length == 0)
						{
							VirtIEDComboBox.Text = string.Empty;
							mSelVirtIEDName = string.Empty;
						}
						else
						{
							VirtIEDComboBox.Text = f.SelectedItems[0];
							mSelVirtIEDName = f.SelectedItems[0];
						}
					}
				}
			}
			// This is a fatal error, as there is no way to recover from the corrupted SCD file
			catch (Exception ex)
			{
				if (f != null)
					f.Close();

				// Closes the explorer and rethrows with the fatal SCL message placed before the
				// original message.
				throw new Exception(My.Resources.ERROR_FATAL_OPEN_CONFIGURED_SCL + Constants.vbCrLf + ex.Message);
			}
			finally
			{
				Cursor = Cursors.Default;
			}

			// Returns the explorer's result. Abort, returned when no explorer exists, is treated
			// like a cancel by BrowseSCDBtn_Click.
			if (f != null)
			{
				f.Close();
				return f.DialogResult;
			}
			return DialogResult.Abort;
		}

		/// <summary>
		/// Runs cValidate_schema, returns the schema version and the invalidity reason through the
		/// ref parameters, and shows the reason to the user when validation fails.
		/// </summary>
		private bool ValidateSCLFileAgainstSchema(string filePathToValidate, ref string schemaVersion, ref string schemaError)
		{
			bool IsValidSchema = true;

			schemaError = string.Empty;

			cValidate_schema xmlFileValidator = new cValidate_schema(filePathToValidate);

			xmlFileValidator.Execute();

			IsValidSchema = xmlFileValidator.Is_valid_against_schema;

			schemaVersion = xmlFileValidator.Schema_version;

			schemaError = xmlFileValidator.Invalidity_reason;

			if (IsValidSchema == false)
			{

                cApplicationMessageBox.Show(xmlFileValidator.Invalidity_reason + @"
" + My.Resources.INVALID_SCHEMA_MSG, MessageBoxButtons.OK, MessageBoxIcon.Error);

				//Return false as file is not valid against the schema version
				IsValidSchema = false;

			}

			return IsValidSchema;

		}

		/// <summary>
		/// Checks every LN and LN0 in the document against the DataTypeTemplates section. It
		/// resolves lnType to an LNodeType, each DOI to a DOType, and SDI/DAI elements recursively.
		/// Paths with no matching type are grouped by type id and shown in one message. A file
		/// without DataTypeTemplates counts as valid.
		/// </summary>
		public bool ValidateDataTypeTemplates(string filePath)
		{
			bool isValid = true;

			XDocument doc = XDocument.Load(filePath);
			// The root namespace is used only to find DataTypeTemplates. The searches that follow
			// compare local names, so they match elements in any namespace.
			XNamespace xns = doc.Root.Name.Namespace;

			Dictionary<string, List<string>> missingElements = new Dictionary<string, List<string>>();

			string type;

			var dtt = doc.Descendants(xns + "DataTypeTemplates").FirstOrDefault();

			if (dtt != null)
			{
				// Searches the whole document, so LNs from every IED in the file are checked.
				var itemList = doc.Descendants().Where(x => x.Name.LocalName == "LN" || x.Name.LocalName == "LN0").ToList();

				if (itemList != null && itemList.Count > 0)
				{
					foreach (XElement d in itemList)
					{
						// type receives the lnType even when the lookup fails, so the missing
						// entry is grouped under that id.
						XElement dTemplate = GetDataTypeTemplate(d, dtt, out type);

						if (dTemplate == null)
						{
							isValid = false;

							AddMissingElement(missingElements, GetElementPath(d), type);
							continue;
						}
						else
						{
							var doiList = d.Descendants().Where(x => x.Name.LocalName == "DOI").ToList();

							if (doiList != null && doiList.Count > 0)
							{
								foreach (XElement doi in doiList)
								{
									XElement da = GetDataTypeTemplate(doi, dTemplate, out type);

									if (da == null)
									{
										isValid = false;
										AddMissingElement(missingElements, GetElementPath(doi), type);
										continue;
									}
									else
									{
										// The recursive call is written first, so it runs even
										// after an earlier failure and every missing element is
										// still collected.
										isValid = ValidateSDIDAIElements(doi, da, missingElements) && isValid;
									}
								}
							}
						}
					}
				}
			}

			if (isValid == false)
			{
				// Each type id becomes a line, followed by its element paths indented with a tab
				// and then a blank line; for example "DO1", a tab plus "IED1\LD0\XCBR1\Pos", and
				// an empty line.
				var sb = new System.Text.StringBuilder();

				foreach (var entry in missingElements)
				{
					sb.Append(entry.Key);
					sb.Append(Environment.NewLine);

					foreach (String l in entry.Value)
					{
						sb.Append("\t");
						sb.Append(l);
						sb.Append(Environment.NewLine);
					}
					sb.Append(Environment.NewLine);
				}

				var msg = new frmMsgBox(this);

				var b = new List<frmMsgBox.UserButton>();
				b.Add(new frmMsgBox.UserButton("OK", null));
				// Clicking the save button calls SaveTemplatesValidationErrorLogToFile, which
				// writes out the text stored in that button's Tag.
				b.Add(new frmMsgBox.UserButton("Save to file...", SaveTemplatesValidationErrorLogToFile));

				// The method still returns false after this message, and OkBtn_Click responds by
				// setting Retry.
				msg.Show(My.Resources.DataTypeTemplatesForElementsNotFound, sb.ToString(), My.Resources.ERROR_STRING, b, frmMsgBox.InfoIcon.Error, MessageBoxDefaultButton.Button1, frmMsgBox.ButtonsLayout.GroupRight);

			}


			return isValid;
		}

		/// <summary>
		/// Loads the SCD and the ICD, lets cFPNEngine add missing LLN0/LPHD to the SCD document,
		/// and saves the result over filePath. OkBtn_Click points filePath at a temporary copy
		/// first.
		/// </summary>
		public void AddMissingLLN0LPHD(string filePath, string icdFilePath)
		{

			XDocument doc = XDocument.Load(filePath);
			XDocument iddDoc = XDocument.Load(icdFilePath);

			cFPNEngine.AddMissingLLN0LPHD(doc, iddDoc);

			doc.Save(filePath);
		}

		/// <summary>
		/// The first path for a given type creates its list; later paths with the same type are
		/// appended. For example, two paths with type "T1" give one key holding both paths.
		/// </summary>
		private void AddMissingElement(Dictionary<string, List<string>> missingElements, string elemPath, string type)
		{
			if (missingElements.ContainsKey(type))
				missingElements[type].Add(elemPath);
			else
				missingElements.Add(type, new List<string> { elemPath });
		}

		private void SaveTemplatesValidationErrorLogToFile(object sender, EventArgs e)
		{
			// Does nothing when the Tag holds no text.
			string content = (sender as Button).Tag as string;
			if (!string.IsNullOrEmpty(content))
			{
				SaveFileDialog sfd = new SaveFileDialog();

				sfd.DefaultExt = "txt";
				sfd.AddExtension = true;
				sfd.Filter = "Text Files | *.txt";

				if (sfd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
				{
					// Overwrites the chosen file if it already exists.
					File.WriteAllText(sfd.FileName, content);
				}
			}


		}

		/// <summary>
		/// Walks the direct children of a DOI or SDI and checks only SDI and DAI elements. Each is
		/// resolved by name inside parentTemplate, and children that have their own children are
		/// checked against the resolved type. For example, DAI stVal under DOI Pos is looked up
		/// among the DA children of Pos's DOType.
		/// </summary>
		private bool ValidateSDIDAIElements(XElement parentInstance, XElement parentTemplate, Dictionary<string, List<string>> missingElements)
		{
			bool isVaild = true;

			var itemList = parentInstance.Elements().ToList();

			if (itemList != null && itemList.Count > 0)
			{
				string type;

				foreach (XElement elm in itemList)
				{
					if (elm.Name.LocalName == "SDI" || elm.Name.LocalName == "DAI")
					{
						var dataTemplate = GetDataTypeTemplate(elm, parentTemplate, out type);

						if (dataTemplate == null)
						{
							isVaild = false;
							AddMissingElement(missingElements, GetElementPath(elm), type);
							continue;
						}
						else if (elm.Elements() != null && elm.Elements().Count() > 0)
						{
							// The recursion comes before && so that deeper missing elements are
							// still collected after an earlier failure.
							isVaild = ValidateSDIDAIElements(elm, dataTemplate, missingElements) && isVaild;
						}
					}
				}
			}

			return isVaild;

		}

		/// <summary>
		/// Gets the template info of the element specfied by instance
		/// derived from parentTemplate.
		/// </summary>
		/// <param name="instance">Element for which template info need to be found</param>
		/// <param name="parentTemplate">template where the element template can be found</param>
		/// <returns>template for the element</returns>
		/// <remarks></remarks>
		private XElement GetDataTypeTemplate(XElement instance, XElement parentTemplate, out string type)
		{
			// Works in two modes. For an LN, with parentTemplate being DataTypeTemplates, it
			// matches lnType to an LNodeType id. For anything else, it finds the template child
			// with the same name and follows that child's type to a DOType, DAType or EnumType.
			XElement result = null;

			string typeID = string.Empty;

			if (parentTemplate.Name.LocalName == "DataTypeTemplates")
			{
				// LN elements are expected to carry an lnType attribute.
				typeID = instance.Attribute("lnType").Value;
				result = parentTemplate.Descendants().Where(x => x.Name.LocalName == "LNodeType" && x.Attribute("id") != null && x.Attribute("id").Value == typeID).FirstOrDefault();
			}
			else
			{
				// The name is matched against the direct children of an LNodeType, DOType or
				// DAType.
				var name = instance.Attribute("name").Value;
				var parentElement = parentTemplate.Elements().Where(x => x.Attribute("name") != null && x.Attribute("name").Value == name).FirstOrDefault();

				if (parentElement != null)
				{
					// Type definitions are children of DataTypeTemplates, which is the parent of
					// any of these templates.
					var dtt = parentTemplate.Parent;

					switch (parentElement.Name.LocalName)
					{
						case "DO":
						case "SDO":
							// DO and SDO elements point to a DOType through their type attribute.
							typeID = parentElement.Attribute("type").Value;
							result = dtt.Descendants().Where(x => x.Name.LocalName == "DOType" && x.Attribute("id").Value == typeID).FirstOrDefault();
							break;

						case "DA":
						case "BDA":

							XAttribute t = parentElement.Attribute("type");
							if (t != null)
							{
								typeID = t.Value;

								// A DA with bType "Enum" resolves to an EnumType, and any other
								// bType resolves to a DAType; for example, type "Dbpos" with bType
								// "Enum" looks up EnumType id "Dbpos".
								var bType = parentElement.Attribute("bType").Value;

								var elemName = "DAType";

								if (bType == "Enum")
								{
									elemName = "EnumType";
								}

								result = dtt.Descendants().Where(x => x.Name.LocalName == elemName && x.Attribute("id").Value == typeID).FirstOrDefault();
							}
							else
							{
								// A DA without a type attribute (a basic type) counts as found,
								// and the DA element itself serves as the template.
								result = parentElement;
							}

							break;
					}
				}
			}

			// The type id is returned even when no template was found. It stays empty when no
			// child with the instance's name exists.
			type = typeID;
			return result;
		}

		/// <summary>
		/// Gets the NanieHierarchyPath of the inpur node
		/// </summary>
		/// <param name="node">XML node</param>
		/// <returns>Hierarchy path of the node</returns>
		/// <remarks>Accumulates from specified node's parent untill top most element node
		/// is reached. Stops computation at AP and return the path otherwise</remarks>
		public static string GetElementPath(XElement node)
		{
			// Builds a backslash-separated path by walking up from the node, skipping Server and
			// AccessPoint elements and stopping after the IED. For example, DAI stVal under DOI
			// Pos, under LN lnClass XCBR inst 1, under LDevice inst CTRL, under IED name IED1
			// gives "IED1\CTRL\XCBR1\Pos\stVal".
			string found = string.Empty;

			XElement p = node;
			while (p != null)
			{
				if (p.Name.LocalName != "Server" && p.Name.LocalName != "AccessPoint")
				{
					string path = string.Empty;

					if (p.Name.LocalName == "LN" || p.Name.LocalName == "LN0")
					{
						var prefix = p.Attribute("prefix") != null ? p.Attribute("prefix").Value : string.Empty;
						var lnClass = p.Attribute("lnClass") != null ? p.Attribute("lnClass").Value : string.Empty;
						var inst = p.Attribute("inst") != null ? p.Attribute("inst").Value : string.Empty;
						path = prefix + lnClass + inst;
					}
					else if (p.Name.LocalName == "LDevice")
					{
						path = p.Attribute("inst")?.Value;
					}
					else
					{
						path = p.Attribute("name")?.Value;
					}

					// Elements that yield no name, inst or LN parts add nothing to the path.
					if (!string.IsNullOrEmpty(path))
					{
						if (string.IsNullOrEmpty(found))
						{
							found = path;
						}
						else
						{
							found = path + "\\" + found;
						}
					}
				}

				// Stopping at the IED keeps the elements above it out of the path.
				if (p.Name.LocalName == "IED")
					break;

				p = p.Parent;
			}
			return found;
		}

		/// <summary>
		/// Shows the frmnewMCl to browse for the valid icd in case of invalid 
		/// physicaldervice loaded </summary>
		/// <remarks></remarks>

		private void BrowseICDBtn_Click(object sender, EventArgs e)
		{
			try
			{
				BrowseICDBtn.Enabled = false;

				frmNewMCL frmNewMap = null;

				// Opens the physical IED picker. The chosen file is accepted only if it is not
				// edition 1 and passes schema validation.
				frmNewMap = new frmNewMCL(true);

				frmNewMap.Text = My.Resources.SelectPhysicalIEDForFPNMapping;

				if (frmNewMap.PerformPreProcessing())
				{
					frmNewMap.ShowDialog();
					// A cancel empties mFilename, which skips the validation step and affects the
					// OK logic in finally.
					if (frmNewMap.Cancelled)
					{
						mFilename = string.Empty;
					}
					else
					{
						mFilename = frmNewMap.Template_OriginalFilename;
						var objSCDReader = new cSCL(mFilename);
						// Files reporting edition 1 are refused. The return still runs the finally
						// block, where mFilename holds the refused file.
						if ((int)objSCDReader.Get_IEC_Edition() == Conversions.ToInteger("1"))
						{
                            cApplicationMessageBox.Show(My.Resources.ERROR_INVALID_EDITION + Constants.vbCrLf + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);
							return;
						}
						else
						{
							// Counts picks that passed the edition check. finally uses it to
							// re-enable OK when the physical path ends up equal to the initial
							// file.
							mCount = mCount + 1;
						}

						mPhysIEDType = frmNewMap.Template_Type;
					}

					if (!string.IsNullOrEmpty(mFilename))
					{
						//If the file isn't empty

						// Validates the file against schema
						string schemaVersion = string.Empty;
						string schemaError = string.Empty;
						// Only a schema-valid file becomes the physical IED. An invalid one clears
						// both the path and the displayed name.
						if (ValidateSCLFileAgainstSchema(mFilename, ref schemaVersion, ref schemaError))
						{
							mBrowseICDPath = frmNewMap.Template_OriginalFilename;
							// Changing Text raises txtBrowseICD_TextChanged, which refreshes the
							// report once report mode is active.
							txtBrowseICD.Text = Path.GetFileName(frmNewMap.Template_OriginalFilename);
							PhysIEDFilename = frmNewMap.Template_OriginalFilename;
						}
						else
						{
							//report errors in line with Control Check
							mBrowseICDPath = string.Empty;
							txtBrowseICD.Text = string.Empty;
						}
					}
				}
				BrowseICDBtn.Enabled = true;
			}
			catch (Exception ex)
			{
				BrowseICDBtn.Enabled = true;
				cApplicationMessageBox.Show(ex.Message + Constants.vbCrLf + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			finally
			{
				// Decides OK's state. Example: starting from mInitFile A, picking B enables OK
				// because the paths differ. Cancelling leaves the path at A with mFilename empty,
				// so OK stays enabled only if an earlier pick was accepted (mCount not 0).
				if (!string.IsNullOrEmpty(mFilename))
					OkBtn.Enabled = true;

				if ((mInitFile ?? string.Empty) != (mBrowseICDPath ?? string.Empty))
				{
					OkBtn.Enabled = true;
					BrowseICDBtn.Enabled = true;
				}

				if ((mInitFile ?? string.Empty) == (mBrowseICDPath ?? string.Empty) && !mInitFile.Equals(mFilename))
				{
					if (!string.IsNullOrEmpty(mInitFile) && mCount != 0)
					{
						OkBtn.Enabled = true;
						BrowseICDBtn.Enabled = true;
					}
					else
					{
						OkBtn.Enabled = false;
						BrowseICDBtn.Enabled = true;
					}
				}

				// This check runs last and wins: no displayed file or no virtual IEDs always
				// disables OK.
				if (string.IsNullOrEmpty(txtBrowseICD.Text) | VirtIEDComboBox.Items.Count == 0)
				{
					OkBtn.Enabled = false;
				}

				// The public results are refreshed after every browse, including a failed one.
				IEDName = mIEDName;
				SCDFilename = mSCDFilename;
				PhysIEDType = mPhysIEDType;
			}
		}

		/// <summary>
		/// Dynamically generates the compatibility report - no file created
		/// in case of the selected/browsed valid virtual and physical device
		/// declaration</summary>
		/// <remarks></remarks>

		private void txtBrowseICD_TextChanged(object sender, EventArgs e)
		{
			// The checkbox is disabled only after the report has been shown, so this refresh runs
			// only in report mode. Both operands of & are always evaluated.
			if (!string.IsNullOrEmpty(mBrowseICDPath) & !BoxCompactivityChckbx.Enabled)
			{
				LoadCompatabilityReport();
				if (mFPNView != null)
				{
					if (!string.IsNullOrEmpty(mFPNView.ErrorMessage))
					{
						MapBtn.Enabled = false;
						CompareBtn.Enabled = false;
						return;
					}
				}
				MapBtn.Enabled = true;
				CompareBtn.Enabled = true;
			}
		}

		/// <summary>
		/// Handled for the okbutton click - on the selection dialog
		/// Drawmapping view or compatiblity view -as selected on the click event
		/// Also checks whether the missing datatype templates for the instance elements
		/// i.e the LN/DO/DA of the icd file are valid against the physicaldevice</summary>
		/// <remarks></remarks>

		private void OkBtn_Click(object sender, EventArgs e)
		{
			if(FPNSettingsProperty.Settings.AddMissingLLN0LPHD)
			{
				try
				{
					// Works on a copy, so the user's SCD file is left unchanged. Both SCD path
					// fields switch to the copy only if it exists.
					string tempPath = PathUtils.GetUniqueTempFolder();
					Directory.CreateDirectory(tempPath);

					string tempFilePath = Path.Combine(tempPath, Path.GetFileName(mSCDFilename));

					File.Copy(mSCDFilename, tempFilePath);

					if (File.Exists(tempFilePath))
					{
						mSCDFilename = tempFilePath;
						SCDFilename = mSCDFilename;
					}

					AddMissingLLN0LPHD(mSCDFilename, mBrowseICDPath);
				}
				catch (UnauthorizedAccessException)
				{
					cApplicationMessageBox.Show(string.Format("{0}.", My.Resources.ERROR_DIRECTORY_CREATION_FAILED), MessageBoxButtons.OK, MessageBoxIcon.Error);
					// Retry keeps the dialog open after the temp folder cannot be created.
					this.DialogResult = DialogResult.Retry;
					Cursor = Cursors.Default;
					return;
				}
			}

			var schemaVersion = string.Empty;
			var schemaError = string.Empty;

			// Each check runs only when its setting is on and counts as passed otherwise. Both are
			// evaluated, so the user may see both error messages.
			bool bDataTypeTemplateStatus = FPNSettingsProperty.Settings.ValidateDTTinSCD? ValidateDataTypeTemplates(mSCDFilename):true;
			bool bSchemaStatus = FPNSettingsProperty.Settings.ValidateSCDAgainstSchema ? ValidateSCLFileAgainstSchema(mSCDFilename, ref schemaVersion, ref schemaError) : true;

			if (!bDataTypeTemplateStatus || !bSchemaStatus)
			{
				DialogResult = DialogResult.Retry;
				return;
			}

			IEDName = VirtIEDComboBox.SelectedItem.ToString();
			// In report mode the checkbox handler has set OK's DialogResult to None, so the dialog
			// stays open and expands with the report.
			if (BoxCompactivityChckbx.Checked == true)
			{
				LoadCompatabilityReport();
				return;
			}

			// With mOpenFlag set, the view is built and checked but not shown, and the dialog
			// closes with OK.
			InitializeFPNView();
			if (mFPNView == null)
				return;

			if (!string.IsNullOrEmpty(mFPNView.ErrorMessage))
			{
                cApplicationMessageBox.Show(mFPNView.ErrorMessage + @"
" + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);
				DialogResult = DialogResult.Retry;
				Cursor = Cursors.Default;
				return;
			}

			if (!mOpenFlag)
				LoadMap();
		}

		/// <summary>
		/// Function loads the compatiblity report provided the physicaldevice and virtualdevice
		/// are opened and valid virtualdevice is chosen </summary>
		/// <remarks></remarks>

		private void LoadCompatabilityReport()
		{
			// Requires at least one virtual IED and a physical file, like the other view builders.
			if (VirtIEDComboBox.Items.Count == 0 | string.IsNullOrEmpty(mBrowseICDPath))
				return;

			Cursor = Cursors.WaitCursor;

			try
			{
				IMainForm mdiMainForm = (IMainForm)Owner;

				if (mdiMainForm != null)
					mdiMainForm.UpdatePrimaryStatus(My.Resources.LoadingMappingView);

				// The captions are reset before the counts are appended, so repeated loads show,
				// for example, "...: 3" rather than accumulating numbers.
				GCollapsableGroupBoxUnsupportedLnClass.CaptionText = $"{My.Resources.UnsupportedLogicalNodes}: ";

				GCollapsableGroupBoxIncompatibleLnClass.CaptionText = $"{My.Resources.LNsWithLessInstancesThanRequired}: ";
				// Each call builds a new view that replaces any earlier mFPNView.
				mFPNView = new frmFpnView(mBrowseICDPath, mSCDFilename, VirtIEDComboBox.SelectedItem.ToString(), mPhysIEDType);

				if (!string.IsNullOrEmpty(mFPNView.ErrorMessage))
				{
                    cApplicationMessageBox.Show(mFPNView.ErrorMessage + @"
" + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);
					// Hides both result lists and both placeholders, so no stale report remains
					// visible after an error.
					mPnlIncompatibleLnClasses.Visible = false;
					lstUnsupportedLnClasses.Visible = false;
					mPnlUnsupportedLnClasses.Visible = false;
					grdIncompatibleClasses.Visible = false;
					return;
				}
				// The checkbox stays checked but disabled after the first report, so later calls
				// from the combo box or the file text rebuild the report instead of mapping.
				if (BoxCompactivityChckbx.Checked == true)
				{
					OkBtn.Visible = false;
					CancelBtn.Visible = false;
					BoxCompactivityChckbx.Enabled = false;
					// Enlarges the dialog and the detail panel enough to show both report groups.
					Size = new Size(564, 550);
					pnlDetail.Size = new Size(544, 370);
					pnlDetail.Visible = true;

					GroupBox1.Size = new Size(544, 360);
					GroupBox1.Visible = true;

					var report = mFPNView.GetCompatibilitySummary();

					GCollapsableGroupBoxUnsupportedLnClass.CaptionText += report.NumberOfUnsupportedLnClasses.ToString();
					GCollapsableGroupBoxIncompatibleLnClass.CaptionText += report.NumberOfIncompatibleLnClasses.ToString();

					lstUnsupportedLnClasses.Items.Clear();
					lstUnsupportedLnClasses.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point);
					lstUnsupportedLnClasses.SelectionMode = SelectionMode.One;
					// The empty-list placeholders for both groups are decided only when
					// UnsupportedLnClasses is non-null.
					if (report.UnsupportedLnClasses != null)
					{
						foreach (string l in report.UnsupportedLnClasses)
						{
							lstUnsupportedLnClasses.Items.Add(l);
						}

						if (report.UnsupportedLnClasses.Count == 0)
						{
							// The label sits at the top of a panel that fills the group box, and
							// the panel is shown in place of the hidden list.
							mPnlUnsupportedLnClasses.Controls.Add(mlblUnsupportedLnClasses);
							mlblUnsupportedLnClasses.Dock = DockStyle.Top;
							GCollapsableGroupBoxUnsupportedLnClass.Controls.Add(mPnlUnsupportedLnClasses);

							mPnlUnsupportedLnClasses.Location = lstUnsupportedLnClasses.Location;
							mPnlUnsupportedLnClasses.Dock = DockStyle.Fill;
							mlblUnsupportedLnClasses.Dock = DockStyle.Top;

							mPnlUnsupportedLnClasses.Visible = true;
							lstUnsupportedLnClasses.Visible = false;
						}
						else
						{
							mPnlUnsupportedLnClasses.Visible = false;
							lstUnsupportedLnClasses.Visible = true;
						}


						if (report.IncompatibleLnClasses.Count == 0)
						{
							// The label fills its panel, and the panel is shown in place of the
							// hidden grid.
							mPnlIncompatibleLnClasses.Controls.Add(mlblIncompatibleLnClasses);
							GCollapsableGroupBoxIncompatibleLnClass.Controls.Add(mPnlIncompatibleLnClasses);

							mPnlIncompatibleLnClasses.Location = grdIncompatibleClasses.Location;
							mPnlIncompatibleLnClasses.Dock = DockStyle.Fill;
							mlblIncompatibleLnClasses.Dock = DockStyle.Fill;
							mPnlIncompatibleLnClasses.Visible = true;
							grdIncompatibleClasses.Visible = false;
						}
						else
						{
							mPnlIncompatibleLnClasses.Visible = false;
							grdIncompatibleClasses.Visible = true;
						}
					}

					// Puts the list back into its group box, where it shares the space with the
					// placeholder panel.
					GCollapsableGroupBoxUnsupportedLnClass.Controls.Add(lstUnsupportedLnClasses);

					grdIncompatibleClasses.Rows.Clear();
					if (report.IncompatibleLnClasses != null)
					{
						foreach (StructFPNIncompatibleLnClasses l in report.IncompatibleLnClasses)
						{
							// Each row has three values in the order of the grid's columns: class,
							// count in the virtual device, and count in the physical device.
							grdIncompatibleClasses.Rows.Add(l.LnClass, l.VirtualDevicesCount, l.PhysicalDevicesCount);
						}
					}
				}
				else if (!mOpenFlag)
					LoadMap();
			}
			catch (Exception ex)
			{
                cApplicationMessageBox.Show(My.Resources.ERROR_COMPATIBILITY_REPORT_LOAD + Constants.vbCrLf + ex.Message + Constants.vbCrLf + My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);
				Trace.WriteLine(ex.ToString(), "FpnIedSelDlg LoadCompatabilityReport exception");
			}
			finally
			{
				Cursor = Cursors.Default;
			}
		}


		// check for retry case - jump directly here
		private void FpnIedSelDlg_FormClosing(object sender, FormClosingEventArgs e)
		{
			// This is how every Retry path keeps the dialog open: the close is cancelled and the
			// cursor restored.
			if (this.DialogResult == DialogResult.Retry)
			{
				this.Cursor = Cursors.Default;
				e.Cancel = true;
			}
		}

		private void FpnIedSelDlg_Load(object sender, EventArgs e)
		{
			// Starts in compact mode with the report hidden, the checkbox cleared and OK disabled
			// until a browse or a selection enables it.
			pnlDetail.Visible = false;
			pnlDetail.Size = new Size(544, 54);
			GroupBox1.Size = new Size(544, 360);
			GroupBox1.Visible = true;
			OkBtn.Visible = true;
			CancelBtn.Visible = true;
			BoxCompactivityChckbx.Visible = true;
			BoxCompactivityChckbx.Checked = false;
			OkBtn.Enabled = false;

		}
		private void FpnIedSelDlg_FormClosed(object sender, FormClosedEventArgs e)
		{
			// Clears the main window's status text when the dialog closes.
			this.Cursor = Cursors.Default;
			// Ensure that this message will be reset even ...
			IMainForm mdiMainForm = (IMainForm)MdiParent;
			if (mdiMainForm != null)
				mdiMainForm.UpdatePrimaryStatus(string.Empty);
		}

		/// <summary>
		/// Selects virtualdevice from the dropdown and make available the 
		/// usable controls for the user </summary>
		/// <remarks></remarks>

		private void VirtIEDComboBox_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Physical browse is disabled only when the virtual IED is the side being changed.
			// Picking a name other than the original then enables OK, and with mOpenFlag set the
			// choice is published at once.
			if (!this.BrowseICDBtn.Enabled)
			{
				if (mIEDName != VirtIEDComboBox.SelectedItem.ToString())
					OkBtn.Enabled = true;
				if (this.mOpenFlag)
				{
					IEDName = VirtIEDComboBox.SelectedItem.ToString();
					SCDFilename = mSCDFilename;
					PhysIEDFilename = mPhysIEDFilename;
				}
			}

			// OK and Cancel are both hidden only in report mode, so the report is rebuilt for the
			// new selection. Map and Compare are enabled only if the new view has no error.
			if (this.OkBtn.Visible == false & this.CancelBtn.Visible == false)
			{
				LoadCompatabilityReport();
				if (mFPNView != null)
				{
					if (!string.IsNullOrEmpty(mFPNView.ErrorMessage))
					{
						MapBtn.Enabled = false;
						CompareBtn.Enabled = false;
						return;
					}
				}
				MapBtn.Enabled = true;
				CompareBtn.Enabled = true;
			}
		}

		/// <summary>
		/// Also handles CancelBtn1 inside the report group. Clearing mFPNView drops any view built
		/// for the report.
		/// </summary>
		private void CancelBtn_Click(object sender, EventArgs e)
		{
			this.Close();
			this.Cursor = Cursors.Default;
			mFPNView = null;
		}

		private void BoxCompactivityChckbx_CheckedChanged(object sender, EventArgs e)
		{
			// When checked, OK no longer closes the dialog, leaving room for the report.
			// Unchecking restores OK's normal closing behaviour.
			if (BoxCompactivityChckbx.Checked == true)
			{
				OkBtn.DialogResult = DialogResult.None;
			}
			else
			{
				OkBtn.DialogResult = DialogResult.OK;
			}
		}
	}
}
