/*
 * Builds a Windows Forms tool strip of image buttons for editing a PSL diagram: selection modes,
 * element insertion, pasting a text field, zooming and printing. The constructor creates the
 * buttons in InitializeButtons and then adds them to Items in display order. Each button carries
 * its ToolbarActions value in Tag. OnItemClicked keeps at most one button checked and reports the
 * outcome through the ButtonChecked delegate, so a handler can read the action from the reported
 * button's Tag. UncheckAllButtons clears the selection without any notification.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Controls;
using Studio.View.Module.Document.Properties;

namespace Studio.View.Module.Document.PSLDocumentToolbars
{
    /// <summary>
    /// This is the toolbar in the ui for pslDocument
    /// </summary>
    public class PSLDocumentToolbar : ToolStrip
    {
        #region Enums

        /// <summary>
        /// TOOLBAR_ACTION
        /// </summary>
        public enum ToolbarActions
        {
            /// <summary>
            /// Each member is stored in the Tag of exactly one button in InitializeButtons, so a
            /// handler can map a reported button back to its action.
            /// </summary>
            OneOutOfNSelection, 
            MOutOfNSelection,
            BooleanEquation,
            InsertInput,
            InsertAND,
            InsertFlipFlop,
            InsertOR,
            InsertOutput,
            PasteTextField,
            ZoomIn,
            ZoomOut,
            ZoomToFit,
            Print,
            PrintPreview          	 
        };
        #endregion

        #region Controls

        private ToolStripButton mTSBDebugRefreshView;

        /// <summary>
        /// The selection-mode buttons are check-on-click, and so are the insertion and paste
        /// buttons, so together they act as one single-choice tool group.
        /// </summary>
        private ToolStripButton m1OutOfNSelection;
        private ToolStripButton mMOutOfNSelection;
        private ToolStripButton mBooleanEquation;

        private ToolStripSeparator mSeparator1;
        private ToolStripButton mInsertInput;
        private ToolStripButton mInsertAND;
        private ToolStripButton mInsertFlipFlop;
        private ToolStripButton mInsertOR;
        private ToolStripButton mInsertOutput;
       
        private ToolStripSeparator mSeparator2;
        private ToolStripButton mPasteTextField;
        
        private ToolStripSeparator mSeparator3;
        /// <summary>
        /// The zoom and print buttons are created with CheckOnClick false, so they fire a one-shot
        /// command rather than staying pressed.
        /// </summary>
        private ToolStripButton mZoomIn;
        private ToolStripButton mZoomOut;
        private ToolStripButton mZoomToFit;

        private ToolStripSeparator mSeparator4;
        private ToolStripButton mPrint;
        private ToolStripButton mPrintPreview;		
		#endregion

        #region CTOR
        /// <summary>
        /// PSLDocumentToolbar
        /// </summary>
        public PSLDocumentToolbar()
        {
            // Layout is suspended while the buttons are built and added, then resumed and
            // performed once at the end, so the strip is measured a single time instead of after
            // every change.
            this.SuspendLayout();
            this.InitializeButtons();

            // Display order is the array order: the three selection modes and the flip-flop
            // button, then a separator before paste, a separator before the zoom group, and a
            // separator before print and print preview. Only items in this array take part in
            // OnItemClicked and UncheckAllButtons, because both walk Items.
            this.Items.AddRange(new ToolStripItem[]{m1OutOfNSelection, 
                                                    mMOutOfNSelection, 
                                                    mBooleanEquation,
                                                    mInsertFlipFlop,
                                                    mSeparator2, 
                                                    mPasteTextField,
                                                    mSeparator3,
                                                    mZoomIn,
                                                    mZoomOut,
                                                    mZoomToFit,
                                                    mSeparator4,
                                                    mPrint,
													mPrintPreview});
            // No move grip is drawn, so the strip shows only its buttons.
            this.GripStyle = ToolStripGripStyle.Hidden;

            this.Location = new Point(0, 0);
            // The initial bounds are the top-left of the parent at 899 by 25 pixels, the same
            // height given to the separators.
            this.Size = new Size(899, 25);
            this.TabIndex = 3;
            this.Text = "Settings Commands";
            this.Renderer = new RoundLessToolStripRenderer();

            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
        #region Events

        /// <summary>
        /// ButtonChecked is invoked from OnItemClicked for the clicked button only. Its argument is
        /// that button when it was unchecked at that point, and null when it was already checked.
        /// It is a public field rather than an event, so plain assignment replaces earlier handlers
        /// unless they are combined with +=.
        /// </summary>
        public delegate void ToolbarButtonCheckedDelegate(ToolStripButton button);
        public ToolbarButtonCheckedDelegate ButtonChecked;
        #endregion

        #region Private Methods
		/// <summary>
		/// Initialize buttons
		/// </summary>
        private void InitializeButtons()
        {
            // Built with a refresh image and check-on-click, and hidden at the end of this method.
            this.mTSBDebugRefreshView = new ToolStripButton()
            {
                DisplayStyle = ToolStripItemDisplayStyle.Image,
                Image = Resources.RefreshDocViewHS,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(23, 22),
                Text = @"Refresh (DEBUG)",
                CheckOnClick = true
            };

            // Every button below follows the same pattern. Magenta pixels in the image are drawn
            // transparent. No Text is set, so the image and the tooltip identify the button. Tag
            // holds the ToolbarActions value for the action.
            this.m1OutOfNSelection = new ToolStripButton()
            {
                Enabled = true,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(80, 20),
                ToolTipText = "'1 out of n' selection",
                Image = Resources.PSL1OutOfN,
                CheckOnClick = true,
                Tag = ToolbarActions.OneOutOfNSelection
            };

            this.mMOutOfNSelection = new ToolStripButton()
            {
                Enabled = true,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(80, 20),
                ToolTipText = "'m out of n' selection",
                Image = Resources.PSLMOutOfN,
                CheckOnClick = true,
                Tag = ToolbarActions.MOutOfNSelection
            };

            this.mBooleanEquation = new ToolStripButton()
            {
                Enabled = true,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(80, 20),
                ToolTipText = "Boolean equation",
                Image = Resources.PSLBoolEquation,
                CheckOnClick = true,
                Tag = ToolbarActions.BooleanEquation
            };

            // Separators are 6 by 25 pixels, matching the strip height.
            this.mSeparator1 = new ToolStripSeparator()
            {
                Size = new Size(6, 25),
                
            };

            this.mInsertInput = new ToolStripButton()
            {
                Enabled = true,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(80, 20),
                ToolTipText = "Insert input",
                Image = Resources.PSLInsertInput,
                CheckOnClick = true,
                Tag = ToolbarActions.InsertInput
            };

            this.mInsertAND = new ToolStripButton()
            {
                Enabled = true,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(80, 20),
                ToolTipText = "Insert AND element",
                Image = Resources.PSLInsertAND,
                CheckOnClick = true,
                Tag = ToolbarActions.InsertAND
            };

            this.mInsertOR = new ToolStripButton()
            {
                Enabled = true,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(80, 20),
                ToolTipText = "Insert OR element",
                Image = Resources.PSLInsertOR,
                CheckOnClick = true,
                Tag = ToolbarActions.InsertOR
            };
            this.mInsertOutput = new ToolStripButton()
            {
                Enabled = true,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(80, 20),
                ToolTipText = "Insert output",
                Image = Resources.PSLInsertOutput,
                CheckOnClick = true,
                Tag = ToolbarActions.InsertOutput
            };

            this.mSeparator2 = new ToolStripSeparator()
            {
                Size = new Size(6, 25)
            };

            this.mPasteTextField = new ToolStripButton()
            {
                Enabled = true,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(80, 20),
                ToolTipText = "Paste text field",
                Image = Resources.PSLPasteText,
                CheckOnClick = true,
                Tag = ToolbarActions.PasteTextField
            }; 

            this.mSeparator3 = new ToolStripSeparator()
            {
                Size = new Size(6, 25)
            };

            this.mZoomIn = new ToolStripButton()
            {
                Enabled = true,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(80, 20),
                ToolTipText = "Zoom In",
                Image = Resources.Plus,
                CheckOnClick = false,
                Tag = ToolbarActions.ZoomIn
            };

            this.mZoomOut = new ToolStripButton()
            {
                Enabled = true,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(80, 20),
                ToolTipText = "Zoom Out",
                Image = Resources.Minus,
                CheckOnClick = false,
                Tag = ToolbarActions.ZoomOut
            };

            this.mZoomToFit = new ToolStripButton()
            {
                Enabled = true,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(80, 20),
                ToolTipText = "Zoom To Fit",
                Image = Resources.AddTableHS,
                CheckOnClick = false,
                Tag = ToolbarActions.ZoomToFit
            };

            // The flip-flop button is created after the zoom buttons, but its place on the strip
            // comes from the AddRange order, where it follows the selection buttons.
            this.mInsertFlipFlop = new ToolStripButton()
            {
                Enabled = true,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(80, 20),
                ToolTipText = "Insert Flip-Flop",
                Image = Resources.PSLInsertFlipFlop,
                CheckOnClick = true,
                Tag = ToolbarActions.InsertFlipFlop
            };


            this.mSeparator4 = new ToolStripSeparator()
            {
                Size = new Size(6, 25)
            };

            this.mPrint = new ToolStripButton()
            {
                Enabled = true,
                ImageTransparentColor = Color.Magenta,
                Size = new Size(80, 20),
                ToolTipText = "Print",
                Image = Resources.PanelPrinter,
                CheckOnClick = false,
                Tag = ToolbarActions.Print
            };
			// This resource is converted with ToBitmap before being assigned to Image, unlike the
			// other buttons, whose resources are assigned directly.
			this.mPrintPreview = new ToolStripButton()
			{
				Enabled = true,
				ImageTransparentColor = Color.Magenta,
				Size = new Size(80, 20),
				ToolTipText = "Print Preview",
				Image = Resources.print_preview.ToBitmap(),
				CheckOnClick = false,
				Tag = ToolbarActions.PrintPreview
			};

            this.mTSBDebugRefreshView.Visible = false;
        }
        #endregion

        #region Protected Methods
		/// <summary>
		/// Change language
		/// </summary>
		/// <param name="rm">IResourceManager</param>
        public virtual void ChangeLanguage(IResourceManager rm)
        {
        }
		/// <summary>
		/// To be added to component event arg
		/// </summary>
		/// <param name="e">The <see cref="System.Windows.Forms.ToolStripItemClickedEventArgs" /> instance containing the event data.</param>
        protected override void OnItemClicked(ToolStripItemClickedEventArgs e)
        {
            // Walks every item, not only buttons; separators fail the ToolStripButton cast and are
            // skipped.
            foreach(ToolStripItem clickedItem in this.Items)
            {
                ToolStripButton item = clickedItem as ToolStripButton;
                if(item != null)
                {
                    // Any other checked button is unchecked, so after a click at most the clicked
                    // button can remain checked, giving radio-style selection across the whole
                    // strip.
                    if (item.Checked && clickedItem != e.ClickedItem)
                    {
                        item.Checked = false;
                    }

                    // The notification is sent only for the clicked item, and only when a handler
                    // is attached.
                    if (clickedItem == e.ClickedItem && ButtonChecked != null)
                    {
                        // Checked is read here, before the base handler runs. For example, a first
                        // click on the '1 out of n' button reports that button, and a second click
                        // on it, while it is checked, reports null. Zoom and print buttons are not
                        // toggled by clicking, so they are normally reported as themselves.
                        if (item.Checked)
                        {
                            ButtonChecked(null);
                        }
                        else
                        {
                            ButtonChecked(item);
                        }
                    }
                }
            }

            // The base call raises the ItemClicked event for outside subscribers after the check
            // states have been adjusted.
            base.OnItemClicked(e);
        }
        #endregion

        #region Public methods
        /// <summary>
        /// UncheckAllButtons
        /// </summary>
        public void UncheckAllButtons()
        {
            // Clears every checked button in Items without invoking ButtonChecked, so listeners
            // are not told about the reset.
            foreach(var item in this.Items)
            {
                ToolStripButton item1 = item as ToolStripButton;
                if(item1 != null && item1.Checked)
                {
                    item1.Checked = false;
                }
            }
        }
        #endregion
    }
}
