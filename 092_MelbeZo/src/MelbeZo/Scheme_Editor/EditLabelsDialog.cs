/*
 * Shows a modal dialog where the user edits the texts of a set of diagram TextNode objects, using
 * one of several layouts chosen by a teEditLabelsDialogVersion value. The constructor builds every
 * control, localizes the captions and caps input lengths. It then copies the node texts into the
 * text boxes of that version's panel, shows only that panel and shrinks the form to fit it. The
 * node array is kept by reference, and each version reads and writes fixed indices in it. OK and
 * Cancel only set DialogResult and close; node texts change only when UpdateTextNodes is called
 * afterwards, which copies the boxes back into the same indices.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace MelbeZo.Scheme_Editor
{
	/// <summary>
	/// Summary description for EditLabelsDialog.
	/// </summary>
	public class EditLabelsDialog : Form
	{
		/// <summary>
		/// Length cap of 8 characters, applied to the CB and CT boxes and to the isolator boxes of
		/// the feeder group versions.
		/// </summary>
		private const int Q_CB_CT_NAME_LENGTH_MAX = 8;
		/// <summary>
		/// Evaluates to 14 and caps only the two isolator boxes of the three TieGrp2Isolators
		/// versions.
		/// </summary>
		private const int QQ_NAME_LENGTH_MAX = 18-4;
		/// <summary>
		/// Length cap of 18 characters for the group label boxes of all versions and for the busbar
		/// label box.
		/// </summary>
		private const int BB_TG_FG_NAME_LENGTH_MAX = 18;
		/// <summary>
		/// Set once in the constructor and read again by ChangeLanguage and UpdateTextNodes, so
		/// both of them follow the same layout that was chosen at construction.
		/// </summary>
		private teEditLabelsDialogVersion dialogVersion;
		/// <summary>
		/// The caller's array itself, not a copy, so UpdateTextNodes writes straight into the
		/// caller's nodes. Index 0 is always the group label, and the other indices depend on the
		/// version (see the constructor switch).
		/// </summary>
		private Syncfusion.Windows.Forms.Diagram.TextNode[] editedTextNodes;
		/// <summary>
		/// Passed to Dispose; InitializeComponent never assigns it, so it stays null unless other
		/// code sets it.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		/// <summary>
		/// Each version has its own TableLayoutPanel of label/text box pairs. All of them start
		/// hidden at the same spot, and only one is ever made visible.
		/// </summary>
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanelFdrGrp2Isolators;
		private System.Windows.Forms.Label lblFdrGrp2Isolators_Iso1;
		private System.Windows.Forms.Label lblFdrGrp2Isolators_Iso2;
		private System.Windows.Forms.Label lblFdrGrp2Isolators_CB;
		private System.Windows.Forms.Label lblFdrGrp2Isolators_CT;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button btnCancel;
		public System.Windows.Forms.Label lblFdrGrp2Isolators_Label;
		private System.Windows.Forms.Label lblBusbar_Label;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanelBusbar;
		private System.Windows.Forms.TextBox txtFdrGrp2Isolators_Label;
		private System.Windows.Forms.TextBox txtBusbar_Label;
		private System.Windows.Forms.TextBox txtFdrGrp2Isolators_CT;
		private System.Windows.Forms.TextBox txtFdrGrp2Isolators_CB;
		private System.Windows.Forms.TextBox txtFdrGrp2Isolators_Iso2;
		private System.Windows.Forms.TextBox txtFdrGrp2Isolators_Iso1;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanelTieGrp2Isolators1CB2CT;
		private System.Windows.Forms.Label lblTieGrp2Isolators1CB2CT_Iso1;
		private System.Windows.Forms.Label lblTieGrp2Isolators1CB2CT_Iso2;
		private System.Windows.Forms.Label lblTieGrp2Isolators1CB2CT_CB;
		private System.Windows.Forms.Label lblTieGrp2Isolators1CB2CT_CT1;
		public System.Windows.Forms.Label lblTieGrp2Isolators1CB2CT_CT2;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB2CT_CT1;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB2CT_CB;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB2CT_Iso2;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB2CT_Iso1;
		public System.Windows.Forms.Label lblTieGrp2Isolators1CB2CT_Label;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB2CT_CT2;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB2CT_Label;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanelTieGrp2Isolators1CB1CT;
		public System.Windows.Forms.Label lblTieGrp2Isolators1CB1CT_Label;
		private System.Windows.Forms.Label lblTieGrp2Isolators1CB1CT_Iso1;
		private System.Windows.Forms.Label lblTieGrp2Isolators1CB1CT_Iso2;
		private System.Windows.Forms.Label lblTieGrp2Isolators1CB1CT_CB;
		private System.Windows.Forms.Label lblTieGrp2Isolators1CB1CT_CT;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB1CT_CT;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB1CT_CB;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB1CT_Iso2;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB1CT_Iso1;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB1CT_Label;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanelTieGrp2Isolators1CB;
		public System.Windows.Forms.Label lblTieGrp2Isolators1CB_Label;
		private System.Windows.Forms.Label lblTieGrp2Isolators1CB_Iso1;
		private System.Windows.Forms.Label lblTieGrp2Isolators1CB_Iso2;
		private System.Windows.Forms.Label lblTieGrp2Isolators1CB_CB;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB_CB;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB_Iso2;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB_Iso1;
		private System.Windows.Forms.TextBox txtTieGrp2Isolators1CB_Label;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanelTieGrp1CB;
		public System.Windows.Forms.Label lblTieGrp1CB_Label;
		private System.Windows.Forms.Label lblTieGrp1CB_CB;
		private System.Windows.Forms.TextBox txtTieGrp1CB_CB;
		private System.Windows.Forms.TextBox txtTieGrp1CB_Label;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanelTieGrp1Isolator;
		public System.Windows.Forms.Label lblTieGrp1Isolator_Label;
		private System.Windows.Forms.Label lblTieGrp1Isolator_Iso;
		private System.Windows.Forms.TextBox txtTieGrp1Isolator_Iso;
		private System.Windows.Forms.TextBox txtTieGrp1Isolator_Label;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanelFdrGrp1Isolator;
		private System.Windows.Forms.Label lblFdrGrp1Isolator_Iso;
		private System.Windows.Forms.Label lblFdrGrp1Isolator_CB;
		private System.Windows.Forms.Label lblFdrGrp1Isolator_CT;
		public System.Windows.Forms.Label lblFdrGrp1Isolator_Label;
		private System.Windows.Forms.TextBox txtFdrGrp1Isolator_Label;
		private System.Windows.Forms.TextBox txtFdrGrp1Isolator_CT;
		private System.Windows.Forms.TextBox txtFdrGrp1Isolator_CB;
		private System.Windows.Forms.TextBox txtFdrGrp1Isolator_Iso;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanelFdrGrpNoIsolator;
		private System.Windows.Forms.Label lblFdrGrpNoIsolator_CB;
		private System.Windows.Forms.Label lblFdrGrpNoIsolator_CT;
		public System.Windows.Forms.Label lblFdrGrpNoIsolator_Label;
		private System.Windows.Forms.TextBox txtFdrGrpNoIsolator_Label;
		private System.Windows.Forms.TextBox txtFdrGrpNoIsolator_CT;
		private System.Windows.Forms.TextBox txtFdrGrpNoIsolator_CB;
		/// <summary>
		/// Holds the OK and Cancel buttons; ChangeProperties moves it so that it sits under
		/// whichever panel is shown.
		/// </summary>
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanelOkCancel;

		/// <summary>
		/// Constructor, Creates the dialog
		/// </summary>
		/// <param name="eEditLabelsDialogVersion">
		/// The version of the dialog to be used
		/// </param>
		/// <param name="textNodesToModify">
		/// The textnodes to be modified
		/// </param>
		public EditLabelsDialog(teEditLabelsDialogVersion eEditLabelsDialogVersion,
			Syncfusion.Windows.Forms.Diagram.TextNode[] textNodesToModify)
		{
			// Must come first, because every later step sets properties on controls that this call
			// creates.
			this.InitializeComponent();

			//set the version of the dialog
			this.dialogVersion = eEditLabelsDialogVersion;

			//the textnodes to modify from the user
			this.editedTextNodes = textNodesToModify;

			//Change language
			this.ChangeLanguage() ;

			//Set the maximum lengh of each userinput the user can give in each of the textboxes
			this.SetMaximumLenthOfEachLabel() ;

			// Fills the boxes from fixed array slots: 0 is the label, 1 the CB and 2 the CT (CT1).
			// For feeder groups, 3 and 4 are isolators. For tie groups, 3 is CT2 and 4 and 5 are
			// isolators. The array must be long enough for the highest slot a version reads, or an
			// IndexOutOfRangeException is thrown. The second argument to ChangeProperties is the
			// number of boxes shown.
			switch(eEditLabelsDialogVersion)
			{
				// Three boxes, reading slots 0 to 2, so at least 3 nodes are needed.
				case teEditLabelsDialogVersion.FdrGrpNoIsolator:
					this.txtFdrGrpNoIsolator_Label.Text = this.editedTextNodes[0].Text;
					this.txtFdrGrpNoIsolator_CB.Text    = this.editedTextNodes[1].Text;
					this.txtFdrGrpNoIsolator_CT.Text    = this.editedTextNodes[2].Text;

					this.ChangeProperties(this.tableLayoutPanelFdrGrpNoIsolator, 3);
					break;
				case teEditLabelsDialogVersion.FdrGrp1Isolator:
					this.txtFdrGrp1Isolator_Label.Text = this.editedTextNodes[0].Text;
					this.txtFdrGrp1Isolator_CB.Text    = this.editedTextNodes[1].Text;
					this.txtFdrGrp1Isolator_CT.Text    = this.editedTextNodes[2].Text;
					this.txtFdrGrp1Isolator_Iso.Text   = this.editedTextNodes[3].Text;

					this.ChangeProperties(this.tableLayoutPanelFdrGrp1Isolator, 4);
					break;
				case teEditLabelsDialogVersion.FdrGrp2Isolators:
					this.txtFdrGrp2Isolators_Label.Text = this.editedTextNodes[0].Text;
					this.txtFdrGrp2Isolators_CB.Text    = this.editedTextNodes[1].Text;
					this.txtFdrGrp2Isolators_CT.Text    = this.editedTextNodes[2].Text;
					this.txtFdrGrp2Isolators_Iso1.Text  = this.editedTextNodes[3].Text;
					this.txtFdrGrp2Isolators_Iso2.Text  = this.editedTextNodes[4].Text;

					this.ChangeProperties(this.tableLayoutPanelFdrGrp2Isolators, 5);
					break;
				// Only slots 0 and 4 are read, skipping 1 to 3, so the array still needs at least
				// 5 nodes even though only two boxes are shown.
				case teEditLabelsDialogVersion.TieGrp1Isolator:
					this.txtTieGrp1Isolator_Label.Text = this.editedTextNodes[0].Text;
					this.txtTieGrp1Isolator_Iso.Text   = this.editedTextNodes[4].Text;

					this.ChangeProperties(this.tableLayoutPanelTieGrp1Isolator, 2);
					break;
				case teEditLabelsDialogVersion.TieGrp1CB:
					this.txtTieGrp1CB_Label.Text = this.editedTextNodes[0].Text;
					this.txtTieGrp1CB_CB.Text    = this.editedTextNodes[1].Text;

					this.ChangeProperties(this.tableLayoutPanelTieGrp1CB, 2);
					break;
				// Reads slots 0, 1, 4 and 5, leaving 2 and 3 untouched, so 6 nodes are required.
				case teEditLabelsDialogVersion.TieGrp2Isolators1CB:
					this.txtTieGrp2Isolators1CB_Label.Text = this.editedTextNodes[0].Text;
					this.txtTieGrp2Isolators1CB_CB.Text    = this.editedTextNodes[1].Text;
					this.txtTieGrp2Isolators1CB_Iso1.Text  = this.editedTextNodes[4].Text;
					this.txtTieGrp2Isolators1CB_Iso2.Text  = this.editedTextNodes[5].Text;

					this.ChangeProperties(this.tableLayoutPanelTieGrp2Isolators1CB, 4);
					break;
				case teEditLabelsDialogVersion.TieGrp2Isolators1CB1CT:
					this.txtTieGrp2Isolators1CB1CT_Label.Text = this.editedTextNodes[0].Text;
					this.txtTieGrp2Isolators1CB1CT_CB.Text    = this.editedTextNodes[1].Text;
					this.txtTieGrp2Isolators1CB1CT_CT.Text    = this.editedTextNodes[2].Text;
					this.txtTieGrp2Isolators1CB1CT_Iso1.Text  = this.editedTextNodes[4].Text;
					this.txtTieGrp2Isolators1CB1CT_Iso2.Text  = this.editedTextNodes[5].Text;

					this.ChangeProperties(this.tableLayoutPanelTieGrp2Isolators1CB1CT, 5);
					break;
				// The only version that uses all six slots 0 to 5, and the one whose size matches
				// the designer layout, so ChangeProperties does not shrink the form.
				case teEditLabelsDialogVersion.TieGrp2Isolators1CB2CT:
					this.txtTieGrp2Isolators1CB2CT_Label.Text = this.editedTextNodes[0].Text;
					this.txtTieGrp2Isolators1CB2CT_CB.Text    = this.editedTextNodes[1].Text;
					this.txtTieGrp2Isolators1CB2CT_CT1.Text   = this.editedTextNodes[2].Text;
					this.txtTieGrp2Isolators1CB2CT_CT2.Text   = this.editedTextNodes[3].Text;
					this.txtTieGrp2Isolators1CB2CT_Iso1.Text  = this.editedTextNodes[4].Text;
					this.txtTieGrp2Isolators1CB2CT_Iso2.Text  = this.editedTextNodes[5].Text;

					this.ChangeProperties(this.tableLayoutPanelTieGrp2Isolators1CB2CT, 6);
					break;

				// A single box from slot 0; UpdateTextNodes treats this node specially because of
				// its ReadOnly flag.
				case teEditLabelsDialogVersion.Busbar:
					this.txtBusbar_Label.Text = this.editedTextNodes[0].Text;

					this.ChangeProperties(this.tableLayoutPanelBusbar, 1);
					break;
				// An unlisted version fills no box and never calls ChangeProperties, so every
				// panel stays hidden and the buttons keep their designer position.
				default:
					break;
			}
		}

		/// <summary>
		/// Sets the cap on every text box of every version, not just the visible one. In Windows
		/// Forms, MaxLength limits only what the user types, so longer texts loaded from the nodes
		/// still show in full, but the user can only shorten them.
		/// </summary>
		private void SetMaximumLenthOfEachLabel()
		{
			this.txtFdrGrpNoIsolator_Label.MaxLength	= BB_TG_FG_NAME_LENGTH_MAX;
			this.txtFdrGrpNoIsolator_CB.MaxLength		= Q_CB_CT_NAME_LENGTH_MAX;
			this.txtFdrGrpNoIsolator_CT.MaxLength		= Q_CB_CT_NAME_LENGTH_MAX;
			
			this.txtFdrGrp1Isolator_Label.MaxLength		= BB_TG_FG_NAME_LENGTH_MAX;
			this.txtFdrGrp1Isolator_CB.MaxLength		= Q_CB_CT_NAME_LENGTH_MAX;
			this.txtFdrGrp1Isolator_CT.MaxLength		= Q_CB_CT_NAME_LENGTH_MAX;
			this.txtFdrGrp1Isolator_Iso.MaxLength		= Q_CB_CT_NAME_LENGTH_MAX;

			this.txtFdrGrp2Isolators_Label.MaxLength	= BB_TG_FG_NAME_LENGTH_MAX;
			this.txtFdrGrp2Isolators_CB.MaxLength		= Q_CB_CT_NAME_LENGTH_MAX;
			this.txtFdrGrp2Isolators_CT.MaxLength		= Q_CB_CT_NAME_LENGTH_MAX;
			this.txtFdrGrp2Isolators_Iso1.MaxLength		= Q_CB_CT_NAME_LENGTH_MAX;
			this.txtFdrGrp2Isolators_Iso2.MaxLength		= Q_CB_CT_NAME_LENGTH_MAX;

			this.txtTieGrp1Isolator_Label.MaxLength		= BB_TG_FG_NAME_LENGTH_MAX;
			this.txtTieGrp1Isolator_Iso.MaxLength		= Q_CB_CT_NAME_LENGTH_MAX;

			this.txtTieGrp1CB_Label.MaxLength			= BB_TG_FG_NAME_LENGTH_MAX;
			this.txtTieGrp1CB_CB.MaxLength				= Q_CB_CT_NAME_LENGTH_MAX;

			this.txtTieGrp2Isolators1CB_Label.MaxLength	= BB_TG_FG_NAME_LENGTH_MAX;
			this.txtTieGrp2Isolators1CB_CB.MaxLength	= Q_CB_CT_NAME_LENGTH_MAX;
			// Isolator boxes of the tie group versions get 14 characters, while the feeder group
			// isolator boxes above get 8.
			this.txtTieGrp2Isolators1CB_Iso1.MaxLength	= QQ_NAME_LENGTH_MAX;
			this.txtTieGrp2Isolators1CB_Iso2.MaxLength	= QQ_NAME_LENGTH_MAX;

			this.txtTieGrp2Isolators1CB1CT_Label.MaxLength = BB_TG_FG_NAME_LENGTH_MAX;
			this.txtTieGrp2Isolators1CB1CT_CB.MaxLength = Q_CB_CT_NAME_LENGTH_MAX;
			this.txtTieGrp2Isolators1CB1CT_CT.MaxLength = Q_CB_CT_NAME_LENGTH_MAX;
			this.txtTieGrp2Isolators1CB1CT_Iso1.MaxLength = QQ_NAME_LENGTH_MAX;
			this.txtTieGrp2Isolators1CB1CT_Iso2.MaxLength = QQ_NAME_LENGTH_MAX;

			this.txtTieGrp2Isolators1CB2CT_Label.MaxLength = BB_TG_FG_NAME_LENGTH_MAX;
			this.txtTieGrp2Isolators1CB2CT_CB.MaxLength = Q_CB_CT_NAME_LENGTH_MAX;
			this.txtTieGrp2Isolators1CB2CT_CT1.MaxLength = Q_CB_CT_NAME_LENGTH_MAX;
			this.txtTieGrp2Isolators1CB2CT_CT2.MaxLength = Q_CB_CT_NAME_LENGTH_MAX;
			this.txtTieGrp2Isolators1CB2CT_Iso1.MaxLength = QQ_NAME_LENGTH_MAX;
			this.txtTieGrp2Isolators1CB2CT_Iso2.MaxLength = QQ_NAME_LENGTH_MAX;
			
			this.txtBusbar_Label.MaxLength				= BB_TG_FG_NAME_LENGTH_MAX;
		}

		/// <summary>
		/// Change the properties of the dialog's user 
		/// other things that are acommanied to each version
		/// </summary>
		/// <param name="panelToShow">The panel to be shown on the dialog</param>
		/// <param name="numberOfModifiedLabels">The numberOfModifiedLabels to the given panel</param>
		private void ChangeProperties(TableLayoutPanel panelToShow, int numberOfModifiedLabels)
		{
			//Modify the properties of the dialog
			panelToShow.Visible = true;
			// Each field takes two 30-pixel rows (caption plus text box), which is 60 pixels.
			// Panels start at Y=15, so for n=3 the panel ends at 195 and the buttons go to
			// Y=25+180=205. For n=6 they go to 385.
			this.tableLayoutPanelOkCancel.Location = new System.Drawing.Point(25, 25 + (numberOfModifiedLabels * 60));
			// The designer form fits six fields, so it loses 60 pixels for each missing field. For
			// example, Busbar (n=1) shrinks by 300 and FdrGrp1Isolator (n=4) by 120. A value above
			// 6 would make the form grow.
			this.Height -= ((6 - numberOfModifiedLabels) * 60);
		}


		/// <summary>
		/// &apos;Updates&apos; the TextNodes of the diagram,
		/// according to the user&apos;s properties specifications.
		/// </summary>
		public void UpdateTextNodes()
		{
			// Mirrors the constructor switch slot for slot, so a slot that a version does not show
			// is never overwritten. If you change an index here, change it there too.
			switch(this.dialogVersion)
			{
				case teEditLabelsDialogVersion.FdrGrpNoIsolator:
					this.editedTextNodes[0].Text = this.txtFdrGrpNoIsolator_Label.Text;
					this.editedTextNodes[1].Text = this.txtFdrGrpNoIsolator_CB.Text   ;
					this.editedTextNodes[2].Text = this.txtFdrGrpNoIsolator_CT.Text   ;
					break;
				case teEditLabelsDialogVersion.FdrGrp1Isolator:
					this.editedTextNodes[0].Text = this.txtFdrGrp1Isolator_Label.Text;
					this.editedTextNodes[1].Text = this.txtFdrGrp1Isolator_CB.Text   ;
					this.editedTextNodes[2].Text = this.txtFdrGrp1Isolator_CT.Text   ;
					this.editedTextNodes[3].Text = this.txtFdrGrp1Isolator_Iso.Text  ;
					break;
				case teEditLabelsDialogVersion.FdrGrp2Isolators:
					this.editedTextNodes[0].Text = this.txtFdrGrp2Isolators_Label.Text;
					this.editedTextNodes[1].Text = this.txtFdrGrp2Isolators_CB.Text   ;
					this.editedTextNodes[2].Text = this.txtFdrGrp2Isolators_CT.Text   ;
					this.editedTextNodes[3].Text = this.txtFdrGrp2Isolators_Iso1.Text ;
					this.editedTextNodes[4].Text = this.txtFdrGrp2Isolators_Iso2.Text ;
					break;
				// Writes slot 4, not slot 1, which matches where the constructor read the isolator
				// text.
				case teEditLabelsDialogVersion.TieGrp1Isolator:
					this.editedTextNodes[0].Text = this.txtTieGrp1Isolator_Label.Text ;
					this.editedTextNodes[4].Text = this.txtTieGrp1Isolator_Iso.Text   ;
					break;
				case teEditLabelsDialogVersion.TieGrp1CB:
					this.editedTextNodes[0].Text = this.txtTieGrp1CB_Label.Text ;
					this.editedTextNodes[1].Text = this.txtTieGrp1CB_CB.Text    ;
					break;
				case teEditLabelsDialogVersion.TieGrp2Isolators1CB:
					this.editedTextNodes[0].Text = this.txtTieGrp2Isolators1CB_Label.Text;
					this.editedTextNodes[1].Text = this.txtTieGrp2Isolators1CB_CB.Text   ;
					this.editedTextNodes[4].Text = this.txtTieGrp2Isolators1CB_Iso1.Text ;
					this.editedTextNodes[5].Text = this.txtTieGrp2Isolators1CB_Iso2.Text ;
					break;

				case teEditLabelsDialogVersion.TieGrp2Isolators1CB1CT:
					this.editedTextNodes[0].Text = this.txtTieGrp2Isolators1CB1CT_Label.Text;
					this.editedTextNodes[1].Text = this.txtTieGrp2Isolators1CB1CT_CB.Text   ;
					this.editedTextNodes[2].Text = this.txtTieGrp2Isolators1CB1CT_CT.Text   ;
					this.editedTextNodes[4].Text = this.txtTieGrp2Isolators1CB1CT_Iso1.Text ;
					this.editedTextNodes[5].Text = this.txtTieGrp2Isolators1CB1CT_Iso2.Text ;
					break;

				case teEditLabelsDialogVersion.TieGrp2Isolators1CB2CT:
					this.editedTextNodes[0].Text = this.txtTieGrp2Isolators1CB2CT_Label.Text;
					this.editedTextNodes[1].Text = this.txtTieGrp2Isolators1CB2CT_CB.Text   ;
					this.editedTextNodes[2].Text = this.txtTieGrp2Isolators1CB2CT_CT1.Text  ;
					this.editedTextNodes[3].Text = this.txtTieGrp2Isolators1CB2CT_CT2.Text  ;
					this.editedTextNodes[4].Text = this.txtTieGrp2Isolators1CB2CT_Iso1.Text ;
					this.editedTextNodes[5].Text = this.txtTieGrp2Isolators1CB2CT_Iso2.Text ;
					break;

				case teEditLabelsDialogVersion.Busbar:
					// The ReadOnly flag is cleared around the write and then set to true, so the
					// text is written while the node is not read-only. Afterwards the node is
					// read-only whatever its state was before.
					this.editedTextNodes[0].ReadOnly = false;
					this.editedTextNodes[0].Text = this.txtBusbar_Label.Text  ;
					this.editedTextNodes[0].ReadOnly = true;
					break;
				default:
					break; 
			}
		}

		/// <summary>
		/// UpdateLanguages (language according to the user&apos;s selection)
		/// of labels, button and title of the dilaog.
		/// </summary>
		private void ChangeLanguage()
		{
			//dialog title
			if(this.dialogVersion == teEditLabelsDialogVersion.Busbar)
			{
				// The title is the only caption that depends on dialogVersion, which is why the
				// constructor must store the version before calling this method.
				this.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_01_Title") ;//"Edit Busbar Label";
			}
			else
			{
				this.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_02_Title") ;//"Edit Labels";
			}
			//cancel, ok
			this.lblBusbar_Label.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterLabel") ;//"Enter the Label";
			// The trailing comments give the design-time texts; at runtime every caption comes
			// from the shared resource manager, so the dialog follows its selected language.
			this.btnOk.Text		= MelbeZo.Main.Program.m_ResourceManager.GetString("EL_btnOk") ;//"&OK";
			this.btnCancel.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_btnCancel") ;//"&CANCEL";

			//enter labels
			this.lblFdrGrp1Isolator_Label.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterFdrLabel") ;//"Enter feeder label"
			// One resource key is reused for the same caption across several panels; changing a
			// key name means changing every line that uses it.
			this.lblFdrGrp2Isolators_Label.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterFdrLabel") ;//"Enter feeder label"
			this.lblFdrGrpNoIsolator_Label.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterFdrLabel") ;//"Enter feeder label";


			this.lblTieGrp1Isolator_Label.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterTieGrpLabel") ;//"Enter tie group label"
			this.lblTieGrp1CB_Label.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterTieGrpLabel") ;//"Enter tie group label"
			this.lblTieGrp2Isolators1CB_Label.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterTieGrpLabel") ;//"Enter tie group label"
			this.lblTieGrp2Isolators1CB1CT_Label.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterTieGrpLabel") ;//"Enter tie group label"
			this.lblTieGrp2Isolators1CB2CT_Label.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterTieGrpLabel") ;//"Enter tie group label";

			//the rest...
			this.lblFdrGrp1Isolator_Iso.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterIsolatorLabel") ;//"Enter isolator label";
			this.lblTieGrp1Isolator_Iso.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterIsolatorLabel") ;//"Enter isolator label"

			this.lblFdrGrp2Isolators_Iso1.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterIsolator1Label") ;//"Enter isolator 1 label";
			this.lblTieGrp2Isolators1CB_Iso1.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterIsolator1Label") ;//"Enter isolator 1 label"
			this.lblTieGrp2Isolators1CB1CT_Iso1.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterIsolator1Label") ;//"Enter isolator 1 label"
			this.lblTieGrp2Isolators1CB2CT_Iso1.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterIsolator1Label") ;//"Enter isolator 1 label"

			this.lblFdrGrp2Isolators_Iso2.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterIsolator2Label") ;//"Enter isolator 2 label";
			this.lblTieGrp2Isolators1CB_Iso2.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterIsolator2Label") ;//"Enter isolator 2 label"
			this.lblTieGrp2Isolators1CB1CT_Iso2.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterIsolator2Label") ;//"Enter isolator 2 label"
			this.lblTieGrp2Isolators1CB2CT_Iso2.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterIsolator2Label") ;//"Enter isolator 2 label"

			this.lblFdrGrp1Isolator_CB.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterCBLabel") ;//"Enter CB label";
			this.lblFdrGrp2Isolators_CB.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterCBLabel") ;//"Enter CB label";
			this.lblFdrGrpNoIsolator_CB.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterCBLabel") ;//"Enter CB label";
			this.lblTieGrp1CB_CB.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterCBLabel") ;//"Enter CB label";
			this.lblTieGrp2Isolators1CB_CB.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterCBLabel") ;//"Enter CB label";
			this.lblTieGrp2Isolators1CB1CT_CB.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterCBLabel") ;//"Enter CB label";
			this.lblTieGrp2Isolators1CB2CT_CB.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterCBLabel") ;//"Enter CB label";

			this.lblFdrGrp1Isolator_CT.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterCTLabel") ;//"Enter CT label";
			this.lblFdrGrp2Isolators_CT.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterCTLabel") ;//"Enter CT label";
			this.lblFdrGrpNoIsolator_CT.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterCTLabel") ;//"Enter CT label"
			this.lblTieGrp2Isolators1CB1CT_CT.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterCTLabel") ;//"Enter CT label"

			this.lblTieGrp2Isolators1CB2CT_CT1.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterCT1Label") ;//"Enter CT 1 label"
			this.lblTieGrp2Isolators1CB2CT_CT2.Text = MelbeZo.Main.Program.m_ResourceManager.GetString("EL_lblEnterCT2Label") ;//"Enter CT 2 label";
		}

		/// <summary>
		/// Gets triggered when the user presses the OkButton
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnOk_Click(object sender, System.EventArgs e)
		{
			// The node texts are not touched here. A caller that wants the edits must call
			// UpdateTextNodes after the dialog has returned OK.
			this.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.Close();
		}

		/// <summary>
		/// Gets triggered when the user presses the CancelButton
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Closes with Cancel and leaves the TextNode objects as they were, because the boxes
			// are never copied back.
			this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.Close();
		}


		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Managed components are released only on an explicit Dispose call, not when the
			// finalizer runs.
			if( disposing )
			{
				if (this.components != null)
				{
					this.components.Dispose();
				}
			}
			// The base class disposes the child controls and the form itself, so this call must
			// run on both paths.
			base.Dispose( disposing );
		}

		/// <summary>
		/// Builds every version's panel up front, each with Visible=false and placed at (25,15) so
		/// they overlap, each row 30 pixels high and 300 pixels wide. The OK/Cancel panel sits at
		/// Y=390 below a six-field layout in a 344x428 client area. This is the starting geometry
		/// that ChangeProperties adjusts. Layout is suspended while controls are added and resumed
		/// at the end.
		/// </summary>
		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EditLabelsDialog));
			this.tableLayoutPanelFdrGrp2Isolators = new System.Windows.Forms.TableLayoutPanel();
			this.lblFdrGrp2Isolators_Iso1 = new System.Windows.Forms.Label();
			this.lblFdrGrp2Isolators_Iso2 = new System.Windows.Forms.Label();
			this.lblFdrGrp2Isolators_CB = new System.Windows.Forms.Label();
			this.lblFdrGrp2Isolators_CT = new System.Windows.Forms.Label();
			this.lblFdrGrp2Isolators_Label = new System.Windows.Forms.Label();
			this.txtFdrGrp2Isolators_Label = new System.Windows.Forms.TextBox();
			this.txtFdrGrp2Isolators_CT = new System.Windows.Forms.TextBox();
			this.txtFdrGrp2Isolators_CB = new System.Windows.Forms.TextBox();
			this.txtFdrGrp2Isolators_Iso2 = new System.Windows.Forms.TextBox();
			this.txtFdrGrp2Isolators_Iso1 = new System.Windows.Forms.TextBox();
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.lblBusbar_Label = new System.Windows.Forms.Label();
			this.tableLayoutPanelBusbar = new System.Windows.Forms.TableLayoutPanel();
			this.txtBusbar_Label = new System.Windows.Forms.TextBox();
			this.tableLayoutPanelTieGrp2Isolators1CB2CT = new System.Windows.Forms.TableLayoutPanel();
			this.lblTieGrp2Isolators1CB2CT_Label = new System.Windows.Forms.Label();
			this.lblTieGrp2Isolators1CB2CT_Iso1 = new System.Windows.Forms.Label();
			this.lblTieGrp2Isolators1CB2CT_Iso2 = new System.Windows.Forms.Label();
			this.lblTieGrp2Isolators1CB2CT_CB = new System.Windows.Forms.Label();
			this.lblTieGrp2Isolators1CB2CT_CT1 = new System.Windows.Forms.Label();
			this.lblTieGrp2Isolators1CB2CT_CT2 = new System.Windows.Forms.Label();
			this.txtTieGrp2Isolators1CB2CT_CT1 = new System.Windows.Forms.TextBox();
			this.txtTieGrp2Isolators1CB2CT_CB = new System.Windows.Forms.TextBox();
			this.txtTieGrp2Isolators1CB2CT_Iso2 = new System.Windows.Forms.TextBox();
			this.txtTieGrp2Isolators1CB2CT_Iso1 = new System.Windows.Forms.TextBox();
			this.txtTieGrp2Isolators1CB2CT_CT2 = new System.Windows.Forms.TextBox();
			this.txtTieGrp2Isolators1CB2CT_Label = new System.Windows.Forms.TextBox();
			this.tableLayoutPanelTieGrp2Isolators1CB1CT = new System.Windows.Forms.TableLayoutPanel();
			this.lblTieGrp2Isolators1CB1CT_Label = new System.Windows.Forms.Label();
			this.lblTieGrp2Isolators1CB1CT_Iso1 = new System.Windows.Forms.Label();
			this.lblTieGrp2Isolators1CB1CT_Iso2 = new System.Windows.Forms.Label();
			this.lblTieGrp2Isolators1CB1CT_CB = new System.Windows.Forms.Label();
			this.lblTieGrp2Isolators1CB1CT_CT = new System.Windows.Forms.Label();
			this.txtTieGrp2Isolators1CB1CT_CT = new System.Windows.Forms.TextBox();
			this.txtTieGrp2Isolators1CB1CT_CB = new System.Windows.Forms.TextBox();
			this.txtTieGrp2Isolators1CB1CT_Iso2 = new System.Windows.Forms.TextBox();
			this.txtTieGrp2Isolators1CB1CT_Iso1 = new System.Windows.Forms.TextBox();
			this.txtTieGrp2Isolators1CB1CT_Label = new System.Windows.Forms.TextBox();
			this.tableLayoutPanelTieGrp2Isolators1CB = new System.Windows.Forms.TableLayoutPanel();
			this.lblTieGrp2Isolators1CB_Label = new System.Windows.Forms.Label();
			this.lblTieGrp2Isolators1CB_Iso1 = new System.Windows.Forms.Label();
			this.lblTieGrp2Isolators1CB_Iso2 = new System.Windows.Forms.Label();
			this.lblTieGrp2Isolators1CB_CB = new System.Windows.Forms.Label();
			this.txtTieGrp2Isolators1CB_CB = new System.Windows.Forms.TextBox();
			this.txtTieGrp2Isolators1CB_Iso2 = new System.Windows.Forms.TextBox();
			this.txtTieGrp2Isolators1CB_Iso1 = new System.Windows.Forms.TextBox();
			this.txtTieGrp2Isolators1CB_Label = new System.Windows.Forms.TextBox();
			this.tableLayoutPanelTieGrp1CB = new System.Windows.Forms.TableLayoutPanel();
			this.lblTieGrp1CB_Label = new System.Windows.Forms.Label();
			this.lblTieGrp1CB_CB = new System.Windows.Forms.Label();
			this.txtTieGrp1CB_CB = new System.Windows.Forms.TextBox();
			this.txtTieGrp1CB_Label = new System.Windows.Forms.TextBox();
			this.tableLayoutPanelTieGrp1Isolator = new System.Windows.Forms.TableLayoutPanel();
			this.lblTieGrp1Isolator_Label = new System.Windows.Forms.Label();
			this.lblTieGrp1Isolator_Iso = new System.Windows.Forms.Label();
			this.txtTieGrp1Isolator_Iso = new System.Windows.Forms.TextBox();
			this.txtTieGrp1Isolator_Label = new System.Windows.Forms.TextBox();
			this.tableLayoutPanelFdrGrp1Isolator = new System.Windows.Forms.TableLayoutPanel();
			this.lblFdrGrp1Isolator_Iso = new System.Windows.Forms.Label();
			this.lblFdrGrp1Isolator_CB = new System.Windows.Forms.Label();
			this.lblFdrGrp1Isolator_CT = new System.Windows.Forms.Label();
			this.lblFdrGrp1Isolator_Label = new System.Windows.Forms.Label();
			this.txtFdrGrp1Isolator_Label = new System.Windows.Forms.TextBox();
			this.txtFdrGrp1Isolator_CT = new System.Windows.Forms.TextBox();
			this.txtFdrGrp1Isolator_CB = new System.Windows.Forms.TextBox();
			this.txtFdrGrp1Isolator_Iso = new System.Windows.Forms.TextBox();
			this.tableLayoutPanelFdrGrpNoIsolator = new System.Windows.Forms.TableLayoutPanel();
			this.lblFdrGrpNoIsolator_CB = new System.Windows.Forms.Label();
			this.lblFdrGrpNoIsolator_CT = new System.Windows.Forms.Label();
			this.lblFdrGrpNoIsolator_Label = new System.Windows.Forms.Label();
			this.txtFdrGrpNoIsolator_Label = new System.Windows.Forms.TextBox();
			this.txtFdrGrpNoIsolator_CT = new System.Windows.Forms.TextBox();
			this.txtFdrGrpNoIsolator_CB = new System.Windows.Forms.TextBox();
			this.tableLayoutPanelOkCancel = new System.Windows.Forms.TableLayoutPanel();
			this.tableLayoutPanelFdrGrp2Isolators.SuspendLayout();
			this.tableLayoutPanelBusbar.SuspendLayout();
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.SuspendLayout();
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.SuspendLayout();
			this.tableLayoutPanelTieGrp2Isolators1CB.SuspendLayout();
			this.tableLayoutPanelTieGrp1CB.SuspendLayout();
			this.tableLayoutPanelTieGrp1Isolator.SuspendLayout();
			this.tableLayoutPanelFdrGrp1Isolator.SuspendLayout();
			this.tableLayoutPanelFdrGrpNoIsolator.SuspendLayout();
			this.tableLayoutPanelOkCancel.SuspendLayout();
			this.SuspendLayout();
			// 
			// tableLayoutPanelFdrGrp2Isolators
			// 
			this.tableLayoutPanelFdrGrp2Isolators.ColumnCount = 1;
			this.tableLayoutPanelFdrGrp2Isolators.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelFdrGrp2Isolators.Controls.Add(this.lblFdrGrp2Isolators_Iso1, 0, 0);
			this.tableLayoutPanelFdrGrp2Isolators.Controls.Add(this.lblFdrGrp2Isolators_Iso2, 0, 2);
			this.tableLayoutPanelFdrGrp2Isolators.Controls.Add(this.lblFdrGrp2Isolators_CB, 0, 4);
			this.tableLayoutPanelFdrGrp2Isolators.Controls.Add(this.lblFdrGrp2Isolators_CT, 0, 6);
			this.tableLayoutPanelFdrGrp2Isolators.Controls.Add(this.lblFdrGrp2Isolators_Label, 0, 8);
			this.tableLayoutPanelFdrGrp2Isolators.Controls.Add(this.txtFdrGrp2Isolators_Label, 0, 9);
			this.tableLayoutPanelFdrGrp2Isolators.Controls.Add(this.txtFdrGrp2Isolators_CT, 0, 7);
			this.tableLayoutPanelFdrGrp2Isolators.Controls.Add(this.txtFdrGrp2Isolators_CB, 0, 5);
			this.tableLayoutPanelFdrGrp2Isolators.Controls.Add(this.txtFdrGrp2Isolators_Iso2, 0, 3);
			this.tableLayoutPanelFdrGrp2Isolators.Controls.Add(this.txtFdrGrp2Isolators_Iso1, 0, 1);
			this.tableLayoutPanelFdrGrp2Isolators.Location = new System.Drawing.Point(25, 15);
			this.tableLayoutPanelFdrGrp2Isolators.Name = "tableLayoutPanelFdrGrp2Isolators";
			this.tableLayoutPanelFdrGrp2Isolators.RowCount = 10;
			this.tableLayoutPanelFdrGrp2Isolators.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp2Isolators.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp2Isolators.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp2Isolators.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp2Isolators.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp2Isolators.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp2Isolators.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp2Isolators.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp2Isolators.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp2Isolators.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp2Isolators.Size = new System.Drawing.Size(300, 300);
			this.tableLayoutPanelFdrGrp2Isolators.TabIndex = 0;
			this.tableLayoutPanelFdrGrp2Isolators.Visible = false;
			// 
			// lblFdrGrp2Isolators_Iso1
			// 
			this.lblFdrGrp2Isolators_Iso1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFdrGrp2Isolators_Iso1.AutoSize = true;
			this.lblFdrGrp2Isolators_Iso1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblFdrGrp2Isolators_Iso1.Location = new System.Drawing.Point(3, 8);
			this.lblFdrGrp2Isolators_Iso1.Name = "lblFdrGrp2Isolators_Iso1";
			this.lblFdrGrp2Isolators_Iso1.Size = new System.Drawing.Size(294, 13);
			this.lblFdrGrp2Isolators_Iso1.TabIndex = 0;
			this.lblFdrGrp2Isolators_Iso1.Text = "Enter isolator 1 label";
			// 
			// lblFdrGrp2Isolators_Iso2
			// 
			this.lblFdrGrp2Isolators_Iso2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFdrGrp2Isolators_Iso2.AutoSize = true;
			this.lblFdrGrp2Isolators_Iso2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblFdrGrp2Isolators_Iso2.Location = new System.Drawing.Point(3, 68);
			this.lblFdrGrp2Isolators_Iso2.Name = "lblFdrGrp2Isolators_Iso2";
			this.lblFdrGrp2Isolators_Iso2.Size = new System.Drawing.Size(294, 13);
			this.lblFdrGrp2Isolators_Iso2.TabIndex = 1;
			this.lblFdrGrp2Isolators_Iso2.Text = "Enter isolator 2 label";
			// 
			// lblFdrGrp2Isolators_CB
			// 
			this.lblFdrGrp2Isolators_CB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFdrGrp2Isolators_CB.AutoSize = true;
			this.lblFdrGrp2Isolators_CB.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblFdrGrp2Isolators_CB.Location = new System.Drawing.Point(3, 128);
			this.lblFdrGrp2Isolators_CB.Name = "lblFdrGrp2Isolators_CB";
			this.lblFdrGrp2Isolators_CB.Size = new System.Drawing.Size(294, 13);
			this.lblFdrGrp2Isolators_CB.TabIndex = 2;
			this.lblFdrGrp2Isolators_CB.Text = "Enter CB label";
			// 
			// lblFdrGrp2Isolators_CT
			// 
			this.lblFdrGrp2Isolators_CT.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFdrGrp2Isolators_CT.AutoSize = true;
			this.lblFdrGrp2Isolators_CT.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblFdrGrp2Isolators_CT.Location = new System.Drawing.Point(3, 188);
			this.lblFdrGrp2Isolators_CT.Name = "lblFdrGrp2Isolators_CT";
			this.lblFdrGrp2Isolators_CT.Size = new System.Drawing.Size(294, 13);
			this.lblFdrGrp2Isolators_CT.TabIndex = 3;
			this.lblFdrGrp2Isolators_CT.Text = "Enter CT label";
			// 
			// lblFdrGrp2Isolators_Label
			// 
			this.lblFdrGrp2Isolators_Label.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFdrGrp2Isolators_Label.AutoSize = true;
			this.lblFdrGrp2Isolators_Label.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblFdrGrp2Isolators_Label.Location = new System.Drawing.Point(3, 248);
			this.lblFdrGrp2Isolators_Label.Name = "lblFdrGrp2Isolators_Label";
			this.lblFdrGrp2Isolators_Label.Size = new System.Drawing.Size(294, 13);
			this.lblFdrGrp2Isolators_Label.TabIndex = 4;
			this.lblFdrGrp2Isolators_Label.Text = "Enter feeder label";
			// 
			// txtFdrGrp2Isolators_Label
			// 
			this.txtFdrGrp2Isolators_Label.Location = new System.Drawing.Point(3, 273);
			this.txtFdrGrp2Isolators_Label.Name = "txtFdrGrp2Isolators_Label";
			this.txtFdrGrp2Isolators_Label.Size = new System.Drawing.Size(294, 20);
			this.txtFdrGrp2Isolators_Label.TabIndex = 9;
			// 
			// txtFdrGrp2Isolators_CT
			// 
			this.txtFdrGrp2Isolators_CT.Location = new System.Drawing.Point(3, 213);
			this.txtFdrGrp2Isolators_CT.Name = "txtFdrGrp2Isolators_CT";
			this.txtFdrGrp2Isolators_CT.Size = new System.Drawing.Size(294, 20);
			this.txtFdrGrp2Isolators_CT.TabIndex = 10;
			// 
			// txtFdrGrp2Isolators_CB
			// 
			this.txtFdrGrp2Isolators_CB.Location = new System.Drawing.Point(3, 153);
			this.txtFdrGrp2Isolators_CB.Name = "txtFdrGrp2Isolators_CB";
			this.txtFdrGrp2Isolators_CB.Size = new System.Drawing.Size(294, 20);
			this.txtFdrGrp2Isolators_CB.TabIndex = 11;
			// 
			// txtFdrGrp2Isolators_Iso2
			// 
			this.txtFdrGrp2Isolators_Iso2.Location = new System.Drawing.Point(3, 93);
			this.txtFdrGrp2Isolators_Iso2.Name = "txtFdrGrp2Isolators_Iso2";
			this.txtFdrGrp2Isolators_Iso2.Size = new System.Drawing.Size(294, 20);
			this.txtFdrGrp2Isolators_Iso2.TabIndex = 12;
			// 
			// txtFdrGrp2Isolators_Iso1
			// 
			this.txtFdrGrp2Isolators_Iso1.Location = new System.Drawing.Point(3, 33);
			this.txtFdrGrp2Isolators_Iso1.Name = "txtFdrGrp2Isolators_Iso1";
			this.txtFdrGrp2Isolators_Iso1.Size = new System.Drawing.Size(294, 20);
			this.txtFdrGrp2Isolators_Iso1.TabIndex = 13;
			// 
			// btnOk
			// 
			this.btnOk.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.btnOk.Location = new System.Drawing.Point(31, 3);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(87, 24);
			this.btnOk.TabIndex = 1;
			this.btnOk.Text = "&OK";
			this.btnOk.UseVisualStyleBackColor = true;
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.btnCancel.Location = new System.Drawing.Point(181, 3);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(87, 24);
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "&CANCEL";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// lblBusbar_Label
			// 
			this.lblBusbar_Label.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblBusbar_Label.AutoSize = true;
			this.lblBusbar_Label.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblBusbar_Label.Location = new System.Drawing.Point(3, 8);
			this.lblBusbar_Label.Name = "lblBusbar_Label";
			this.lblBusbar_Label.Size = new System.Drawing.Size(294, 13);
			this.lblBusbar_Label.TabIndex = 0;
			this.lblBusbar_Label.Text = "Enter the Label";
			// 
			// tableLayoutPanelBusbar
			// 
			this.tableLayoutPanelBusbar.ColumnCount = 1;
			this.tableLayoutPanelBusbar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelBusbar.Controls.Add(this.lblBusbar_Label, 0, 0);
			this.tableLayoutPanelBusbar.Controls.Add(this.txtBusbar_Label, 0, 1);
			this.tableLayoutPanelBusbar.Location = new System.Drawing.Point(25, 15);
			this.tableLayoutPanelBusbar.Name = "tableLayoutPanelBusbar";
			this.tableLayoutPanelBusbar.RowCount = 2;
			this.tableLayoutPanelBusbar.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelBusbar.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelBusbar.Size = new System.Drawing.Size(300, 60);
			this.tableLayoutPanelBusbar.TabIndex = 3;
			this.tableLayoutPanelBusbar.Visible = false;
			// 
			// txtBusbar_Label
			// 
			this.txtBusbar_Label.Location = new System.Drawing.Point(3, 33);
			this.txtBusbar_Label.Name = "txtBusbar_Label";
			this.txtBusbar_Label.Size = new System.Drawing.Size(294, 20);
			this.txtBusbar_Label.TabIndex = 1;
			// 
			// tableLayoutPanelTieGrp2Isolators1CB2CT
			// 
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.ColumnCount = 1;
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Controls.Add(this.lblTieGrp2Isolators1CB2CT_Label, 0, 10);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Controls.Add(this.lblTieGrp2Isolators1CB2CT_Iso1, 0, 0);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Controls.Add(this.lblTieGrp2Isolators1CB2CT_Iso2, 0, 2);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Controls.Add(this.lblTieGrp2Isolators1CB2CT_CB, 0, 4);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Controls.Add(this.lblTieGrp2Isolators1CB2CT_CT1, 0, 6);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Controls.Add(this.lblTieGrp2Isolators1CB2CT_CT2, 0, 8);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Controls.Add(this.txtTieGrp2Isolators1CB2CT_CT1, 0, 7);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Controls.Add(this.txtTieGrp2Isolators1CB2CT_CB, 0, 5);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Controls.Add(this.txtTieGrp2Isolators1CB2CT_Iso2, 0, 3);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Controls.Add(this.txtTieGrp2Isolators1CB2CT_Iso1, 0, 1);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Controls.Add(this.txtTieGrp2Isolators1CB2CT_CT2, 0, 9);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Controls.Add(this.txtTieGrp2Isolators1CB2CT_Label, 0, 11);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Location = new System.Drawing.Point(25, 15);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Name = "tableLayoutPanelTieGrp2Isolators1CB2CT";
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowCount = 12;
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Size = new System.Drawing.Size(300, 360);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.TabIndex = 5;
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.Visible = false;
			// 
			// lblTieGrp2Isolators1CB2CT_Label
			// 
			this.lblTieGrp2Isolators1CB2CT_Label.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB2CT_Label.AutoSize = true;
			this.lblTieGrp2Isolators1CB2CT_Label.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB2CT_Label.Location = new System.Drawing.Point(3, 308);
			this.lblTieGrp2Isolators1CB2CT_Label.Name = "lblTieGrp2Isolators1CB2CT_Label";
			this.lblTieGrp2Isolators1CB2CT_Label.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB2CT_Label.TabIndex = 18;
			this.lblTieGrp2Isolators1CB2CT_Label.Text = "Enter tie group label";
			// 
			// lblTieGrp2Isolators1CB2CT_Iso1
			// 
			this.lblTieGrp2Isolators1CB2CT_Iso1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB2CT_Iso1.AutoSize = true;
			this.lblTieGrp2Isolators1CB2CT_Iso1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB2CT_Iso1.Location = new System.Drawing.Point(3, 8);
			this.lblTieGrp2Isolators1CB2CT_Iso1.Name = "lblTieGrp2Isolators1CB2CT_Iso1";
			this.lblTieGrp2Isolators1CB2CT_Iso1.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB2CT_Iso1.TabIndex = 0;
			this.lblTieGrp2Isolators1CB2CT_Iso1.Text = "Enter isolator 1 label";
			// 
			// lblTieGrp2Isolators1CB2CT_Iso2
			// 
			this.lblTieGrp2Isolators1CB2CT_Iso2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB2CT_Iso2.AutoSize = true;
			this.lblTieGrp2Isolators1CB2CT_Iso2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB2CT_Iso2.Location = new System.Drawing.Point(3, 68);
			this.lblTieGrp2Isolators1CB2CT_Iso2.Name = "lblTieGrp2Isolators1CB2CT_Iso2";
			this.lblTieGrp2Isolators1CB2CT_Iso2.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB2CT_Iso2.TabIndex = 1;
			this.lblTieGrp2Isolators1CB2CT_Iso2.Text = "Enter isolator 2 label";
			// 
			// lblTieGrp2Isolators1CB2CT_CB
			// 
			this.lblTieGrp2Isolators1CB2CT_CB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB2CT_CB.AutoSize = true;
			this.lblTieGrp2Isolators1CB2CT_CB.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB2CT_CB.Location = new System.Drawing.Point(3, 128);
			this.lblTieGrp2Isolators1CB2CT_CB.Name = "lblTieGrp2Isolators1CB2CT_CB";
			this.lblTieGrp2Isolators1CB2CT_CB.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB2CT_CB.TabIndex = 2;
			this.lblTieGrp2Isolators1CB2CT_CB.Text = "Enter CB label";
			// 
			// lblTieGrp2Isolators1CB2CT_CT1
			// 
			this.lblTieGrp2Isolators1CB2CT_CT1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB2CT_CT1.AutoSize = true;
			this.lblTieGrp2Isolators1CB2CT_CT1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB2CT_CT1.Location = new System.Drawing.Point(3, 188);
			this.lblTieGrp2Isolators1CB2CT_CT1.Name = "lblTieGrp2Isolators1CB2CT_CT1";
			this.lblTieGrp2Isolators1CB2CT_CT1.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB2CT_CT1.TabIndex = 3;
			this.lblTieGrp2Isolators1CB2CT_CT1.Text = "Enter CT 1 label";
			// 
			// lblTieGrp2Isolators1CB2CT_CT2
			// 
			this.lblTieGrp2Isolators1CB2CT_CT2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB2CT_CT2.AutoSize = true;
			this.lblTieGrp2Isolators1CB2CT_CT2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB2CT_CT2.Location = new System.Drawing.Point(3, 248);
			this.lblTieGrp2Isolators1CB2CT_CT2.Name = "lblTieGrp2Isolators1CB2CT_CT2";
			this.lblTieGrp2Isolators1CB2CT_CT2.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB2CT_CT2.TabIndex = 4;
			this.lblTieGrp2Isolators1CB2CT_CT2.Text = "Enter CT 2 label";
			// 
			// txtTieGrp2Isolators1CB2CT_CT1
			// 
			this.txtTieGrp2Isolators1CB2CT_CT1.Location = new System.Drawing.Point(3, 213);
			this.txtTieGrp2Isolators1CB2CT_CT1.Name = "txtTieGrp2Isolators1CB2CT_CT1";
			this.txtTieGrp2Isolators1CB2CT_CT1.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB2CT_CT1.TabIndex = 10;
			// 
			// txtTieGrp2Isolators1CB2CT_CB
			// 
			this.txtTieGrp2Isolators1CB2CT_CB.Location = new System.Drawing.Point(3, 153);
			this.txtTieGrp2Isolators1CB2CT_CB.Name = "txtTieGrp2Isolators1CB2CT_CB";
			this.txtTieGrp2Isolators1CB2CT_CB.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB2CT_CB.TabIndex = 11;
			// 
			// txtTieGrp2Isolators1CB2CT_Iso2
			// 
			this.txtTieGrp2Isolators1CB2CT_Iso2.Location = new System.Drawing.Point(3, 93);
			this.txtTieGrp2Isolators1CB2CT_Iso2.Name = "txtTieGrp2Isolators1CB2CT_Iso2";
			this.txtTieGrp2Isolators1CB2CT_Iso2.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB2CT_Iso2.TabIndex = 12;
			// 
			// txtTieGrp2Isolators1CB2CT_Iso1
			// 
			this.txtTieGrp2Isolators1CB2CT_Iso1.Location = new System.Drawing.Point(3, 33);
			this.txtTieGrp2Isolators1CB2CT_Iso1.Name = "txtTieGrp2Isolators1CB2CT_Iso1";
			this.txtTieGrp2Isolators1CB2CT_Iso1.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB2CT_Iso1.TabIndex = 13;
			// 
			// txtTieGrp2Isolators1CB2CT_CT2
			// 
			this.txtTieGrp2Isolators1CB2CT_CT2.Location = new System.Drawing.Point(3, 273);
			this.txtTieGrp2Isolators1CB2CT_CT2.Name = "txtTieGrp2Isolators1CB2CT_CT2";
			this.txtTieGrp2Isolators1CB2CT_CT2.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB2CT_CT2.TabIndex = 17;
			// 
			// txtTieGrp2Isolators1CB2CT_Label
			// 
			this.txtTieGrp2Isolators1CB2CT_Label.Location = new System.Drawing.Point(3, 333);
			this.txtTieGrp2Isolators1CB2CT_Label.Name = "txtTieGrp2Isolators1CB2CT_Label";
			this.txtTieGrp2Isolators1CB2CT_Label.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB2CT_Label.TabIndex = 14;
			// 
			// tableLayoutPanelTieGrp2Isolators1CB1CT
			// 
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.ColumnCount = 1;
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Controls.Add(this.lblTieGrp2Isolators1CB1CT_Label, 0, 8);
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Controls.Add(this.lblTieGrp2Isolators1CB1CT_Iso1, 0, 0);
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Controls.Add(this.lblTieGrp2Isolators1CB1CT_Iso2, 0, 2);
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Controls.Add(this.lblTieGrp2Isolators1CB1CT_CB, 0, 4);
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Controls.Add(this.lblTieGrp2Isolators1CB1CT_CT, 0, 6);
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Controls.Add(this.txtTieGrp2Isolators1CB1CT_CT, 0, 7);
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Controls.Add(this.txtTieGrp2Isolators1CB1CT_CB, 0, 5);
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Controls.Add(this.txtTieGrp2Isolators1CB1CT_Iso2, 0, 3);
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Controls.Add(this.txtTieGrp2Isolators1CB1CT_Iso1, 0, 1);
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Controls.Add(this.txtTieGrp2Isolators1CB1CT_Label, 0, 9);
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Location = new System.Drawing.Point(25, 15);
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Name = "tableLayoutPanelTieGrp2Isolators1CB1CT";
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.RowCount = 10;
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Size = new System.Drawing.Size(300, 300);
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.TabIndex = 6;
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.Visible = false;
			// 
			// lblTieGrp2Isolators1CB1CT_Label
			// 
			this.lblTieGrp2Isolators1CB1CT_Label.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB1CT_Label.AutoSize = true;
			this.lblTieGrp2Isolators1CB1CT_Label.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB1CT_Label.Location = new System.Drawing.Point(3, 248);
			this.lblTieGrp2Isolators1CB1CT_Label.Name = "lblTieGrp2Isolators1CB1CT_Label";
			this.lblTieGrp2Isolators1CB1CT_Label.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB1CT_Label.TabIndex = 18;
			this.lblTieGrp2Isolators1CB1CT_Label.Text = "Enter tie group label";
			// 
			// lblTieGrp2Isolators1CB1CT_Iso1
			// 
			this.lblTieGrp2Isolators1CB1CT_Iso1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB1CT_Iso1.AutoSize = true;
			this.lblTieGrp2Isolators1CB1CT_Iso1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB1CT_Iso1.Location = new System.Drawing.Point(3, 8);
			this.lblTieGrp2Isolators1CB1CT_Iso1.Name = "lblTieGrp2Isolators1CB1CT_Iso1";
			this.lblTieGrp2Isolators1CB1CT_Iso1.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB1CT_Iso1.TabIndex = 0;
			this.lblTieGrp2Isolators1CB1CT_Iso1.Text = "Enter isolator 1 label";
			// 
			// lblTieGrp2Isolators1CB1CT_Iso2
			// 
			this.lblTieGrp2Isolators1CB1CT_Iso2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB1CT_Iso2.AutoSize = true;
			this.lblTieGrp2Isolators1CB1CT_Iso2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB1CT_Iso2.Location = new System.Drawing.Point(3, 68);
			this.lblTieGrp2Isolators1CB1CT_Iso2.Name = "lblTieGrp2Isolators1CB1CT_Iso2";
			this.lblTieGrp2Isolators1CB1CT_Iso2.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB1CT_Iso2.TabIndex = 1;
			this.lblTieGrp2Isolators1CB1CT_Iso2.Text = "Enter isolator 2 label";
			// 
			// lblTieGrp2Isolators1CB1CT_CB
			// 
			this.lblTieGrp2Isolators1CB1CT_CB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB1CT_CB.AutoSize = true;
			this.lblTieGrp2Isolators1CB1CT_CB.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB1CT_CB.Location = new System.Drawing.Point(3, 128);
			this.lblTieGrp2Isolators1CB1CT_CB.Name = "lblTieGrp2Isolators1CB1CT_CB";
			this.lblTieGrp2Isolators1CB1CT_CB.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB1CT_CB.TabIndex = 2;
			this.lblTieGrp2Isolators1CB1CT_CB.Text = "Enter CB label";
			// 
			// lblTieGrp2Isolators1CB1CT_CT
			// 
			this.lblTieGrp2Isolators1CB1CT_CT.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB1CT_CT.AutoSize = true;
			this.lblTieGrp2Isolators1CB1CT_CT.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB1CT_CT.Location = new System.Drawing.Point(3, 188);
			this.lblTieGrp2Isolators1CB1CT_CT.Name = "lblTieGrp2Isolators1CB1CT_CT";
			this.lblTieGrp2Isolators1CB1CT_CT.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB1CT_CT.TabIndex = 3;
			this.lblTieGrp2Isolators1CB1CT_CT.Text = "Enter CT label";
			// 
			// txtTieGrp2Isolators1CB1CT_CT
			// 
			this.txtTieGrp2Isolators1CB1CT_CT.Location = new System.Drawing.Point(3, 213);
			this.txtTieGrp2Isolators1CB1CT_CT.Name = "txtTieGrp2Isolators1CB1CT_CT";
			this.txtTieGrp2Isolators1CB1CT_CT.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB1CT_CT.TabIndex = 10;
			// 
			// txtTieGrp2Isolators1CB1CT_CB
			// 
			this.txtTieGrp2Isolators1CB1CT_CB.Location = new System.Drawing.Point(3, 153);
			this.txtTieGrp2Isolators1CB1CT_CB.Name = "txtTieGrp2Isolators1CB1CT_CB";
			this.txtTieGrp2Isolators1CB1CT_CB.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB1CT_CB.TabIndex = 11;
			// 
			// txtTieGrp2Isolators1CB1CT_Iso2
			// 
			this.txtTieGrp2Isolators1CB1CT_Iso2.Location = new System.Drawing.Point(3, 93);
			this.txtTieGrp2Isolators1CB1CT_Iso2.Name = "txtTieGrp2Isolators1CB1CT_Iso2";
			this.txtTieGrp2Isolators1CB1CT_Iso2.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB1CT_Iso2.TabIndex = 12;
			// 
			// txtTieGrp2Isolators1CB1CT_Iso1
			// 
			this.txtTieGrp2Isolators1CB1CT_Iso1.Location = new System.Drawing.Point(3, 33);
			this.txtTieGrp2Isolators1CB1CT_Iso1.Name = "txtTieGrp2Isolators1CB1CT_Iso1";
			this.txtTieGrp2Isolators1CB1CT_Iso1.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB1CT_Iso1.TabIndex = 13;
			// 
			// txtTieGrp2Isolators1CB1CT_Label
			// 
			this.txtTieGrp2Isolators1CB1CT_Label.Location = new System.Drawing.Point(3, 273);
			this.txtTieGrp2Isolators1CB1CT_Label.Name = "txtTieGrp2Isolators1CB1CT_Label";
			this.txtTieGrp2Isolators1CB1CT_Label.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB1CT_Label.TabIndex = 14;
			// 
			// tableLayoutPanelTieGrp2Isolators1CB
			// 
			this.tableLayoutPanelTieGrp2Isolators1CB.ColumnCount = 1;
			this.tableLayoutPanelTieGrp2Isolators1CB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelTieGrp2Isolators1CB.Controls.Add(this.lblTieGrp2Isolators1CB_Label, 0, 6);
			this.tableLayoutPanelTieGrp2Isolators1CB.Controls.Add(this.lblTieGrp2Isolators1CB_Iso1, 0, 0);
			this.tableLayoutPanelTieGrp2Isolators1CB.Controls.Add(this.lblTieGrp2Isolators1CB_Iso2, 0, 2);
			this.tableLayoutPanelTieGrp2Isolators1CB.Controls.Add(this.lblTieGrp2Isolators1CB_CB, 0, 4);
			this.tableLayoutPanelTieGrp2Isolators1CB.Controls.Add(this.txtTieGrp2Isolators1CB_CB, 0, 5);
			this.tableLayoutPanelTieGrp2Isolators1CB.Controls.Add(this.txtTieGrp2Isolators1CB_Iso2, 0, 3);
			this.tableLayoutPanelTieGrp2Isolators1CB.Controls.Add(this.txtTieGrp2Isolators1CB_Iso1, 0, 1);
			this.tableLayoutPanelTieGrp2Isolators1CB.Controls.Add(this.txtTieGrp2Isolators1CB_Label, 0, 7);
			this.tableLayoutPanelTieGrp2Isolators1CB.Location = new System.Drawing.Point(25, 15);
			this.tableLayoutPanelTieGrp2Isolators1CB.Name = "tableLayoutPanelTieGrp2Isolators1CB";
			this.tableLayoutPanelTieGrp2Isolators1CB.RowCount = 8;
			this.tableLayoutPanelTieGrp2Isolators1CB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp2Isolators1CB.Size = new System.Drawing.Size(300, 240);
			this.tableLayoutPanelTieGrp2Isolators1CB.TabIndex = 7;
			this.tableLayoutPanelTieGrp2Isolators1CB.Visible = false;
			// 
			// lblTieGrp2Isolators1CB_Label
			// 
			this.lblTieGrp2Isolators1CB_Label.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB_Label.AutoSize = true;
			this.lblTieGrp2Isolators1CB_Label.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB_Label.Location = new System.Drawing.Point(3, 188);
			this.lblTieGrp2Isolators1CB_Label.Name = "lblTieGrp2Isolators1CB_Label";
			this.lblTieGrp2Isolators1CB_Label.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB_Label.TabIndex = 18;
			this.lblTieGrp2Isolators1CB_Label.Text = "Enter tie group label";
			// 
			// lblTieGrp2Isolators1CB_Iso1
			// 
			this.lblTieGrp2Isolators1CB_Iso1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB_Iso1.AutoSize = true;
			this.lblTieGrp2Isolators1CB_Iso1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB_Iso1.Location = new System.Drawing.Point(3, 8);
			this.lblTieGrp2Isolators1CB_Iso1.Name = "lblTieGrp2Isolators1CB_Iso1";
			this.lblTieGrp2Isolators1CB_Iso1.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB_Iso1.TabIndex = 0;
			this.lblTieGrp2Isolators1CB_Iso1.Text = "Enter isolator 1 label";
			// 
			// lblTieGrp2Isolators1CB_Iso2
			// 
			this.lblTieGrp2Isolators1CB_Iso2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB_Iso2.AutoSize = true;
			this.lblTieGrp2Isolators1CB_Iso2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB_Iso2.Location = new System.Drawing.Point(3, 68);
			this.lblTieGrp2Isolators1CB_Iso2.Name = "lblTieGrp2Isolators1CB_Iso2";
			this.lblTieGrp2Isolators1CB_Iso2.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB_Iso2.TabIndex = 1;
			this.lblTieGrp2Isolators1CB_Iso2.Text = "Enter isolator 2 label";
			// 
			// lblTieGrp2Isolators1CB_CB
			// 
			this.lblTieGrp2Isolators1CB_CB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp2Isolators1CB_CB.AutoSize = true;
			this.lblTieGrp2Isolators1CB_CB.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp2Isolators1CB_CB.Location = new System.Drawing.Point(3, 128);
			this.lblTieGrp2Isolators1CB_CB.Name = "lblTieGrp2Isolators1CB_CB";
			this.lblTieGrp2Isolators1CB_CB.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp2Isolators1CB_CB.TabIndex = 2;
			this.lblTieGrp2Isolators1CB_CB.Text = "Enter CB label";
			// 
			// txtTieGrp2Isolators1CB_CB
			// 
			this.txtTieGrp2Isolators1CB_CB.Location = new System.Drawing.Point(3, 153);
			this.txtTieGrp2Isolators1CB_CB.Name = "txtTieGrp2Isolators1CB_CB";
			this.txtTieGrp2Isolators1CB_CB.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB_CB.TabIndex = 11;
			// 
			// txtTieGrp2Isolators1CB_Iso2
			// 
			this.txtTieGrp2Isolators1CB_Iso2.Location = new System.Drawing.Point(3, 93);
			this.txtTieGrp2Isolators1CB_Iso2.Name = "txtTieGrp2Isolators1CB_Iso2";
			this.txtTieGrp2Isolators1CB_Iso2.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB_Iso2.TabIndex = 12;
			// 
			// txtTieGrp2Isolators1CB_Iso1
			// 
			this.txtTieGrp2Isolators1CB_Iso1.Location = new System.Drawing.Point(3, 33);
			this.txtTieGrp2Isolators1CB_Iso1.Name = "txtTieGrp2Isolators1CB_Iso1";
			this.txtTieGrp2Isolators1CB_Iso1.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB_Iso1.TabIndex = 13;
			// 
			// txtTieGrp2Isolators1CB_Label
			// 
			this.txtTieGrp2Isolators1CB_Label.Location = new System.Drawing.Point(3, 213);
			this.txtTieGrp2Isolators1CB_Label.Name = "txtTieGrp2Isolators1CB_Label";
			this.txtTieGrp2Isolators1CB_Label.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp2Isolators1CB_Label.TabIndex = 14;
			// 
			// tableLayoutPanelTieGrp1CB
			// 
			this.tableLayoutPanelTieGrp1CB.ColumnCount = 1;
			this.tableLayoutPanelTieGrp1CB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelTieGrp1CB.Controls.Add(this.lblTieGrp1CB_Label, 0, 2);
			this.tableLayoutPanelTieGrp1CB.Controls.Add(this.lblTieGrp1CB_CB, 0, 0);
			this.tableLayoutPanelTieGrp1CB.Controls.Add(this.txtTieGrp1CB_CB, 0, 1);
			this.tableLayoutPanelTieGrp1CB.Controls.Add(this.txtTieGrp1CB_Label, 0, 3);
			this.tableLayoutPanelTieGrp1CB.Location = new System.Drawing.Point(25, 15);
			this.tableLayoutPanelTieGrp1CB.Name = "tableLayoutPanelTieGrp1CB";
			this.tableLayoutPanelTieGrp1CB.RowCount = 4;
			this.tableLayoutPanelTieGrp1CB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp1CB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp1CB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp1CB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp1CB.Size = new System.Drawing.Size(300, 120);
			this.tableLayoutPanelTieGrp1CB.TabIndex = 8;
			this.tableLayoutPanelTieGrp1CB.Visible = false;
			// 
			// lblTieGrp1CB_Label
			// 
			this.lblTieGrp1CB_Label.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp1CB_Label.AutoSize = true;
			this.lblTieGrp1CB_Label.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp1CB_Label.Location = new System.Drawing.Point(3, 68);
			this.lblTieGrp1CB_Label.Name = "lblTieGrp1CB_Label";
			this.lblTieGrp1CB_Label.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp1CB_Label.TabIndex = 18;
			this.lblTieGrp1CB_Label.Text = "Enter tie group label";
			// 
			// lblTieGrp1CB_CB
			// 
			this.lblTieGrp1CB_CB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp1CB_CB.AutoSize = true;
			this.lblTieGrp1CB_CB.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp1CB_CB.Location = new System.Drawing.Point(3, 8);
			this.lblTieGrp1CB_CB.Name = "lblTieGrp1CB_CB";
			this.lblTieGrp1CB_CB.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp1CB_CB.TabIndex = 2;
			this.lblTieGrp1CB_CB.Text = "Enter CB label";
			// 
			// txtTieGrp1CB_CB
			// 
			this.txtTieGrp1CB_CB.Location = new System.Drawing.Point(3, 33);
			this.txtTieGrp1CB_CB.Name = "txtTieGrp1CB_CB";
			this.txtTieGrp1CB_CB.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp1CB_CB.TabIndex = 11;
			// 
			// txtTieGrp1CB_Label
			// 
			this.txtTieGrp1CB_Label.Location = new System.Drawing.Point(3, 93);
			this.txtTieGrp1CB_Label.Name = "txtTieGrp1CB_Label";
			this.txtTieGrp1CB_Label.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp1CB_Label.TabIndex = 14;
			// 
			// tableLayoutPanelTieGrp1Isolator
			// 
			this.tableLayoutPanelTieGrp1Isolator.ColumnCount = 1;
			this.tableLayoutPanelTieGrp1Isolator.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelTieGrp1Isolator.Controls.Add(this.lblTieGrp1Isolator_Label, 0, 2);
			this.tableLayoutPanelTieGrp1Isolator.Controls.Add(this.lblTieGrp1Isolator_Iso, 0, 0);
			this.tableLayoutPanelTieGrp1Isolator.Controls.Add(this.txtTieGrp1Isolator_Iso, 0, 1);
			this.tableLayoutPanelTieGrp1Isolator.Controls.Add(this.txtTieGrp1Isolator_Label, 0, 3);
			this.tableLayoutPanelTieGrp1Isolator.Location = new System.Drawing.Point(25, 15);
			this.tableLayoutPanelTieGrp1Isolator.Name = "tableLayoutPanelTieGrp1Isolator";
			this.tableLayoutPanelTieGrp1Isolator.RowCount = 4;
			this.tableLayoutPanelTieGrp1Isolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp1Isolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp1Isolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp1Isolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelTieGrp1Isolator.Size = new System.Drawing.Size(300, 120);
			this.tableLayoutPanelTieGrp1Isolator.TabIndex = 9;
			this.tableLayoutPanelTieGrp1Isolator.Visible = false;
			// 
			// lblTieGrp1Isolator_Label
			// 
			this.lblTieGrp1Isolator_Label.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp1Isolator_Label.AutoSize = true;
			this.lblTieGrp1Isolator_Label.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp1Isolator_Label.Location = new System.Drawing.Point(3, 68);
			this.lblTieGrp1Isolator_Label.Name = "lblTieGrp1Isolator_Label";
			this.lblTieGrp1Isolator_Label.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp1Isolator_Label.TabIndex = 18;
			this.lblTieGrp1Isolator_Label.Text = "Enter tie group label";
			// 
			// lblTieGrp1Isolator_Iso
			// 
			this.lblTieGrp1Isolator_Iso.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTieGrp1Isolator_Iso.AutoSize = true;
			this.lblTieGrp1Isolator_Iso.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblTieGrp1Isolator_Iso.Location = new System.Drawing.Point(3, 8);
			this.lblTieGrp1Isolator_Iso.Name = "lblTieGrp1Isolator_Iso";
			this.lblTieGrp1Isolator_Iso.Size = new System.Drawing.Size(294, 13);
			this.lblTieGrp1Isolator_Iso.TabIndex = 0;
			this.lblTieGrp1Isolator_Iso.Text = "Enter isolator label";
			// 
			// txtTieGrp1Isolator_Iso
			// 
			this.txtTieGrp1Isolator_Iso.Location = new System.Drawing.Point(3, 33);
			this.txtTieGrp1Isolator_Iso.Name = "txtTieGrp1Isolator_Iso";
			this.txtTieGrp1Isolator_Iso.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp1Isolator_Iso.TabIndex = 13;
			// 
			// txtTieGrp1Isolator_Label
			// 
			this.txtTieGrp1Isolator_Label.Location = new System.Drawing.Point(3, 93);
			this.txtTieGrp1Isolator_Label.Name = "txtTieGrp1Isolator_Label";
			this.txtTieGrp1Isolator_Label.Size = new System.Drawing.Size(294, 20);
			this.txtTieGrp1Isolator_Label.TabIndex = 14;
			// 
			// tableLayoutPanelFdrGrp1Isolator
			// 
			this.tableLayoutPanelFdrGrp1Isolator.ColumnCount = 1;
			this.tableLayoutPanelFdrGrp1Isolator.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelFdrGrp1Isolator.Controls.Add(this.lblFdrGrp1Isolator_Iso, 0, 0);
			this.tableLayoutPanelFdrGrp1Isolator.Controls.Add(this.lblFdrGrp1Isolator_CB, 0, 2);
			this.tableLayoutPanelFdrGrp1Isolator.Controls.Add(this.lblFdrGrp1Isolator_CT, 0, 4);
			this.tableLayoutPanelFdrGrp1Isolator.Controls.Add(this.lblFdrGrp1Isolator_Label, 0, 6);
			this.tableLayoutPanelFdrGrp1Isolator.Controls.Add(this.txtFdrGrp1Isolator_Label, 0, 7);
			this.tableLayoutPanelFdrGrp1Isolator.Controls.Add(this.txtFdrGrp1Isolator_CT, 0, 5);
			this.tableLayoutPanelFdrGrp1Isolator.Controls.Add(this.txtFdrGrp1Isolator_CB, 0, 3);
			this.tableLayoutPanelFdrGrp1Isolator.Controls.Add(this.txtFdrGrp1Isolator_Iso, 0, 1);
			this.tableLayoutPanelFdrGrp1Isolator.Location = new System.Drawing.Point(25, 15);
			this.tableLayoutPanelFdrGrp1Isolator.Name = "tableLayoutPanelFdrGrp1Isolator";
			this.tableLayoutPanelFdrGrp1Isolator.RowCount = 8;
			this.tableLayoutPanelFdrGrp1Isolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp1Isolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp1Isolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp1Isolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp1Isolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp1Isolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp1Isolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp1Isolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrp1Isolator.Size = new System.Drawing.Size(300, 240);
			this.tableLayoutPanelFdrGrp1Isolator.TabIndex = 10;
			this.tableLayoutPanelFdrGrp1Isolator.Visible = false;
			// 
			// lblFdrGrp1Isolator_Iso
			// 
			this.lblFdrGrp1Isolator_Iso.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFdrGrp1Isolator_Iso.AutoSize = true;
			this.lblFdrGrp1Isolator_Iso.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblFdrGrp1Isolator_Iso.Location = new System.Drawing.Point(3, 8);
			this.lblFdrGrp1Isolator_Iso.Name = "lblFdrGrp1Isolator_Iso";
			this.lblFdrGrp1Isolator_Iso.Size = new System.Drawing.Size(294, 13);
			this.lblFdrGrp1Isolator_Iso.TabIndex = 0;
			this.lblFdrGrp1Isolator_Iso.Text = "Enter isolator label";
			// 
			// lblFdrGrp1Isolator_CB
			// 
			this.lblFdrGrp1Isolator_CB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFdrGrp1Isolator_CB.AutoSize = true;
			this.lblFdrGrp1Isolator_CB.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblFdrGrp1Isolator_CB.Location = new System.Drawing.Point(3, 68);
			this.lblFdrGrp1Isolator_CB.Name = "lblFdrGrp1Isolator_CB";
			this.lblFdrGrp1Isolator_CB.Size = new System.Drawing.Size(294, 13);
			this.lblFdrGrp1Isolator_CB.TabIndex = 2;
			this.lblFdrGrp1Isolator_CB.Text = "Enter CB label";
			// 
			// lblFdrGrp1Isolator_CT
			// 
			this.lblFdrGrp1Isolator_CT.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFdrGrp1Isolator_CT.AutoSize = true;
			this.lblFdrGrp1Isolator_CT.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblFdrGrp1Isolator_CT.Location = new System.Drawing.Point(3, 128);
			this.lblFdrGrp1Isolator_CT.Name = "lblFdrGrp1Isolator_CT";
			this.lblFdrGrp1Isolator_CT.Size = new System.Drawing.Size(294, 13);
			this.lblFdrGrp1Isolator_CT.TabIndex = 3;
			this.lblFdrGrp1Isolator_CT.Text = "Enter CT label";
			// 
			// lblFdrGrp1Isolator_Label
			// 
			this.lblFdrGrp1Isolator_Label.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFdrGrp1Isolator_Label.AutoSize = true;
			this.lblFdrGrp1Isolator_Label.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblFdrGrp1Isolator_Label.Location = new System.Drawing.Point(3, 188);
			this.lblFdrGrp1Isolator_Label.Name = "lblFdrGrp1Isolator_Label";
			this.lblFdrGrp1Isolator_Label.Size = new System.Drawing.Size(294, 13);
			this.lblFdrGrp1Isolator_Label.TabIndex = 4;
			this.lblFdrGrp1Isolator_Label.Text = "Enter feeder label";
			// 
			// txtFdrGrp1Isolator_Label
			// 
			this.txtFdrGrp1Isolator_Label.Location = new System.Drawing.Point(3, 213);
			this.txtFdrGrp1Isolator_Label.Name = "txtFdrGrp1Isolator_Label";
			this.txtFdrGrp1Isolator_Label.Size = new System.Drawing.Size(294, 20);
			this.txtFdrGrp1Isolator_Label.TabIndex = 9;
			// 
			// txtFdrGrp1Isolator_CT
			// 
			this.txtFdrGrp1Isolator_CT.Location = new System.Drawing.Point(3, 153);
			this.txtFdrGrp1Isolator_CT.Name = "txtFdrGrp1Isolator_CT";
			this.txtFdrGrp1Isolator_CT.Size = new System.Drawing.Size(294, 20);
			this.txtFdrGrp1Isolator_CT.TabIndex = 10;
			// 
			// txtFdrGrp1Isolator_CB
			// 
			this.txtFdrGrp1Isolator_CB.Location = new System.Drawing.Point(3, 93);
			this.txtFdrGrp1Isolator_CB.Name = "txtFdrGrp1Isolator_CB";
			this.txtFdrGrp1Isolator_CB.Size = new System.Drawing.Size(294, 20);
			this.txtFdrGrp1Isolator_CB.TabIndex = 11;
			// 
			// txtFdrGrp1Isolator_Iso
			// 
			this.txtFdrGrp1Isolator_Iso.Location = new System.Drawing.Point(3, 33);
			this.txtFdrGrp1Isolator_Iso.Name = "txtFdrGrp1Isolator_Iso";
			this.txtFdrGrp1Isolator_Iso.Size = new System.Drawing.Size(294, 20);
			this.txtFdrGrp1Isolator_Iso.TabIndex = 13;
			// 
			// tableLayoutPanelFdrGrpNoIsolator
			// 
			this.tableLayoutPanelFdrGrpNoIsolator.ColumnCount = 1;
			this.tableLayoutPanelFdrGrpNoIsolator.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelFdrGrpNoIsolator.Controls.Add(this.lblFdrGrpNoIsolator_CB, 0, 0);
			this.tableLayoutPanelFdrGrpNoIsolator.Controls.Add(this.lblFdrGrpNoIsolator_CT, 0, 2);
			this.tableLayoutPanelFdrGrpNoIsolator.Controls.Add(this.lblFdrGrpNoIsolator_Label, 0, 4);
			this.tableLayoutPanelFdrGrpNoIsolator.Controls.Add(this.txtFdrGrpNoIsolator_Label, 0, 5);
			this.tableLayoutPanelFdrGrpNoIsolator.Controls.Add(this.txtFdrGrpNoIsolator_CT, 0, 3);
			this.tableLayoutPanelFdrGrpNoIsolator.Controls.Add(this.txtFdrGrpNoIsolator_CB, 0, 1);
			this.tableLayoutPanelFdrGrpNoIsolator.Location = new System.Drawing.Point(25, 15);
			this.tableLayoutPanelFdrGrpNoIsolator.Name = "tableLayoutPanelFdrGrpNoIsolator";
			this.tableLayoutPanelFdrGrpNoIsolator.RowCount = 6;
			this.tableLayoutPanelFdrGrpNoIsolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrpNoIsolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrpNoIsolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrpNoIsolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrpNoIsolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrpNoIsolator.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tableLayoutPanelFdrGrpNoIsolator.Size = new System.Drawing.Size(300, 180);
			this.tableLayoutPanelFdrGrpNoIsolator.TabIndex = 11;
			this.tableLayoutPanelFdrGrpNoIsolator.Visible = false;
			// 
			// lblFdrGrpNoIsolator_CB
			// 
			this.lblFdrGrpNoIsolator_CB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFdrGrpNoIsolator_CB.AutoSize = true;
			this.lblFdrGrpNoIsolator_CB.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblFdrGrpNoIsolator_CB.Location = new System.Drawing.Point(3, 8);
			this.lblFdrGrpNoIsolator_CB.Name = "lblFdrGrpNoIsolator_CB";
			this.lblFdrGrpNoIsolator_CB.Size = new System.Drawing.Size(294, 13);
			this.lblFdrGrpNoIsolator_CB.TabIndex = 2;
			this.lblFdrGrpNoIsolator_CB.Text = "Enter CB label";
			// 
			// lblFdrGrpNoIsolator_CT
			// 
			this.lblFdrGrpNoIsolator_CT.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFdrGrpNoIsolator_CT.AutoSize = true;
			this.lblFdrGrpNoIsolator_CT.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblFdrGrpNoIsolator_CT.Location = new System.Drawing.Point(3, 68);
			this.lblFdrGrpNoIsolator_CT.Name = "lblFdrGrpNoIsolator_CT";
			this.lblFdrGrpNoIsolator_CT.Size = new System.Drawing.Size(294, 13);
			this.lblFdrGrpNoIsolator_CT.TabIndex = 3;
			this.lblFdrGrpNoIsolator_CT.Text = "Enter CT label";
			// 
			// lblFdrGrpNoIsolator_Label
			// 
			this.lblFdrGrpNoIsolator_Label.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.lblFdrGrpNoIsolator_Label.AutoSize = true;
			this.lblFdrGrpNoIsolator_Label.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblFdrGrpNoIsolator_Label.Location = new System.Drawing.Point(3, 128);
			this.lblFdrGrpNoIsolator_Label.Name = "lblFdrGrpNoIsolator_Label";
			this.lblFdrGrpNoIsolator_Label.Size = new System.Drawing.Size(294, 13);
			this.lblFdrGrpNoIsolator_Label.TabIndex = 4;
			this.lblFdrGrpNoIsolator_Label.Text = "Enter feeder label";
			// 
			// txtFdrGrpNoIsolator_Label
			// 
			this.txtFdrGrpNoIsolator_Label.Location = new System.Drawing.Point(3, 153);
			this.txtFdrGrpNoIsolator_Label.Name = "txtFdrGrpNoIsolator_Label";
			this.txtFdrGrpNoIsolator_Label.Size = new System.Drawing.Size(294, 20);
			this.txtFdrGrpNoIsolator_Label.TabIndex = 9;
			// 
			// txtFdrGrpNoIsolator_CT
			// 
			this.txtFdrGrpNoIsolator_CT.Location = new System.Drawing.Point(3, 93);
			this.txtFdrGrpNoIsolator_CT.Name = "txtFdrGrpNoIsolator_CT";
			this.txtFdrGrpNoIsolator_CT.Size = new System.Drawing.Size(294, 20);
			this.txtFdrGrpNoIsolator_CT.TabIndex = 10;
			// 
			// txtFdrGrpNoIsolator_CB
			// 
			this.txtFdrGrpNoIsolator_CB.Location = new System.Drawing.Point(3, 33);
			this.txtFdrGrpNoIsolator_CB.Name = "txtFdrGrpNoIsolator_CB";
			this.txtFdrGrpNoIsolator_CB.Size = new System.Drawing.Size(294, 20);
			this.txtFdrGrpNoIsolator_CB.TabIndex = 11;
			// 
			// tableLayoutPanelOkCancel
			// 
			this.tableLayoutPanelOkCancel.ColumnCount = 2;
			this.tableLayoutPanelOkCancel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.tableLayoutPanelOkCancel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.tableLayoutPanelOkCancel.Controls.Add(this.btnCancel, 1, 0);
			this.tableLayoutPanelOkCancel.Controls.Add(this.btnOk, 0, 0);
			this.tableLayoutPanelOkCancel.Location = new System.Drawing.Point(25, 390);
			this.tableLayoutPanelOkCancel.Name = "tableLayoutPanelOkCancel";
			this.tableLayoutPanelOkCancel.RowCount = 1;
			this.tableLayoutPanelOkCancel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.tableLayoutPanelOkCancel.Size = new System.Drawing.Size(300, 30);
			this.tableLayoutPanelOkCancel.TabIndex = 12;
			// 
			// EditLabelsDialog
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 14F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
			this.ClientSize = new System.Drawing.Size(344, 428);
			this.Controls.Add(this.tableLayoutPanelFdrGrp1Isolator);
			this.Controls.Add(this.tableLayoutPanelTieGrp2Isolators1CB2CT);
			this.Controls.Add(this.tableLayoutPanelOkCancel);
			this.Controls.Add(this.tableLayoutPanelFdrGrpNoIsolator);
			this.Controls.Add(this.tableLayoutPanelTieGrp1Isolator);
			this.Controls.Add(this.tableLayoutPanelTieGrp1CB);
			this.Controls.Add(this.tableLayoutPanelTieGrp2Isolators1CB);
			this.Controls.Add(this.tableLayoutPanelTieGrp2Isolators1CB1CT);
			this.Controls.Add(this.tableLayoutPanelFdrGrp2Isolators);
			this.Controls.Add(this.tableLayoutPanelBusbar);
			this.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "EditLabels";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Edit Labels";
			this.tableLayoutPanelFdrGrp2Isolators.ResumeLayout(false);
			this.tableLayoutPanelFdrGrp2Isolators.PerformLayout();
			this.tableLayoutPanelBusbar.ResumeLayout(false);
			this.tableLayoutPanelBusbar.PerformLayout();
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.ResumeLayout(false);
			this.tableLayoutPanelTieGrp2Isolators1CB2CT.PerformLayout();
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.ResumeLayout(false);
			this.tableLayoutPanelTieGrp2Isolators1CB1CT.PerformLayout();
			this.tableLayoutPanelTieGrp2Isolators1CB.ResumeLayout(false);
			this.tableLayoutPanelTieGrp2Isolators1CB.PerformLayout();
			this.tableLayoutPanelTieGrp1CB.ResumeLayout(false);
			this.tableLayoutPanelTieGrp1CB.PerformLayout();
			this.tableLayoutPanelTieGrp1Isolator.ResumeLayout(false);
			this.tableLayoutPanelTieGrp1Isolator.PerformLayout();
			this.tableLayoutPanelFdrGrp1Isolator.ResumeLayout(false);
			this.tableLayoutPanelFdrGrp1Isolator.PerformLayout();
			this.tableLayoutPanelFdrGrpNoIsolator.ResumeLayout(false);
			this.tableLayoutPanelFdrGrpNoIsolator.PerformLayout();
			this.tableLayoutPanelOkCancel.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
