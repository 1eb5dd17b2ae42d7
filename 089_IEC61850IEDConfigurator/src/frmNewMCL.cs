/*
 * Shows a modal picker of installed ICD templates, grouped under a three-character product
 * category, and hands the chosen template's file, model number and type back through read-only
 * properties. Build_template_list scans the registry template folder, and optionally the opened
 * SCD file's folder, reads each file's IED summary and makes one cTemplate per model number.
 * Display_templates then filters that list into the tree by the wildcard text typed in the filter
 * box. PerformPreProcessing can run before the dialog is shown to settle a template by unique ID,
 * and by fPN version when one is given. Browse converts and checks an external ICD and then
 * installs it, merges it into an installed file with the same unique ID, or uses it as is; the
 * result is kept in m_Selected_template.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Lyquidity.Controls.ExtendedListViews;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using CommonsLib.SclMngWrapper;
using static IEC61850_IED_Configurator.My.Resources;

namespace IEC61850_IED_Configurator
{

	public class frmNewMCL : Form
	{

		/// <summary>
		/// IED name under which the unique ID, the model numbers and the Private entries are read
		/// from every template file, and under which model numbers are added or removed.
		/// </summary>
		public const string DEFAULT_IED_NAME = "TEMPLATE";
		
		/// <summary>
		/// Template the dialog currently points at; null means nothing is selected, and the
		/// Template_* properties then return an empty string.
		/// </summary>
		cTemplate m_Selected_template;
		/// <summary>
		/// Set only by the Cancel button handler, so FormClosing can tell a Cancel result that came
		/// from the button from one that came from closing the window.
		/// </summary>
		bool m_CancelFlag;
		
		// hack for MicrosoftTFS-5 Bug (ICD browse does not work first time for FPN). 
		// If .NET framework is re-installed it works fine. But .NET framework installation probably just registers file
		// registry association or something like that. Don't understand this behavior.
		bool m_FpnFlag;
		
		// navigator and namespace manager to traverse icd file
		System.Xml.XPath.XPathNavigator m_Navigator;
		/// <summary>
		/// Both are replaced on every call to GetFlexiblePnVersion or GeFpnTemplateVersionNumber,
		/// so they only ever describe the file read last.
		/// </summary>
		System.Xml.XmlNamespaceManager m_NamepaceManager;

		// full file name 
		string m_BrowseICDName;
		
		/// <summary>
		/// Prefix that AppendNamespace puts before every element step; it is bound to the SCL
		/// namespace URI in the namespace manager.
		/// </summary>
		private const string NameSpaceDefinition = "r";
		
		/// <summary>
		/// fPN constructor: unlike the other two it skips New_common, so no unique ID is searched
		/// for and the saved size, gradient background, renderer and help keywords are not applied.
		/// </summary>
		public frmNewMCL(bool fpnFlag) : base()
		{
			FormClosing += frmNew_FormClosing;
			Shown += frmNew_Shown;
			KeyPress += frmNewMCL_KeyPress;
			ResizeEnd += frmNewMCL_ResizeEnd;

			//This call is required by the Windows Form Designer.
			InitializeComponent();

			m_FpnFlag = fpnFlag;
		}

		public frmNewMCL(string UniqueID) : base()
		{
			FormClosing += frmNew_FormClosing;
			Shown += frmNew_Shown;
			KeyPress += frmNewMCL_KeyPress;
			ResizeEnd += frmNewMCL_ResizeEnd;

			//This call is required by the Windows Form Designer.
			InitializeComponent();

			// The unique ID is stored for PerformPreProcessing, which looks it up once the
			// template list is built.
			New_common(UniqueID);
		}

		public frmNewMCL() : base()
		{
			FormClosing += frmNew_FormClosing;
			Shown += frmNew_Shown;
			KeyPress += frmNewMCL_KeyPress;
			ResizeEnd += frmNewMCL_ResizeEnd;

			//This call is required by the Windows Form Designer.
			InitializeComponent();

			New_common(string.Empty);

		}

		/// <summary>
		/// Unique ID that PerformPreProcessing tries to resolve; it is cleared there when no
		/// installed template matches.
		/// </summary>
		string m_UniqueID_to_find = string.Empty;
		/// <summary>
		/// Starts empty, so the tree stays empty until Build_template_list fills it.
		/// </summary>
		cTemplate[] m_Templates = new cTemplate[0];

		/// <summary>
		/// When set, the top-level .icd files of this folder are listed too and flagged
		/// HasPriority.
		/// </summary>
		public string OpenedSCDFileFolder { get; set; }

		/// <summary>
		/// When non-empty, PerformPreProcessing first tries to match on both the unique ID and this
		/// fPN template version.
		/// </summary>
		public string FpnTemplateVersionToFind { get; set; }

		#region Events

		/// <summary>
		/// Re-filters on every key release, and an empty box is treated as the match-all filter
		/// "*". Because the tree is rebuilt, the summary is reset and Select stays disabled until a
		/// node is chosen again.
		/// </summary>
		private void txtFilter_KeyUp(System.Object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// A Tab release leaves the list and the selection as they are.
			if (e.KeyData == Keys.Tab)
			{
				// ignore tab
				return;
			}
			else if (Strings.Len(txtFilter.Text) == 0)
			{
				Display_templates("*");
			}
			else
			{
				Display_templates(txtFilter.Text);
			}

			cTemplateSummaryGenerator X = new cTemplateSummaryGenerator(rtfSummary);
			X.GenerateEmpty(NEW_MCL_NO_TEMPLATE_SELECTED);
			Select_ToolStripButton.Enabled = false;

			txtFilter.Focus();
		}

		/// <summary>
		/// Closing the window by its close box gives a Cancel result without m_CancelFlag set;
		/// routing it through the Cancel button makes Cancelled report true. The flag check stops
		/// the button's own Cancel result from coming back here.
		/// </summary>
		private void frmNew_FormClosing(System.Object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			if (DialogResult == DialogResult.Cancel && m_CancelFlag == false)
			{
				Cancel_ToolStripButton.PerformClick();
			}
		}

		/// <summary>
		/// The list is filled on Shown, so templates built by PerformPreProcessing before the
		/// dialog opens are the ones displayed.
		/// </summary>
		private void frmNew_Shown(System.Object sender, System.EventArgs e)
		{
			Display_templates("*");
			cTemplateSummaryGenerator X = new cTemplateSummaryGenerator(rtfSummary);
			X.GenerateEmpty(NEW_MCL_NO_TEMPLATE_SELECTED);
			txtFilter.Focus();
		}

		/// <summary>
		/// The menu opens only while a template is selected; selecting a product node leaves none
		/// selected.
		/// </summary>
		private void ctxmTemplates_Opening(System.Object sender, System.ComponentModel.CancelEventArgs e)
		{
			if (Template_selected() == false)
			{
				e.Cancel = true;
			}
		}

		/// <summary>
		/// Double-clicking a model node picks it and closes the dialog through the Select button. A
		/// product node finds no template and nothing happens.
		/// </summary>
		private void tvlTemplates_MouseDoubleClick(object sender, EventArgs e)
		{
			if (this.tvlTemplates.SelectedNodes.Count > 0)
			{
				m_Selected_template = Find_template(Conversions.ToString(this.tvlTemplates.SelectedNodes[0].Tag), this.tvlTemplates.SelectedNodes[0].Text);
				if (m_Selected_template != null)
				{
					Select_ToolStripButton.PerformClick();
				}
			}
		}

		/// <summary>
		/// Looks up the template by the node's Tag (unique ID) and text (model number). A model
		/// node shows its template's summary and enables Select. A product node carries no unique
		/// ID, matches nothing and resets the summary.
		/// </summary>
		private void tvlTemplates_SelectedItemChanged(object sender, System.EventArgs e)
		{
			if (((System.Collections.CollectionBase)this.tvlTemplates.SelectedNodes).Count == 0)
				return;

			TreeListNode node = this.tvlTemplates.SelectedNodes[0];
			this.m_Selected_template = Find_template(Conversions.ToString(node.Tag), node.Text);

			tvlTemplates.Refresh();

			cTemplateSummaryGenerator X = new cTemplateSummaryGenerator(rtfSummary);
			if (m_Selected_template != null)
			{
				X.Generate(m_Selected_template.Model, m_Selected_template.Template_filename, false);
				m_BrowseICDName = m_Selected_template.Template_filename;
				Select_ToolStripButton.Enabled = true;
			}
			else
			{
				X.GenerateEmpty(NEW_MCL_NO_TEMPLATE_SELECTED);
				tvlTemplates.Focus();
				Select_ToolStripButton.Enabled = false;

			}


		}

		/// <summary>
		/// When the tree gets focus with nothing selected, the first node is selected so keyboard
		/// use starts from a row.
		/// </summary>
		private void tvlTemplates_GotFocus(object sender, System.EventArgs e)
		{
			if (this.tvlTemplates.SelectedNodes.Count == 0)
			{
				// select first node on tab
				this.tvlTemplates.SelectFirstNode();
			}
		}

		/// <summary>
		/// The flag is set before DialogResult so that frmNew_FormClosing does not click Cancel
		/// again.
		/// </summary>
		private void Cancel_ToolStripButton_Click(System.Object sender, System.EventArgs e)
		{
			m_CancelFlag = true;
			DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// After the edition check the file is converted to the internal form, and the converted
		/// copy is used when one was written. If installing or merging succeeds, the newly listed
		/// template is selected and the converted copy's folder is deleted; otherwise a bare
		/// cTemplate for the file is selected. Either way the dialog closes with OK, while
		/// conversion errors show a message and leave it open.
		/// </summary>
		private void Browse_Click(System.Object sender, System.EventArgs e)
		{
			OpenFileDialog ofd = new OpenFileDialog();
			try
			{
				// set settings
				ofd.Multiselect = false;

				ofd.Title = TITLE_BROWSE_ICD;
				ofd.Filter = FILETYPE_ICD + " (icd)|*.icd";

				if (ofd.ShowDialog(this) == DialogResult.OK)
				{
					// check to make sure this is a 61850 file
					CSupportFileExtension s = new CSupportFileExtension(ofd.FileName, CSupportFileExtension.OPERATION.NEW_CONFIG, SettingsPropertyProxy.IEC_Edition);

					s.Execute();

					if (s.IsSupported == true)
					{
						string outputFilename = string.Empty;
						string fileName = ofd.FileName;
						bool isFileAlreadyTransformed = false;

						try
						{
							// ToInternal returns true when it wrote a converted copy, whose path
							// it stores in outputFilename. The original path is still the one used
							// for the Px30 check below.
							isFileAlreadyTransformed = SclMngTransformer.ToInternal(fileName, ref outputFilename);
						}
						catch (SclMngTransfromerException)
						{
							cApplicationMessageBox.Show($"{SclFileTransformationFailed}.{Environment.NewLine}{ERROR_OPERATION_TERMINATED}",
							MessageBoxButtons.OK, MessageBoxIcon.Error);
							return;
						}
						catch (Exception ex)
						{
							Trace.WriteLine(String.Format("SclMngTransformer.ToInternal() failed. Exception occured: {0}", ex.ToString()));
							cApplicationMessageBox.Show($"{PreparingFileToSclTransformationFailed}.{Environment.NewLine}{ERROR_OPERATION_TERMINATED}",
							MessageBoxButtons.OK, MessageBoxIcon.Error);
							return;
						}

						// Without the fPN flag installation is always attempted. With it, the
						// template folder must exist and the file must pass IsPx30Template, or
						// else the file is used without installing.
						bool isInstalled = (m_FpnFlag == false || AreTemplatesInstalled());

						if (m_FpnFlag)
						{
							isInstalled &= IsPx30Template(fileName);
						}

						if (isFileAlreadyTransformed)
						{
							fileName = outputFilename;
						}

						// need this to display newly selected template
						cFilePath installed_template_file = new cFilePath();
						//  copy template file to template directory and update current template list
						if (isInstalled && Do_template_install(fileName, ref installed_template_file) == true)
						{
							// get newly added template
							foreach (cTemplate template in m_Templates)
							{
								// Do_template_install has rebuilt m_Templates, so the installed
								// file is found again by a case-insensitive comparison of paths.
								if (string.Equals(template.Template_filename, installed_template_file.Value, StringComparison.OrdinalIgnoreCase))
								{
									m_Selected_template = template;
									break;
								}
							}

							// remove already transformed temporary file
							if (isFileAlreadyTransformed)
							{
								// The whole folder holding the converted copy is removed
								// recursively, since its content is now in the template folder.
								String dirToRemove = Path.GetDirectoryName(fileName);
								Directory.Delete(dirToRemove, true);
							}
						}
						else
						{
							// With empty product and model the caller still gets the file name,
							// but Template_ModelNumber comes back empty and Template_Type null.
							m_Selected_template = new cTemplate(string.Empty, string.Empty, fileName);
						}

						ofd.Dispose();

						// ok
						DialogResult = DialogResult.OK;
						this.Close();
					}
					else
					{
						cApplicationMessageBox.Show(ERROR_UNSUPPORTED_FILE + " - " + ofd.FileName, MessageBoxButtons.OK, MessageBoxIcon.Error);
					}
				}
			}
			catch (Exception ex)
			{
				cApplicationMessageBox.Show(ex.Message + "\r\n" + ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// Passes when the first IED's type string has '3' as its third character: "AB3C" passes,
		/// while "AB4C", "AB" or a file with no IED fail.
		/// </summary>
		private bool IsPx30Template(string templateFilename)
		{
			SCLLib.cSCL sclFile = new SCLLib.cSCL(templateFilename);
			SCLLib.cIEDIdentification[] iedSummaryArray = sclFile.GenerateIEDSummary();

			if (iedSummaryArray.Length == 0 || iedSummaryArray[0].IEDType.Length < 3)
				return false;

			return iedSummaryArray[0].IEDType[2].Equals('3');
		}

		private void ctxmSelect_template_Click(System.Object sender, System.EventArgs e)
		{
			Select_ToolStripButton.PerformClick();
		}

		/// <summary>
		/// If this model is the only one listed under the template's unique ID, the whole file is
		/// deleted; otherwise only this model number is removed from the file. The list is then
		/// rebuilt and redisplayed with the current filter text, where an empty box still matches
		/// every model, and the selection is cleared. Any exception is swallowed without a message.
		/// </summary>
		private void ctxm_UninstallTemplate_Click(System.Object sender, System.EventArgs e)
		{
			if (cApplicationMessageBox.Show(NEW_MCL_UNINSTALL_TEMPLATE.Replace("%s", m_Selected_template.Model), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
			{
				try
				{
					// does only model match with this uninstall
					if (Get_models_by_UniqueID(m_Selected_template.UniqueID).Count == 1)
					{
						// delete file
						System.IO.File.Delete(m_Selected_template.Template_filename);
					}
					else
					{
						// remove one model number
						SCLLib.cSCL SCL = new SCLLib.cSCL(m_Selected_template.Template_filename);
						SCL.RemoveModelNumber(DEFAULT_IED_NAME, m_Selected_template.Model);
					}

					m_Templates = Build_template_list();
					Display_templates(this.txtFilter.Text);
					m_Selected_template = null;
					cTemplateSummaryGenerator X = new cTemplateSummaryGenerator(this.rtfSummary);
					X.GenerateEmpty(NEW_MCL_NO_TEMPLATE_SELECTED);
				}
				catch (Exception)
				{
				}
			}
		}

		/// <summary>
		/// Setting DialogResult closes the modal dialog; callers then read the choice through the
		/// Template_* properties.
		/// </summary>
		private void Select_ToolStripButton_Click(System.Object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// KeyPreview is on, so the form sees these keys before the focused control. Escape (27)
		/// cancels. Enter (13) selects the current template, or toggles the expansion of a selected
		/// product node.
		/// </summary>
		private void frmNewMCL_KeyPress(System.Object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (e.KeyChar == 27)
			{
				Cancel_ToolStripButton.PerformClick();
				e.Handled = true;
			}
			else if (e.KeyChar == 13)
			{
				if (Template_selected())
				{
					Select_ToolStripButton.PerformClick();
					e.Handled = true;
				}
				else if (this.tvlTemplates.SelectedNodes.Count > 0)
				{
					this.tvlTemplates.SelectedNodes[0].Toggle();
					e.Handled = true;
				}
			}
		}

		/// <summary>
		/// Saves the size after every finished resize; New_common restores it when the form is next
		/// created.
		/// </summary>
		private void frmNewMCL_ResizeEnd(object sender, System.EventArgs e)
		{
			SettingsPropertyProxy.New_Size = Size;
			SettingsPropertyProxy.Settings.Save();

		}


		#endregion

		#region Custom Handlers

		/// <summary>
		/// Fills the label with a horizontal gradient and draws its text 10 pixels from the left,
		/// placed so the measured text ends one pixel above the label's bottom.
		/// </summary>
		private void lblTemplateInfo_Paint(object sender, PaintEventArgs e)
		{
			Label lbl = (Label)(sender);
			SizeF lblSize = e.Graphics.MeasureString(lbl.Text, lbl.Font, lbl.Width);
			e.Graphics.FillRectangle(new LinearGradientBrush(e.ClipRectangle, Color.WhiteSmoke, ProfessionalColors.ToolStripGradientEnd, LinearGradientMode.Horizontal), e.ClipRectangle);
			e.Graphics.DrawString(lbl.Text, lbl.Font, new SolidBrush(lbl.ForeColor), (float)10.0, lbl.Height - lblSize.Height - (float)1.0);
		}

		#endregion

		#region Class Routines

		public void Set_title(string Title)
		{
			Text = Title;
		}

		/// <summary>
		/// Returns true when no template was settled: in fPN mode without a template folder, with
		/// no unique ID to find, or with no match. Returns false after a match, and also when the
		/// user dismissed the picker for several matches, which leaves m_Selected_template null.
		/// </summary>
		public bool PerformPreProcessing()
		{

			// only perform if templates have been installed
			if (m_FpnFlag && AreTemplatesInstalled() == false)
			{
				// The list stays empty in this case, so the dialog shows no templates and the
				// browse button blinks.
				return true;
			}

			// build list if request is made for template that was not included in "other" directory
			m_Templates = Build_template_list();

			// check to see if we have template requested from SCD file
			if (string.IsNullOrEmpty(m_UniqueID_to_find))
			{
				return true;
			}

			// look through list of templates
			m_Selected_template = null;

			// match by unique id and firmware verson number
			if (string.IsNullOrEmpty(FpnTemplateVersionToFind) == false)
			{
				// The version match is tried first; when it finds nothing, the search falls back
				// to the unique ID alone.
				if (Match_template_by_UniqueIDAndFpnVersion(m_UniqueID_to_find, FpnTemplateVersionToFind))
				{
					return false;
				}			
			}

			if (Match_template_by_UniqueID(m_UniqueID_to_find))
			{
				return false;
			}

			// if we reached here then that means we don't have the tempaltes installed
			// and also means we should remove m_UniqueID_to_find so that main form
			// know's we didn't install the tempaltes
			m_UniqueID_to_find = string.Empty;

			return true;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Returns an empty string when nothing is selected, so callers need no null check.
		/// </summary>
		public string Template_filename
		{
			get
			{
				if (Template_selected())
				{
					return m_Selected_template.Template_filename;
				}
				else
				{
					return string.Empty;
				}
			}
		}

		/// <summary>
		/// Reads the same stored path as Template_filename, since cFilePath keeps a single value.
		/// </summary>
		public string Template_OriginalFilename
		{
			get
			{
				if (Template_selected())
				{
					return m_Selected_template.Template_OrignalFilename;
				}
				else
				{
					return string.Empty;
				}
			}
		}

		public string Template_Type
		{
			get
			{
				if (Template_selected())
				{
					return m_Selected_template.Type;
				}
				else
				{
					return string.Empty;
				}
			}
		}

		public string Template_ModelNumber
		{
			get
			{
				if (Template_selected())
				{
					return m_Selected_template.Model;
				}
				else
				{
					return string.Empty;
				}
			}
		}

		/// <summary>
		/// True only when the dialog was left through the Cancel button, or by closing it with a
		/// Cancel result.
		/// </summary>
		public bool Cancelled
		{
			get
			{
				return m_CancelFlag;
			}
		}

		public bool AllowBrowse
		{
			set
			{
				Browse_ToolStripButton.Visible = value;
			}
		}

		#endregion

		#region Private Routines

		/// <summary>
		/// Used by the string and the parameterless constructors. It stores the unique ID to look
		/// for, restores the saved size, paints a vertical gradient background at that size and
		/// gives the form's help keyword to every control that has none.
		/// </summary>
		private void New_common(string Unique_id)
		{
			// what should we search for initially
			m_UniqueID_to_find = Unique_id;

			// garbage, made to prevent string find function from accessing code library
			txtFilter.ContextMenuStrip = new ContextMenuStrip();

			MyHelpProvider.HelpNamespace = Application.StartupPath + HelpFile;

			// create ribbon render
			Wizard_ToolStrip.Renderer = new WizardRenderer();

			// Defaults are installed when no settings object exists, because the size lookup below
			// reads from it.
			if (SettingsPropertyProxy.Settings == null)
			{
				SettingsPropertyProxy.Settings = new DefaultMCLSettings();
			}

			this.Size = SettingsPropertyProxy.New_Size;
			this.rtfSummary.BackColor = SystemColors.Window;

			// The gradient is drawn once at the restored size; the designer's Stretch layout
			// scales it on later resizes.
			Bitmap b = new Bitmap(Size.Width, Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
			Graphics g = Graphics.FromImage(b);
			RectangleF r = new RectangleF(0, 0, Size.Width, Size.Height);
			LinearGradientBrush lgb = new LinearGradientBrush(r, ProfessionalColors.RaftingContainerGradientEnd, Color.White, LinearGradientMode.Vertical);
			g.FillRectangle(lgb, r);
			BackgroundImage = b;
			g.Dispose();

			// set help keyword to parent form for all controls
			Control.ControlCollection X = Controls;
			// The ref parameter needs a variable, hence the local X.
			Register_controls_help_keyword(ref X, MyHelpProvider.GetHelpKeyword(this));

		}

		/// <summary>
		/// This function simply adds the appropriate namespace & Schema information to the 
		/// XPATH expressions.
		/// </summary>
		/// <returns></returns>
		/// <param name="XPath"></param>
		private string AppendNamespace(string XPath)
		{

			// Example: ./SCL/IED[@name="T/1"]/Private becomes
			// ./r:SCL/r:IED[@name="T/1"]/r:Private. The slash inside the quotes first turns into
			// /r: and is turned back by the loop below. An attribute step such as /@inst is hidden
			// behind a placeholder, so it never gets the prefix.
			string Path = string.Empty;

			//this is the XML SCL namespace for the current XSD version ,the namespace used for XPATH -> "r" stands for "root namespace"
			string XSD_NAMESPACE = string.Format("/{0}:", NameSpaceDefinition);

			Path = XPath;

			//the attribute char '@' must be changed in order to mantain a not changed XML namespace address (because '@' name convention is for attributes only)
			Path = Path.Replace("/@", "<-#->");

			//replace all the forward slash chars
			Path = Path.Replace("/", XSD_NAMESPACE);

			//restore the '@'
			Path = Path.Replace("<-#->", "/@");

			//take the substring between '"'
			if (Path.Contains('"'))
			{

				//all the parts to check
				string[] parts = Path.Split('"');
				Path = string.Empty;

				//now checking the substring between '"'
				for (int i = 0, loopTo = parts.Length - 1; i <= loopTo; i++)
				{
					// Odd indexes of the split hold the text between a pair of quotes and even
					// indexes the text outside, so the prefix is removed only from quoted
					// literals.
					if (Conversions.ToBoolean(i % 2))
					{
						// restore the forward slash inside the string between ".....
						// for eg:  ./SCL/IED[@name="3O_IEDdex"]/AccessPoint[@name="S2"]/Server/LDevice[@inst="LD1"]/LN[@lnClass="XCBR" and @inst="3"]/DOI[@name="Beh"]/DAI[@name="Val"]
						// should not becomes "./SCL/IED[@name="3O_IEDdex"]/AccessPoint[@name="S2"].... it must remain "3O_IEDdex"
						//
						Path += "\"" + parts[i].Replace(XSD_NAMESPACE, "/") + "\"";
					}
					else
					{
						Path += parts[i];
					}

				}

			}

			return Path;

		}

		/// <summary>
		/// Walks the control tree depth first. A control's own keyword, such as the filter box's,
		/// is kept, and only controls with an empty keyword get the form's keyword.
		/// </summary>
		private void Register_controls_help_keyword(ref Control.ControlCollection Parent, string HelpKeyword)
		{
			foreach (Control C in Parent)
			{
				if (string.IsNullOrEmpty(MyHelpProvider.GetHelpKeyword(C)))
				{
					MyHelpProvider.SetHelpKeyword(C, HelpKeyword);
					MyHelpProvider.SetHelpNavigator(C, HelpNavigator.Topic);
				}

				if (C.Controls.Count > 0)
				{
					var X = C.Controls;
					Register_controls_help_keyword(ref X, HelpKeyword);
				}
			}
		}

		/// <summary>
		/// Scans the top level of the optional SCD folder, then the whole registry template folder,
		/// for .icd files. Files with no unique ID under DEFAULT_IED_NAME are skipped. For the
		/// rest, each model number of the first IED becomes its own cTemplate sharing the file,
		/// type, description, config version and unique ID, and the result is sorted with
		/// cTemplateSorter.
		/// </summary>
		private cTemplate[] Build_template_list()
		{
			// products are the different top level 61850 model numbers i.e. 86P, 87P, 8XP etc.
			cTemplate[] Templates = new cTemplate[0];

			// get directory from registry
			string Template_directory = CTemplateFromRegistry.GetTemplateFromRegistry(SettingsPropertyProxy.IEC_Edition, false);
			var Template_files = new List<string>();
			if (string.IsNullOrEmpty(OpenedSCDFileFolder) == false)
			{
				Template_files.AddRange(Directory.GetFiles(OpenedSCDFileFolder, "*.icd", SearchOption.TopDirectoryOnly));
			}

			Template_files.AddRange(Directory.GetFiles(Template_directory, "*.icd", SearchOption.AllDirectories));

			foreach (string Template_file in Template_files)
			{
				// figure out product line and IED model
				SCLLib.cSCL SCL = new SCLLib.cSCL(Template_file);

				// if filtering out non-iec files, then check to make sure UniqueID isn't empty
				if (string.IsNullOrEmpty(SCL.GetUniqueID(DEFAULT_IED_NAME)) == false)
				{
					// need to generate model numbers for each model found in file
					// IED ICD file can have multiple IED and multiple model within 
					SCLLib.cIEDIdentification[] IED_Summary = SCL.GenerateIEDSummary();
					// Only the first IED of the summary is read.
					foreach (string ModelNumber in IED_Summary[0].ModelNumbers)
					{
						// Hide FB templates when browsing for FPN
						if (m_FpnFlag && ModelNumber.Length >= 3)
						{
							// In fPN mode, model numbers with '4' as the third character are left
							// out, e.g. "AB4D"; model numbers shorter than three characters are
							// kept.
							if (ModelNumber[2] == '4')
							{
								continue;
							}
						}

						// Product is the category: the first three characters plus 'x', so model
						// "AB12C" gives "AB1x". It is also the text of the tree's parent node and
						// the folder name that Add_new_template creates.
						cTemplate T = new cTemplate(Strings.Left(ModelNumber, 3) + Conversions.ToString('x'), ModelNumber, Template_file)
						{
							Type = IED_Summary[0].IEDType,
							Description = IED_Summary[0].IEDDescription,
							ConfigVer = IED_Summary[0].ConfigRev,
							UniqueID = SCL.GetUniqueID(DEFAULT_IED_NAME),
							FpnTemplateVersionNumber = GeFpnTemplateVersionNumber(IED_Summary[0].Filename, DEFAULT_IED_NAME)
						};

						// prioritize templates retrieved from SCD file
						if (Path.GetDirectoryName(Template_file).Equals(OpenedSCDFileFolder))
						{
							// The folder test above is an exact, case-sensitive string comparison
							// with OpenedSCDFileFolder.
							T.HasPriority = true;
						}

						if (m_FpnFlag)
						{
							// Only fPN mode reads this value; Display_templates then hides every
							// template where it is empty.
							T.FlexibleFPNVersion = GetFlexiblePnVersion(IED_Summary[0].Filename, DEFAULT_IED_NAME);
						}

						// resize array
						int c = Templates.Length;
						// The array grows by one per model; the final order comes from the sort
						// below.
						Array.Resize(ref Templates, c + 1);
						Templates[c] = T;
					}
				}
			}

			// sort it so it's easier to wade through
			Array.Sort(Templates, new cTemplateSorter());

			return Templates;
		}

		/// <summary>
		/// Determine the Flexible PN Version for the given SCL file.
		/// </summary>
		/// <param name="IEDNameFileName">The file that contains the SCL string</param>
		/// <param name="IEDName">The IED name to check for the Firmware Version</param>
		/// <returns></returns>
		public string GetFlexiblePnVersion(string IEDNameFileName, string IEDName)
		{
			// Each call parses the whole file again and replaces the shared navigator and
			// namespace manager. The query selects the named IED's Private element with the given
			// type attribute and returns its text, or an empty string when there is none.
			System.Xml.XPath.XPathDocument XDoc = new System.Xml.XPath.XPathDocument(IEDNameFileName);
			m_Navigator = XDoc.CreateNavigator();
			m_NamepaceManager = new System.Xml.XmlNamespaceManager(m_Navigator.NameTable);
			m_NamepaceManager.AddNamespace(NameSpaceDefinition, "http://www.iec.ch/61850/2003/SCL");

			string path = string.Empty;						
			System.Xml.XPath.XPathNavigator root;

			// After AppendNamespace the step names carry the r: prefix, e.g.
			// ./r:SCL/r:IED[@name="TEMPLATE"]/r:Private[...], so only elements in the SCL
			// namespace match.
			path = "./SCL/IED[@name=\"" + IEDName + "\"]/" + "Private[@type=\"FennoZa-FlexiblePnVersion\"]";
			root = m_Navigator.SelectSingleNode(AppendNamespace((path)), m_NamepaceManager);

			// default to empty if label doesn't exist
			string retValue = string.Empty;
			if (root != null)
			{
				retValue = root.Value.ToString();
			}

			return retValue;
		}

		/// <summary>
		/// Same query as GetFlexiblePnVersion but for the Private entry holding the fPN template
		/// version, which PerformPreProcessing compares with FpnTemplateVersionToFind.
		/// </summary>
		public string GeFpnTemplateVersionNumber(string IEDNameFileName, string IEDName)
		{
			System.Xml.XPath.XPathDocument XDoc = new System.Xml.XPath.XPathDocument(IEDNameFileName);
			m_Navigator = XDoc.CreateNavigator();
			m_NamepaceManager = new System.Xml.XmlNamespaceManager(m_Navigator.NameTable);
			m_NamepaceManager.AddNamespace(NameSpaceDefinition, "http://www.iec.ch/61850/2003/SCL");

			string path = string.Empty;
			System.Xml.XPath.XPathNavigator root;

			path = "./SCL/IED[@name=\"" + IEDName + "\"]/" + "Private[@type=\"fPN-Template-VersionNumber\"]";
			root = m_Navigator.SelectSingleNode(AppendNamespace((path)), m_NamepaceManager);

			// default to empty if label doesn't exist
			string retValue = string.Empty;
			if (root != null)
			{
				retValue = root.Value.ToString();
			}

			return retValue;
		}

		/// <summary>
		/// Rebuilds the tree from m_Templates: one parent node per Product, and one child per model
		/// that passes the filter, with type, description and config version as sub-items.
		/// Expansion is remembered by parent text and restored afterwards, and the browse button
		/// blinks while the tree is empty.
		/// </summary>
		private void Display_templates(string Filter)
		{
			// find nodes that are expanded so we can re-expand them later
			System.Collections.ArrayList Expanded_nodes = Find_expanded_nodes();

			// update list view
			this.tvlTemplates.BeginUpdate();
			this.tvlTemplates.Nodes.Clear();

			foreach (cTemplate T in m_Templates)
			{
				if (m_FpnFlag)
				{
					// dont show non-fpn templates when we need to search for fpn

					if ((T.FlexibleFPNVersion ?? "") == (string.Empty ?? ""))
					{
						// Null and empty FlexibleFPNVersion both count as empty here, so in fPN
						// mode only templates with a flexible PN entry are listed.
						continue;
					}

				}

				bool ModelIsDisplayed = Does_model_passthrough_filter(T.Model, Filter);
				if (ModelIsDisplayed)
				{
					// don't add product if already created, otherwise clear
					TreeListNode PNode = null;

					// Parents are found by their text, so templates of one product end up under
					// one node even when they are not adjacent in the list.
					foreach (TreeListNode node in this.tvlTemplates.Nodes)
					{
						if ((node.Text ?? "") == (T.Product ?? ""))
						{
							PNode = node;
							break;
						}
					}
					if (PNode == null)
					{
						PNode = new TreeListNode();

						// show icp folder as empty
						PNode.Text = T.Product;
						// Both image keys are set on IED_Images in InitializeComponent; IndexOfKey
						// would give -1 for a missing key.
						PNode.ImageIndex = this.IED_Images.Images.IndexOfKey("Clear");
						PNode.StateImageIndex = PNode.ImageIndex;
						this.tvlTemplates.Nodes.Add(PNode);
					}

					TreeListNode MNode = new TreeListNode();

					// show file folder for IED
					MNode.Text = T.Model;
					MNode.ImageIndex = this.IED_Images.Images.IndexOfKey("IED");
					MNode.StateImageIndex = MNode.ImageIndex;

					ContainerSubListViewItem ItemType = new ContainerSubListViewItem(T.Type);
					ContainerSubListViewItem ItemDescription = new ContainerSubListViewItem(T.Description);
					ContainerSubListViewItem ItemConfigVer = new ContainerSubListViewItem(T.ConfigVer);

					MNode.SubItems.Add(ItemType);
					MNode.SubItems.Add(ItemDescription);
					MNode.SubItems.Add(ItemConfigVer);

					// set tag as the unique id
					MNode.Tag = T.UniqueID;

					// The Tag holds the unique ID and the text holds the model number;
					// Find_template needs both, because one unique ID can cover several models.
					PNode.Nodes.Add(MNode);
				}
			}

			// expand those nodes that were already done before
			foreach (TreeListNode node in this.tvlTemplates.Nodes)
			{
				foreach (object s in Expanded_nodes)
				{
					if (string.Equals((string)s, node.Text))
					{
						node.IsExpanded = true;
					}
				}
			}

			// only show one template, expand

			if (tvlTemplates.Nodes.TotalCount == 2)
			{
				tvlTemplates.Nodes[0].IsExpanded = true;
			}

			this.tvlTemplates.EndUpdate();

			ActivateBrowseBlinkingTimer(tvlTemplates.Nodes.TotalCount == 0);
		}

		/// <summary>
		/// Compares the strings position by position up to the filter's length. A '?' on either
		/// side is copied to the other side, so it matches any one character. A '*' on either side
		/// is copied likewise and stops the scan, but the later positions must still be equal.
		/// Example: filter "87?" and model "87PX" give "87?" on both sides, true. Filter "8*" and
		/// model "86P1" give "8*" on both sides, true. Filter "8*2" and model "86P1" give "8*2"
		/// against "8*P", false.
		/// </summary>
		private bool Does_model_passthrough_filter(string Model, string Filter)
		{
			if (string.Equals(Filter, "*"))
			{
				return true;
			}

			// The model is cut to the filter's length, so the loop below never indexes past
			// FilterArray. A model shorter than the filter is compared with the filter cut to the
			// model's length, so filter "8612" matches model "86". An empty filter matches every
			// model.
			Model = Strings.Left(Model, Strings.Len(Filter));
			char[] FilterArray = Filter.ToCharArray();
			char[] ModelArray = Model.ToCharArray();

			// convert wildard characters to universal wildcard
			for (int i = 0, loopTo = ModelArray.GetUpperBound(0); i <= loopTo; i++)
			{
				if (FilterArray[i] == '?')
				{
					// recoginize universal single character wildcard
					ModelArray[i] = '?';
				}
				else if (ModelArray[i] == '?')
				{
					FilterArray[i] = '?';
				}
				else if (FilterArray[i] == '*')
				{
					// recognize universal multi-character wilcard
					ModelArray[i] = '*';
					break;
				}
				else if (ModelArray[i] == '*')
				{
					FilterArray[i] = '*';
					break;
				}
			}

			Model = new string(ModelArray);
			Filter = new string(FilterArray);

			// compare
			Filter = Strings.Left(Filter, Strings.Len(Model));
			return string.Equals(Model, Filter);
		}

		/// <summary>
		/// Returns a list of expanded nodes
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		private ArrayList Find_expanded_nodes()
		{
			ArrayList Expanded_nodes = new ArrayList();

			foreach (TreeListNode node in this.tvlTemplates.Nodes)
			{
				if (node.IsExpanded)
				{
					Expanded_nodes.Add(node.Text);
				}
			}

			return Expanded_nodes;
		}

		private bool Template_selected()
		{
			return m_Selected_template != null;
		}

		/// <summary>
		/// With several matches the user picks one in frmICDSelect; the method returns true when a
		/// pick is made, and also true, with nothing selected, when the picker is dismissed. With
		/// one match that template is selected; with none, the selection becomes null and false is
		/// returned. Do_template_install uses the result to choose between merging and adding.
		/// </summary>
		private bool Match_template_by_UniqueID(string UniqueID)
		{
			var Matched_templates = m_Templates.Where(x => string.Equals(UniqueID, x.UniqueID));

			// if more than one has the same UnqiueID, ask for the user's choice
			if (Matched_templates != null && Matched_templates.Count() > 1)
			{
				List<cTemplate> matchedList = new List<cTemplate>();
				foreach (var template in Matched_templates)
				{
					matchedList.Add(template);
				}

				using (frmICDSelect f = new frmICDSelect(new ReadOnlyCollection<cTemplate>(matchedList)))
				{
					if (f.ShowDialog(this) == DialogResult.OK)
					{
						// user selected template
						m_Selected_template = f.Item;
						return m_Selected_template != null;
					}
					else
					{
						// user did not select item in dialog, assumed that user decided
						// not to use any already installed templates
						m_Selected_template = null;
						return true;
					}
				}
			}
			else
			{
				// found template
				m_Selected_template = Matched_templates.FirstOrDefault();
				return m_Selected_template != null;
			}
		}

		/// <summary>
		/// Same flow as Match_template_by_UniqueID, but a template must also carry the given fPN
		/// template version.
		/// </summary>
		private bool Match_template_by_UniqueIDAndFpnVersion(string UniqueID, string fpnTemplateVersion)
		{
			var Matched_templates = m_Templates.Where(x => string.Equals(UniqueID, x.UniqueID) && string.Equals(fpnTemplateVersion, x.FpnTemplateVersionNumber));

			// if more than one has the same UnqiueID, ask for the user's choice
			if (Matched_templates.Count() > 1)
			{
				List<cTemplate> matchedList = new List<cTemplate>();
				foreach (var template in Matched_templates)
				{
					matchedList.Add(template);
				}

				using (frmICDSelect f = new frmICDSelect(new ReadOnlyCollection<cTemplate>(matchedList)))
				{
					if (f.ShowDialog(this) == DialogResult.OK)
					{
						// user selected template
						m_Selected_template = f.Item;
						return m_Selected_template != null;
					}
					else
					{
						// user did not select item in dialog, assumed that user decided
						// not to use any already installed templates
						m_Selected_template = null;
						return true;
					}
				}
			}
			else
			{
				// found template
				m_Selected_template = Matched_templates.FirstOrDefault();
				return m_Selected_template != null;
			}
		}

		/// <summary>
		/// Linear scan with an ordinal, case-sensitive unique ID comparison; the first template
		/// with both values wins.
		/// </summary>
		private cTemplate Find_template(string UniqueID, string ModelNumber)
		{
			foreach (cTemplate template in m_Templates)
			{
				if (string.Equals(UniqueID, template.UniqueID) && template.Model.Equals(ModelNumber))
				{
					return template;
				}
			}
			return null;
		}


		/// <summary>
		/// Collects every model listed under the unique ID; uninstalling uses the count to choose
		/// between deleting the file and removing one model number.
		/// </summary>
		private System.Collections.ArrayList Get_models_by_UniqueID(string UniqueID)
		{
			ArrayList Models = new ArrayList();

			foreach (cTemplate template in m_Templates)
			{
				if (string.Equals(template.UniqueID, UniqueID))
				{
					Models.Add(template.Model);
				}
			}

			return Models;
		}

		/// <summary>
		/// Returns the first template in sorted list order that has the unique ID;
		/// Merge_new_template writes new model numbers into this file.
		/// </summary>
		private string Get_filename_by_UniqueID(string UniqueID)
		{
			foreach (cTemplate template in m_Templates)
			{
				if (string.Equals(template.UniqueID, UniqueID))
				{
					return template.Template_filename;
				}
			}
			return string.Empty;
		}

		/// <summary>
		/// Returns true when the template list was rebuilt, after a new file was copied in, models
		/// were merged, or all models were already present. Returns false when the edition or
		/// vendor test fails, the file lists no models, or the user declines; Browse_Click then
		/// uses the file without installing it.
		/// </summary>
		private bool Do_template_install(string Filename, ref cFilePath Installed_filename)
		{
			// open file and check that the IED is a supported vendor IED, generic icd file creation is not supported
			SCLLib.cSCL SCL = new SCLLib.cSCL(Filename);

			// don't install IEC edition deviations or templates of other vendors
			SCLLib.cIEDIdentification[] IED_Summary = SCL.GenerateIEDSummary();
			// Only files of the configured IEC edition and flagged MelrovexIED are installed.
			// Anything else returns false, and Browse_Click then falls back to using the file
			// directly.
			if ((int)SCL.Get_IEC_Edition() == Conversions.ToDouble(SettingsPropertyProxy.IEC_Edition) & IED_Summary[0].MelrovexIED)
			{
				bool Merge_required = false;
				// The unique ID is read under the file's own first IED name, while the listed
				// templates were read under DEFAULT_IED_NAME.
				string UniqueID = SCL.GetUniqueID(IED_Summary[0].IEDName);
				// This call also sets m_Selected_template and may ask the user to choose among
				// templates that share the ID.
				if (Match_template_by_UniqueID(UniqueID))
				{
					Merge_required = Merge_new_template(IED_Summary[0].ModelNumbers, UniqueID, Filename, ref Installed_filename);
				}
				else
				{
					Merge_required = Add_new_template(IED_Summary[0].ModelNumbers, Filename, ref Installed_filename);
				}

				// rebuild template list if it has been affected
				if (Merge_required)
				{
					m_Templates = Build_template_list();
				}

				return Merge_required;
			}
			return false;
		}

		/// <summary>
		/// Copies the file into the category folder of its first model number. When no folder
		/// starts with that number's first three characters, a folder named by those characters
		/// plus 'x' is created. The user is asked first unless the always-install setting is on.
		/// Existing files are never overwritten: if "abc.icd" exists, the copy is named "abc1.icd",
		/// then "abc2.icd" and so on.
		/// </summary>
		private bool Add_new_template(string[] Models, string Filename, ref cFilePath Installed_filename)
		{
			bool Status = false;
			DialogResult R = DialogResult.Yes;
			CheckState C = CheckState.Indeterminate;

			// make sure there is at least one model
			if (Models.Length == 0)
			{
				return false;
			}

			// display confirmation dialog if user doesn't want dialog not to be prompted again
			if (SettingsPropertyProxy.New_Always_install_templates == false)
			{
				R = cApplicationMessageBox.Show(NEW_MCL_INSTALL_TEMPLATE, MessageBoxButtons.YesNo, MessageBoxIcon.Question, NEW_MCL_INSTALL_ALWAYS, CheckState.Unchecked, ref C);
			}
			if (R == DialogResult.Yes)
			{
				// save dialog choice
				SettingsPropertyProxy.New_Always_install_templates = Conversions.ToBoolean(Interaction.IIf(C == CheckState.Checked, true, false));
				SettingsPropertyProxy.Settings.Save();

				// Find category folder 
				cFilePath Template_folder = Find_template_directory(Models[0]);
				if (string.IsNullOrEmpty(Template_folder.Value))
				{
					// if template category folder doesn't exist then create one
					string Category = Strings.Left(Models[0], 3) + Conversions.ToString('x');
					string template_directory = CTemplateFromRegistry.GetTemplateFromRegistry(SettingsPropertyProxy.IEC_Edition, false);
					Template_folder.Value = System.IO.Path.Combine(template_directory, Category);
					Directory.CreateDirectory(Template_folder.Value);
				}

				// copy new template to template script
				cFilePath Output_filename = new cFilePath(Path.Combine(Template_folder.Value, Path.GetFileName(Filename)));

				// get new file name and don't overwrite anything
				int count = 1;
				while (File.Exists(Output_filename.Value))
				{
					string Temp_filename = Path.GetFileNameWithoutExtension(Filename) + count.ToString() + Path.GetExtension(Filename);
					Output_filename.Value = Path.Combine(Template_folder.Value, Path.GetFileName(Temp_filename));
					count += 1;
				}

				File.Copy(Filename, Output_filename.Value);
				Installed_filename.Value = Output_filename.Value;

				Status = true;

			}

			return Status;
		}



		/// <summary>
		/// Marks which of the new file's models already appear under the same unique ID. Example:
		/// new models {A, B, C} and installed {A, C} give {true, false, true}, and if the user
		/// agrees, B is added to the file returned by Get_filename_by_UniqueID. Returns true when
		/// models were added or all were already installed, and false when the user declines.
		/// Installed_filename is set first, so Browse_Click can select the existing file.
		/// </summary>
		private bool Merge_new_template(string[] Template_models, string UniqueID, string Filename, ref cFilePath Installed_filename)
		{
			ArrayList Installed_template_models = Get_models_by_UniqueID(UniqueID);
			Installed_filename.Value = Get_filename_by_UniqueID(UniqueID);

			// see what models are not in installed template files (subset of all models in UniqueID group
			bool[] Matched_models = new bool[Template_models.GetUpperBound(0) + 1];
			int count = 0;
			foreach (string Template_model in Template_models)
			{
				foreach (string Model in Installed_template_models)
				{
					if (string.Equals(Template_model, Model))
					{
						Matched_models[count] = true;
						break;
					}
				}
				count += 1;
			}

			bool Matching_all_models = true;
			foreach (bool Matched_model in Matched_models)
			{
				if (Matched_model == false)
				{
					Matching_all_models = false;
				}
			}

			if (Matching_all_models == false)
			{
				if (cApplicationMessageBox.Show(NEW_MCL_MERGE_TEMPLATE, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
				{
					SCLLib.cSCL SCL = new SCLLib.cSCL(Installed_filename.Value);
					count = 0;
					foreach (bool Matched_model in Matched_models)
					{
						if (Matched_model == false)
						{
							SCL.AddModelNumber(DEFAULT_IED_NAME, Template_models[count]);
						}
						count += 1;
					}
					// model has been added, template is installed, return true so template list will be rebuilt
					return true;
				}
				return false;
			}

			else
			{
				// templates are already installed
				cApplicationMessageBox.Show(ERROR_NEW_TEMPLATE_ALREADY_INSTALLED, MessageBoxButtons.OK, MessageBoxIcon.Information);
				return true;
			}
		}

		/// <summary>
		/// Example: model "AB12C" is cut to "AB1" and matches a folder named "AB1x". Only the
		/// direct subfolders of the template folder are checked.
		/// </summary>
		private cFilePath Find_template_directory(string Model_number)
		{
			cFilePath Template_directory = new cFilePath();
			Model_number = Strings.Left(Model_number, 3);
			foreach (string Dir in Directory.GetDirectories(CTemplateFromRegistry.GetTemplateFromRegistry(SettingsPropertyProxy.IEC_Edition, false)))
			{
				cFilePath F = new cFilePath(Dir);
				// The prefix test ignores case.
				// The first matching folder wins, and "" is returned when none matches.
				if (F.Value.Substring(F.Value.LastIndexOf(@"\") + 1).StartsWith(Model_number, StringComparison.OrdinalIgnoreCase))
				{
					Template_directory.Value = F.Value;
					break;
				}
			}
			return Template_directory;
		}

		/// <summary>
		/// fPN mode treats a missing template folder as having no templates installed.
		/// </summary>
		private bool AreTemplatesInstalled()
		{
			return Directory.Exists(CTemplateFromRegistry.GetTemplateFromRegistry(SettingsPropertyProxy.IEC_Edition, false));
		}

		#endregion

		#region Custom class

		/// <summary>
		/// After the base rendering, paints the wizard tool strip with a vertical gradient and
		/// draws a one-pixel border around every button.
		/// </summary>
		internal class WizardRenderer : ToolStripProfessionalRenderer
		{
			protected override void Initialize(ToolStrip ts)
			{
				base.Initialize(ts);
			}

			protected override void OnRenderToolStripBackground(ToolStripRenderEventArgs e)
			{
				base.OnRenderToolStripBackground(e);
				e.Graphics.FillRectangle(new LinearGradientBrush(e.ToolStrip.ClientRectangle, ProfessionalColors.ToolStripGradientBegin, ProfessionalColors.ToolStripGradientEnd, 90f, true), e.AffectedBounds);
			}

			protected override void OnRenderButtonBackground(ToolStripItemRenderEventArgs e)
			{
				base.OnRenderButtonBackground(e);
				Graphics g = e.Graphics;

				// draw a border around each button
				Rectangle bounds = new Rectangle(0, 0, e.Item.Width - 1, e.Item.Height - 1);
				Pen borderPen = new Pen(ProfessionalColors.ToolStripBorder);
				g.DrawRectangle(borderPen, bounds);
			}
		}

		/// <summary>
		/// Holds a path. It is passed by ref so the
		/// install helpers can hand back the installed path.
		/// </summary>
		private class cFilePath
		{
			private string m_FilePath = string.Empty;

			public cFilePath()
			{
			}

			public cFilePath(string FilePath)
			{
				m_FilePath = FilePath;
			}

			/// <summary>
			/// The path as given, so it names the file also where file names are case-sensitive;
			/// template paths are compared ignoring case.
			/// </summary>
			public string Value
			{
				get
				{
					return m_FilePath;
				}
				set
				{
					m_FilePath = value;
				}
			}

			/// <summary>
			/// Reads and writes the same field as Value, so both properties see one stored path.
			/// </summary>
			public string OrginalValue
			{
				get
				{
					return m_FilePath;
				}
				set
				{
					m_FilePath = value;
				}
			}

		}

		/// <summary>
		/// One entry per model number of a template file, so several entries can share a file and a
		/// unique ID. Product holds the category built from the model number, and HasPriority marks
		/// files found in the opened SCD folder.
		/// </summary>
		internal class cTemplate
		{

			string m_Product;
			string m_Model;
			cFilePath m_Template_file;
			string m_Type;
			string m_Description;
			string m_ConfigVer;
			string m_UniqueID;
			string m_FlexibleFPNVersion;
			string m_FpnTemplateVersionNumber;
			// whether the template should be prioritized compared to other templates of the same model number
			bool m_HasPriority;


			public cTemplate(string Product, string Model, string Template_file)
			{
				m_Product = Product;
				m_Model = Model;
				m_Template_file = new cFilePath(Template_file);
			}

			public string Product
			{
				get
				{
					return m_Product;
				}
				set
				{
					m_Product = value;
				}
			}

			public string Model
			{
				get
				{
					return m_Model;
				}
				set
				{
					m_Model = value;
				}
			}

			public string Type
			{
				get
				{
					return m_Type;
				}
				set
				{
					m_Type = value;
				}
			}

			public string Description
			{
				get
				{
					return m_Description;
				}
				set
				{
					m_Description = value;
				}
			}

			public string ConfigVer
			{
				get
				{
					return m_ConfigVer;
				}
				set
				{
					m_ConfigVer = value;
				}
			}

			public string Template_filename
			{
				get
				{
					return m_Template_file.Value;
				}
				set
				{
					m_Template_file.Value = value;
				}
			}

			public string Template_OrignalFilename
			{
				get
				{
					return m_Template_file.OrginalValue;
				}
				set
				{
					m_Template_file.OrginalValue = value;
				}
			}

			public string UniqueID
			{
				get
				{
					return m_UniqueID;
				}
				set
				{
					m_UniqueID = value;
				}
			}

			public string FlexibleFPNVersion
			{
				get
				{
					return m_FlexibleFPNVersion;
				}
				set
				{
					m_FlexibleFPNVersion = value;
				}
			}

			public string FpnTemplateVersionNumber
			{
				get
				{
					return m_FpnTemplateVersionNumber;
				}
				set
				{
					m_FpnTemplateVersionNumber = value;
				}
			}

			public bool HasPriority
			{
				get
				{
					return m_HasPriority;
				}
				set
				{
					m_HasPriority = value;
				}
			}

		} // end cTemplate

		/// <summary>
		/// Orders templates by Product, Type and Model joined into one string and compared with the
		/// current culture. Example: "AB1x" + "T1" + "AB12C" sorts before "AB1x" + "T2" + "AB10A".
		/// </summary>
		private class cTemplateSorter : System.Collections.Generic.IComparer<cTemplate>
		{

			public int Compare(cTemplate x, cTemplate y)
			{
				string Item_x = x.Product + x.Type + x.Model;
				string Item_y = y.Product + y.Type + y.Model;
				return string.Compare(Item_x, Item_y);
			}
		}

		#endregion

		#region Browse Blinking

		// blink the browse button when no templates are listed
		private void ActivateBrowseBlinkingTimer(bool val)
		{
			// Disabling only stops the ticks; the button keeps whichever color the last tick set.
			BrowseBlinkingTimer.Enabled = val;
		}

		bool buttonColorSwitch = false;
		/// <summary>
		/// Alternates on every tick, at the 500 ms interval set in InitializeComponent, between
		/// ControlLight and the Cancel button's color.
		/// </summary>
		private void BrowseBlinkingTimer_Tick(object sender, System.EventArgs e)
		{
			this.Browse_ToolStripButton.BackColor = buttonColorSwitch ? SystemColors.ControlLight : this.Cancel_ToolStripButton.BackColor;
			buttonColorSwitch = !buttonColorSwitch;
		}

		#endregion

		#region Windows Form Designer generated code

		private System.ComponentModel.IContainer components;
		internal TreeListView tvlTemplates;
		private TableLayoutPanel TableLayoutPanel1;
		private Label Label1;
		private ImageList IED_Images;
		internal gWatermarkTextBox.WatermarkTextbox txtFilter;
		internal ContextMenuStrip ctxmTemplates;
		internal ToolStripMenuItem ctxmSelect_template;
		private ToolStripSeparator ToolStripSeparator1;
		internal ToolStripMenuItem ctxm_UninstallTemplate;
		private ToolStrip Wizard_ToolStrip;
		internal ToolStripButton Select_ToolStripButton;
		internal ToolStripButton Cancel_ToolStripButton;
		internal ToolStripButton Browse_ToolStripButton;
		private ToolStripSeparator ToolStripSeparator2;
		internal Label lblTemplateInfo;
		private HelpProvider MyHelpProvider;
		private RichTextBox rtfSummary;
		private System.Windows.Forms.Timer BrowseBlinkingTimer;

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Lays out a three-column, eight-row table: title label, filter box in the middle column,
		/// the template tree in a 55% row, the info label, the summary in a 45% row and the tool
		/// strip at the bottom. IED_Images gets two 16×16 images keyed "Clear" and "IED", which
		/// Display_templates looks up by key.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			ToggleColumnHeader toggleColumnHeader1 = new ToggleColumnHeader();
			ToggleColumnHeader toggleColumnHeader2 = new ToggleColumnHeader();
			ToggleColumnHeader toggleColumnHeader3 = new ToggleColumnHeader();
			ToggleColumnHeader toggleColumnHeader4 = new ToggleColumnHeader();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmNewMCL));
			this.TableLayoutPanel1 = new TableLayoutPanel();
			this.rtfSummary = new RichTextBox();
			this.tvlTemplates = new TreeListView();
			this.ctxmTemplates = new ContextMenuStrip(this.components);
			this.ctxmSelect_template = new ToolStripMenuItem();
			this.ToolStripSeparator1 = new ToolStripSeparator();
			this.ctxm_UninstallTemplate = new ToolStripMenuItem();
			this.IED_Images = new ImageList(this.components);
			this.Label1 = new Label();
			this.txtFilter = new gWatermarkTextBox.WatermarkTextbox();
			this.Wizard_ToolStrip = new ToolStrip();
			this.Select_ToolStripButton = new ToolStripButton();
			this.Cancel_ToolStripButton = new ToolStripButton();
			this.Browse_ToolStripButton = new ToolStripButton();
			this.ToolStripSeparator2 = new ToolStripSeparator();
			this.lblTemplateInfo = new Label();
			this.MyHelpProvider = new HelpProvider();
			this.BrowseBlinkingTimer = new System.Windows.Forms.Timer(this.components);
			this.TableLayoutPanel1.SuspendLayout();
			this.ctxmTemplates.SuspendLayout();
			this.Wizard_ToolStrip.SuspendLayout();
			this.SuspendLayout();
			// 
			// TableLayoutPanel1
			// 
			this.TableLayoutPanel1.BackColor = Color.Transparent;
			this.TableLayoutPanel1.ColumnCount = 3;
			this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 19.96727F));
			this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 65.95744F));
			this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 14.07529F));
			this.TableLayoutPanel1.Controls.Add(this.rtfSummary, 0, 6);
			this.TableLayoutPanel1.Controls.Add(this.tvlTemplates, 0, 3);
			this.TableLayoutPanel1.Controls.Add(this.Label1, 0, 0);
			this.TableLayoutPanel1.Controls.Add(this.txtFilter, 1, 1);
			this.TableLayoutPanel1.Controls.Add(this.Wizard_ToolStrip, 0, 7);
			this.TableLayoutPanel1.Controls.Add(this.lblTemplateInfo, 0, 5);
			this.TableLayoutPanel1.Dock = DockStyle.Fill;
			this.TableLayoutPanel1.Location = new Point(0, 0);
			this.TableLayoutPanel1.Name = "TableLayoutPanel1";
			this.TableLayoutPanel1.RowCount = 8;
			this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
			this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 31F));
			this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 9F));
			this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 55F));
			this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 10F));
			this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
			this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 45F));
			this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
			this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
			this.TableLayoutPanel1.Size = new Size(610, 513);
			this.TableLayoutPanel1.TabIndex = 1;
			// 
			// rtfSummary
			// 
			this.rtfSummary.BorderStyle = BorderStyle.None;
			this.TableLayoutPanel1.SetColumnSpan(this.rtfSummary, 3);
			this.rtfSummary.Dock = DockStyle.Fill;
			this.rtfSummary.Location = new Point(3, 311);
			this.rtfSummary.Name = "rtfSummary";
			this.rtfSummary.ReadOnly = true;
			this.rtfSummary.Size = new Size(604, 168);
			this.rtfSummary.TabIndex = 0;
			this.rtfSummary.Text = "";
			// 
			// tvlTemplates
			// 
			this.tvlTemplates.BackColor = SystemColors.Window;
			this.tvlTemplates.CaptureFocusClick = true;
			toggleColumnHeader1.Hovered = false;
			toggleColumnHeader1.Image = null;
			toggleColumnHeader1.Index = 0;
			toggleColumnHeader1.Pressed = false;
			toggleColumnHeader1.ScaleStyle = ColumnScaleStyle.Slide;
			toggleColumnHeader1.Selected = false;
			toggleColumnHeader1.Text = "Product variant";
			toggleColumnHeader1.TextAlign = HorizontalAlignment.Left;
			toggleColumnHeader1.Visible = true;
			toggleColumnHeader1.Width = 185;
			toggleColumnHeader2.Hovered = false;
			toggleColumnHeader2.Image = null;
			toggleColumnHeader2.Index = 0;
			toggleColumnHeader2.Pressed = false;
			toggleColumnHeader2.ScaleStyle = ColumnScaleStyle.Slide;
			toggleColumnHeader2.Selected = false;
			toggleColumnHeader2.Text = "Type";
			toggleColumnHeader2.TextAlign = HorizontalAlignment.Left;
			toggleColumnHeader2.Visible = true;
			toggleColumnHeader2.Width = 55;
			toggleColumnHeader3.Hovered = false;
			toggleColumnHeader3.Image = null;
			toggleColumnHeader3.Index = 0;
			toggleColumnHeader3.Pressed = false;
			toggleColumnHeader3.ScaleStyle = ColumnScaleStyle.Slide;
			toggleColumnHeader3.Selected = false;
			toggleColumnHeader3.Text = "Description";
			toggleColumnHeader3.TextAlign = HorizontalAlignment.Left;
			toggleColumnHeader3.Visible = true;
			toggleColumnHeader3.Width = 270;
			toggleColumnHeader4.Hovered = false;
			toggleColumnHeader4.Image = null;
			toggleColumnHeader4.Index = 0;
			toggleColumnHeader4.Pressed = false;
			toggleColumnHeader4.ScaleStyle = ColumnScaleStyle.Slide;
			toggleColumnHeader4.Selected = false;
			toggleColumnHeader4.Text = "Config version";
			toggleColumnHeader4.TextAlign = HorizontalAlignment.Left;
			toggleColumnHeader4.Visible = true;
			this.tvlTemplates.Columns.AddRange(new ToggleColumnHeader[] {
				toggleColumnHeader1,
				toggleColumnHeader2,
				toggleColumnHeader3,
				toggleColumnHeader4});
			this.tvlTemplates.ColumnSortColor = Color.Gainsboro;
			this.TableLayoutPanel1.SetColumnSpan(this.tvlTemplates, 3);
			this.tvlTemplates.ColumnTrackColor = Color.WhiteSmoke;
			this.tvlTemplates.ContextMenuStrip = this.ctxmTemplates;
			this.tvlTemplates.Dock = DockStyle.Fill;
			this.tvlTemplates.GridLineColor = Color.WhiteSmoke;
			this.tvlTemplates.GridLines = true;
			this.tvlTemplates.HeaderMenu = null;
			this.tvlTemplates.HideSelection = false;
			this.tvlTemplates.ItemHeight = 20;
			this.tvlTemplates.ItemMenu = null;
			this.tvlTemplates.LabelEdit = false;
			this.tvlTemplates.Location = new Point(3, 68);
			this.tvlTemplates.Name = "_tvlTemplates";
			this.tvlTemplates.RowSelectColor = SystemColors.Highlight;
			this.tvlTemplates.RowSelectNoFocusColor = SystemColors.Highlight;
			this.tvlTemplates.RowTrackColor = Color.WhiteSmoke;
			this.tvlTemplates.ShowLines = true;
			this.tvlTemplates.ShowRootLines = true;
			this.tvlTemplates.Size = new Size(604, 207);
			this.tvlTemplates.SmallImageList = this.IED_Images;
			this.tvlTemplates.StateImageList = null;
			this.tvlTemplates.TabIndex = 1;
			this.tvlTemplates.VisualStyles = true;
			this.tvlTemplates.SelectedItemChanged += new System.EventHandler(this.tvlTemplates_SelectedItemChanged);
			this.tvlTemplates.NodeDoubleClicked += new System.EventHandler(this.tvlTemplates_MouseDoubleClick);
			this.tvlTemplates.GotFocus += new System.EventHandler(this.tvlTemplates_GotFocus);
			// 
			// ctxmTemplates
			// 
			this.ctxmTemplates.AllowMerge = false;
			this.ctxmTemplates.Items.AddRange(new ToolStripItem[] {
				this.ctxmSelect_template,
				this.ToolStripSeparator1,
				this.ctxm_UninstallTemplate});
			this.ctxmTemplates.Name = "_ctxmTemplates";
			this.ctxmTemplates.Size = new Size(171, 54);
			this.ctxmTemplates.Opening += new System.ComponentModel.CancelEventHandler(this.ctxmTemplates_Opening);
			// 
			// ctxmSelect_template
			// 
			this.ctxmSelect_template.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
			this.ctxmSelect_template.ImageTransparentColor = Color.White;
			this.ctxmSelect_template.Name = "_ctxmSelect_template";
			this.ctxmSelect_template.Size = new Size(170, 22);
			this.ctxmSelect_template.Text = "&Select template";
			this.ctxmSelect_template.ToolTipText = "Selects the ICD file for creating a new device configuration";
			this.ctxmSelect_template.Click += new System.EventHandler(this.ctxmSelect_template_Click);
			// 
			// ToolStripSeparator1
			// 
			this.ToolStripSeparator1.Name = "ToolStripSeparator1";
			this.ToolStripSeparator1.Size = new Size(167, 6);
			// 
			// ctxm_UninstallTemplate
			// 
			this.ctxm_UninstallTemplate.Name = "_ctxm_UninstallTemplate";
			this.ctxm_UninstallTemplate.Size = new Size(170, 22);
			this.ctxm_UninstallTemplate.Text = "&Uninstall template";
			this.ctxm_UninstallTemplate.ToolTipText = "Uninstalls the selected template so it is no longer available for selection";
			this.ctxm_UninstallTemplate.Click += new System.EventHandler(this.ctxm_UninstallTemplate_Click);
			// 
			// IED_Images
			// 
			// the list's pictures (plain, one for each key below)
			this.IED_Images.Images.AddRange(new Image[] { new Bitmap(16, 16), new Bitmap(16, 16) });
			this.IED_Images.TransparentColor = Color.Transparent;
			this.IED_Images.Images.SetKeyName(0, "Clear");
			this.IED_Images.Images.SetKeyName(1, "IED");
			// 
			// Label1
			// 
			this.Label1.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			this.Label1.AutoSize = true;
			this.TableLayoutPanel1.SetColumnSpan(this.Label1, 3);
			this.Label1.Font = new Font("Microsoft Sans Serif", 9.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
			this.Label1.Location = new Point(3, 9);
			this.Label1.Name = "Label1";
			this.Label1.Size = new Size(237, 16);
			this.Label1.TabIndex = 10;
			this.Label1.Text = "   Select template using model number:";
			// 
			// txtFilter
			// 
			this.txtFilter.CharacterCasing = CharacterCasing.Upper;
			this.txtFilter.ClearWatermarkOnFocus = false;
			this.txtFilter.Dock = DockStyle.Fill;
			this.txtFilter.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
			this.MyHelpProvider.SetHelpKeyword(this.txtFilter, "templatefilter.html");
			this.MyHelpProvider.SetHelpNavigator(this.txtFilter, HelpNavigator.Topic);
			this.txtFilter.Location = new Point(124, 28);
			this.txtFilter.MaxLength = 65;
			this.txtFilter.Name = "_txtFilter";
			this.MyHelpProvider.SetShowHelp(this.txtFilter, true);
			this.txtFilter.Size = new Size(396, 26);
			this.txtFilter.TabIndex = 0;
			this.txtFilter.Watermark = "Enter model number to filter available templates...";
			this.txtFilter.WatermarkColor = SystemColors.GrayText;
			this.txtFilter.WatermarkStyle = FontStyle.Italic;
			this.txtFilter.WordWrap = false;
			this.txtFilter.KeyUp += new KeyEventHandler(this.txtFilter_KeyUp);
			// 
			// Wizard_ToolStrip
			// 
			this.Wizard_ToolStrip.AllowMerge = false;
			this.Wizard_ToolStrip.AutoSize = false;
			this.TableLayoutPanel1.SetColumnSpan(this.Wizard_ToolStrip, 3);
			this.Wizard_ToolStrip.Dock = DockStyle.Fill;
			this.Wizard_ToolStrip.GripStyle = ToolStripGripStyle.Hidden;
			this.Wizard_ToolStrip.Items.AddRange(new ToolStripItem[] {
				this.Select_ToolStripButton,
				this.Cancel_ToolStripButton,
				this.Browse_ToolStripButton,
				this.ToolStripSeparator2});
			this.Wizard_ToolStrip.Location = new Point(0, 482);
			this.Wizard_ToolStrip.Name = "Wizard_ToolStrip";
			this.Wizard_ToolStrip.Size = new Size(610, 31);
			this.Wizard_ToolStrip.Stretch = true;
			this.Wizard_ToolStrip.TabIndex = 2;
			this.Wizard_ToolStrip.TabStop = true;
			// 
			// Select_ToolStripButton
			// 
			this.Select_ToolStripButton.Alignment = ToolStripItemAlignment.Right;
			this.Select_ToolStripButton.AutoSize = false;
			this.Select_ToolStripButton.BackColor = Color.Transparent;
			this.Select_ToolStripButton.DisplayStyle = ToolStripItemDisplayStyle.Text;
			this.Select_ToolStripButton.Enabled = false;
			this.Select_ToolStripButton.ImageTransparentColor = Color.Magenta;
			this.Select_ToolStripButton.Name = "_Select_ToolStripButton";
			this.Select_ToolStripButton.Size = new Size(82, 28);
			this.Select_ToolStripButton.Text = "Select";
			this.Select_ToolStripButton.ToolTipText = "Select template to create a new device configuration";
			this.Select_ToolStripButton.Click += new System.EventHandler(this.Select_ToolStripButton_Click);
			// 
			// Cancel_ToolStripButton
			// 
			this.Cancel_ToolStripButton.Alignment = ToolStripItemAlignment.Right;
			this.Cancel_ToolStripButton.AutoSize = false;
			this.Cancel_ToolStripButton.DisplayStyle = ToolStripItemDisplayStyle.Text;
			this.Cancel_ToolStripButton.ImageTransparentColor = Color.Magenta;
			this.Cancel_ToolStripButton.Margin = new Padding(0, 1, 3, 2);
			this.Cancel_ToolStripButton.Name = "_Cancel_ToolStripButton";
			this.Cancel_ToolStripButton.Size = new Size(82, 28);
			this.Cancel_ToolStripButton.Text = "Cancel";
			this.Cancel_ToolStripButton.ToolTipText = "Cancel new device configuration creation";
			this.Cancel_ToolStripButton.Click += new System.EventHandler(this.Cancel_ToolStripButton_Click);
			// 
			// Browse_ToolStripButton
			// 
			this.Browse_ToolStripButton.DisplayStyle = ToolStripItemDisplayStyle.Text;
			this.Browse_ToolStripButton.ImageTransparentColor = Color.Magenta;
			this.Browse_ToolStripButton.Margin = new Padding(6, 1, 0, 2);
			this.Browse_ToolStripButton.Name = "_Browse_ToolStripButton";
			this.Browse_ToolStripButton.Size = new Size(112, 28);
			this.Browse_ToolStripButton.Text = "Browse for external";
			this.Browse_ToolStripButton.ToolTipText = "Browse for external ICD template file";
			this.Browse_ToolStripButton.Click += new System.EventHandler(this.Browse_Click);
			// 
			// ToolStripSeparator2
			// 
			this.ToolStripSeparator2.Alignment = ToolStripItemAlignment.Right;
			this.ToolStripSeparator2.AutoSize = false;
			this.ToolStripSeparator2.Margin = new Padding(0, 0, 10, 0);
			this.ToolStripSeparator2.Name = "ToolStripSeparator2";
			this.ToolStripSeparator2.Size = new Size(6, 31);
			// 
			// lblTemplateInfo
			// 
			this.lblTemplateInfo.BackColor = Color.Gray;
			this.TableLayoutPanel1.SetColumnSpan(this.lblTemplateInfo, 3);
			this.lblTemplateInfo.Dock = DockStyle.Fill;
			this.lblTemplateInfo.ImageAlign = ContentAlignment.BottomRight;
			this.lblTemplateInfo.Location = new Point(3, 288);
			this.lblTemplateInfo.Name = "_lblTemplateInfo";
			this.lblTemplateInfo.Size = new Size(604, 20);
			this.lblTemplateInfo.TabIndex = 12;
			this.lblTemplateInfo.Text = "Template information";
			this.lblTemplateInfo.TextAlign = ContentAlignment.BottomLeft;
			this.lblTemplateInfo.Paint += new PaintEventHandler(this.lblTemplateInfo_Paint);
			// 
			// BrowseBlinkingTimer
			// 
			this.BrowseBlinkingTimer.Interval = 500;
			this.BrowseBlinkingTimer.Tick += new System.EventHandler(this.BrowseBlinkingTimer_Tick);
			// 
			// frmNewMCL
			// 
			this.AutoScaleDimensions = new SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.BackgroundImageLayout = ImageLayout.Stretch;
			this.ClientSize = new Size(610, 513);
			this.Controls.Add(this.TableLayoutPanel1);
			this.HelpButton = true;
			this.MyHelpProvider.SetHelpKeyword(this, "templateicdfiles.html");
			this.MyHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new Size(334, 304);
			this.Name = "frmNewMCL";
			this.MyHelpProvider.SetShowHelp(this, true);
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.SizeGripStyle = SizeGripStyle.Show;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Select Template using Model Number....";
			this.TableLayoutPanel1.ResumeLayout(false);
			this.TableLayoutPanel1.PerformLayout();
			this.ctxmTemplates.ResumeLayout(false);
			this.Wizard_ToolStrip.ResumeLayout(false);
			this.Wizard_ToolStrip.PerformLayout();
			this.ResumeLayout(false);
		}

		#endregion

	} // end frmNewMCL
} // end namespace
