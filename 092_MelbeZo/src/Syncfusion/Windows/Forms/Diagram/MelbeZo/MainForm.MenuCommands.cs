using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Threading;
using System.Media;
using Syncfusion.Windows.Forms;
using Syncfusion.Windows.Forms.Tools;
using Syncfusion.Windows.Forms.Diagram;
using Syncfusion.Windows.Forms.Diagram.Controls;
using Syncfusion.Windows.Forms.Diagram.MelbeZo;
using Syncfusion.Windows.Forms.Diagram.Scheme_Editor;
using Syncfusion.Windows.Forms.Diagram.Dynamic_Synoptic;
using Syncfusion.Windows.Forms.Diagram.Scheme_Validation;
using System.IO;
using MelbeZo.Globals;
using MelbeZo.Communication_Settings;
using Diagram_Wrapper;
using PollTimer;

namespace Syncfusion.Windows.Forms.Diagram.MelbeZo
{
	public partial class MainForm : System.Windows.Forms.Form
	{

        /// <summary>
        /// Handle DesignForm closing. Check isto see if the scheme has been modified or not
        /// and prompt to save it if there are any changes to be saved.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DesignForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // A scheme reload or an application exit closes this form on purpose, so no save
            // prompt or mode teardown is done; the status refresh at the end is skipped as well.
            if (ActiveDesignForm.SchemeReloadReqStatus || gCloseApplication)
            {
                return;
            }

            if (gActiveSchemeMode == teActiveSchemeMode.SchemeEditorMode)
            {
                if (ActiveScheme.Model.Modified)
                {
                    
                    // Any answer that is not Yes or No cancels the close, so the scheme stays
                    // open.
                    switch (MsgBox.Show(MSG.SAVE_SCHEME_BEFORE_CLOSING, MsgType.Warning, MsgBoxButtons.YesNoCancel))
                    {
                        case DialogResult.Yes:
                            // A failed or cancelled save keeps the form open, so unsaved changes
                            // are not lost.
                            if (SaveScheme())
                            {
                                this.UnlockScheme();                                
                                gActiveSchemeMode = teActiveSchemeMode.Idle;
                            }
                            else
                            {
                                e.Cancel = true;
                            }
                            break;

                        case DialogResult.No:
                            // The zoom box is cleared, and its change handler returns at once for
                            // an empty value.
                            cboZoomToPercent.TextBoxValue = "";
                            this.UnlockScheme();                            
                            gActiveSchemeMode = teActiveSchemeMode.Idle;
                            break;

                        case DialogResult.Cancel:
                            e.Cancel = true;
                            break;

                        default:
                            e.Cancel = true;
                            break;
                    }
                }
                else
                {
                    cboZoomToPercent.TextBoxValue = "";
                    this.UnlockScheme();
                }

            }
            else if (gActiveSchemeMode == teActiveSchemeMode.DynamicSynopticMode)
            {
                // The connection state is read before SwitchToIdleModeOnFormClose, because that
                // method clears all three flags; without this copy LogOffDevice would never run.
                bool bPhaseConnectionStatus = false;

                if ( Communication.gP746PhaseAConnectionStatus || 
                	Communication.gP746PhaseBConnectionStatus ||
                	Communication.gP746PhaseCConnectionStatus )
                {
                    bPhaseConnectionStatus = true;
                }

                // Teardown and log-off happen only when the user closes the form; other close
                // reasons skip them.
                if( e.CloseReason == CloseReason.UserClosing )
                {
                    SwitchToIdleModeOnFormClose();

                	// Close the connections with the device if it is currently connected.
                	if(bPhaseConnectionStatus)
					{
                    	Communication.LogOffDevice(gActiveSchemeP746Mode, gActiveSchemeIED);
					}
                }                
            }

            // This runs after every close path, the cancelled ones included, so the status bar
            // shows the mode and connection state as they now stand.
            UpdateCommunicationStatus();
            UpdateDeviceStatus();
        }


        /// <summary>
        /// Handle the file closing activity if the view is in the dynamic synoptic mode.
        /// </summary>
        private void SwitchToIdleModeOnFormClose()
        {
            if (Communication.gP746PhaseAConnectionStatus || 
            	Communication.gP746PhaseBConnectionStatus ||
            	Communication.gP746PhaseCConnectionStatus ) 
            {
            	// To prevent OnPollTimer call back routines from being called
            	// while frm close event processing is happening.
            	// To prevent displaying ugly MsgBox-es to the user if some 
            	// of the functions called by the OnPollTmr call back routine
            	// returns unsuccessfully.
                gPollTmr.StopPollingTimer();
                // The handler is removed as well as the timer being stopped, so a tick already
                // queued cannot run the polling code once the connections below are closed.
                gPollTmr.OnPollTmrElapsed -= new PollTmrElapsed(gPollTmr_OnPollTmrElapsed);

                gDS.StopDynamicSynopticMode();
                mnuDeviceCommSetup.Enabled = true;
                mnuDeviceConnectToP746.Enabled = true;
                mnuDeviceSetPollTmr.Enabled = true;
                mnuDeviceSetTripLatchPeriod.Enabled = true;
                mnuModeSwitchBwSeAndDs.Enabled = true;                
                mnuDeviceGetDevData.Enabled = false;
                mnuDeviceStartStopPolling.Enabled = false;
                 
                // The connection flags are cleared before the connections are closed, so every
                // check of these flags sees the device as disconnected from this point on.
                Communication.gP746PhaseAConnectionStatus = false;
                Communication.gP746PhaseBConnectionStatus = false;
                Communication.gP746PhaseCConnectionStatus = false;
                Communication.CloseConnectionsWithP746();

                UpdateP746ModeAndVtZone();

                lvZonePhaseValues.Items.Clear();
                InitializeZoneStatus();
            }

            // The mode passes through SchemeEditorMode and ends as Idle only after the idle
            // handler is registered again.
            gActiveSchemeMode = teActiveSchemeMode.SchemeEditorMode;
            mnuModeSwitchBwSeAndDs.Text = MNU_TXT.SWT_TO_DS_MODE;
            this.UnlockScheme();
            HideMeasurementsWindow();
            ShowToolbox();
            this.Refresh();

            mnuDeviceStartStopPolling.Enabled = false;
            mnuDeviceConnectToP746.Enabled = false;
            mnuDeviceSetPollTmr.Enabled = true;
            mnuDeviceSetTripLatchPeriod.Enabled = true;
            cboZoomToPercent.TextBoxValue ="";

            RegisterIdleEventHandler();
            gActiveSchemeMode = teActiveSchemeMode.Idle;
        }


		/// <summary>
		/// File menu within the mainform to open scheme files.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuFileOpen_Click(object sender, System.EventArgs e)
		{
			if (ActiveScheme != null)
			{
				MsgBox.Show(MSG.CLOSE_SCHEME_BEFORE_OPENING_NEW_SCHEME, MsgType.Error, MsgBoxButtons.Ok);
				return;
			}

			ofdOpenScheme.FileName = gRecentFile;
			ofdOpenScheme.InitialDirectory = gRecentFolder;
			if (ofdOpenScheme.ShowDialog(this) != DialogResult.OK)
			{
				return;
			}

			gRecentFile = ofdOpenScheme.FileName;
			gRecentFolder = System.IO.Path.GetDirectoryName(ofdOpenScheme.FileName);

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			DesignForm desForm = new DesignForm();
			if (!LockScheme(ofdOpenScheme.FileName))
			{
				desForm.Close();
				MsgBox.Show(FILE_OPEN_ERROR, MsgType.Error, MsgBoxButtons.Ok);
				return;
			}

			// LockScheme only tested that the file can be locked; the lock is released before
			// OpenFile reads the file.
			this.UnlockScheme();
			if (!desForm.OpenFile(ofdOpenScheme.FileName))
			{
				desForm.Close();
				return;
			}

			// The lock was released before OpenFile and is taken again here, so the opened file
			// stays locked while the form shows it.
			LockScheme(ofdOpenScheme.FileName);
			desForm.MdiParent = this;
			desForm.Show();
            // The closing handler is attached only after the form is shown, so the earlier Close
            // calls on a failed lock or load never reach the save prompt.
            desForm.FormClosing += new FormClosingEventHandler(DesignForm_FormClosing);
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;


			bool bModeInfoFoundInScheme = false;

			try
			{
				// Any exception from reading the mode node, such as a Tag that is not a
				// teP746Mode, counts as the mode being absent.
				bModeInfoFoundInScheme = GetModeInfofromScheme();
			}
			catch
			{
				bModeInfoFoundInScheme = false;
			}

			if ( bModeInfoFoundInScheme == false )
			{
				MsgBox.Show(MSG.P746_MODE_INFO_NOT_FOUND_IN_SCHEME, MsgType.Error, 
					MsgBoxButtons.Ok);
				// A scheme without a P746 mode cannot be edited or run, so the form is closed
				// again straight after it was shown.
				desForm.Close();
				return;
			}
			else
			{
				// Default to Scheme version 1.0 and 1K IED scheme if the 
				// scheme version and IED type node is not found.
				if (GetSchemeVersionfromScheme() == false || GetIEDTypefromScheme() == false)
				{
					gActiveSchemeVersion = teSchemeVersion.Version_1_0;
					gActiveSchemeIED = teIED.P746_1K_IED;
				}

                ActiveDesignForm.DefineSchemeEditorConstraints( gActiveSchemeP746Mode, gActiveSchemeIED);
                // The IED type and version are written back into the scheme, so the defaults above
                // become part of the file on its next save.
                ActiveDesignForm.InsertIEDType(gActiveSchemeIED);
                ActiveDesignForm.InsertSchemeVersion(gActiveSchemeVersion);
				gSV.PerformDynamicZoneAssociation(ActiveScheme);
                // Inserting the type and version nodes and making the zone association marks the
                // model modified; clearing the flag stops a save prompt for a file the user has
                // not changed.
                ActiveDesignForm.Scheme.Model.Modified = false;
                mnuModeSwitchBwSeAndDs.Enabled = true;
                gActiveSchemeMode = teActiveSchemeMode.SchemeEditorMode;
                UpdateCommunicationStatus();
                UpdateDeviceStatus();
                InitialiseZoomPercent();
			}
		}


		/// <summary>
		/// Subroutine called from the File Open routine to get the P746
		/// mode information from within the scheme. 
		/// </summary>
		/// <returns> True if found successfully and False otherwise.</returns>
		private bool GetModeInfofromScheme()
		{
            NodeCollection tNodes = this.ActiveScheme.Model.Nodes;
            TextNode tNode = null;			

            if (tNodes != null && tNodes.Count != 0)
            {
                for (int iNodeCount=0; iNodeCount < tNodes.Count; iNodeCount++)
                {
                    Node tnode = tNodes[iNodeCount];
                    // Nodes are matched by name prefix, and the first match decides the result,
                    // even if it has no Tag or a value that is not handled.
                    if (tnode is TextNode && tnode.Name.StartsWith("SchemeMode"))
                    {
						tNode = tnode as TextNode;

						if ( tNode.Tag == null )
						{
							// Doesnt have the P746 Mode information
							return false;
						}
						
						// The cast throws if the Tag is not a teP746Mode; the caller catches this
						// and treats it as missing mode information.
						switch((teP746Mode)tNode.Tag)
						{
							case teP746Mode.One_Box_Mode :
								gActiveSchemeP746Mode = teP746Mode.One_Box_Mode;
								return true;
								
							case teP746Mode.Three_Box_Mode :
								gActiveSchemeP746Mode = teP746Mode.Three_Box_Mode;
								return true;
								
							default :
								return false;
						}
					}					
				}
			}

			// Doesnt have the P746 Mode information
			return false;
		}
        
        
        /// <summary>
        /// Subroutine called from the File Open routine to get the IED type 
        /// information from within the scheme. 
        /// </summary>
        /// <returns> True if found successfully and False otherwise.</returns>
        private bool GetIEDTypefromScheme()
        {
            NodeCollection tNodes = this.ActiveScheme.Model.Nodes;
            TextNode tNode = null;			

            if (tNodes != null && tNodes.Count != 0)
            {
                for (int iNodeCount=0; iNodeCount < tNodes.Count; iNodeCount++)
                {
                    Node tnode = tNodes[iNodeCount];
                    if (tnode is TextNode && tnode.Name.StartsWith("IEDType"))
                    {
						tNode = tnode as TextNode;

						if ( tNode.Tag == null )
						{
							// Doesnt have the IED Type information
							return false;
						}
						
						// An unknown IED value returns false, and the open routine then resets
						// both the version and the IED type to their defaults.
						switch((teIED)tNode.Tag)
						{
							case teIED.P746_1K_IED :
								gActiveSchemeIED = teIED.P746_1K_IED;
								return true;
								
							case teIED.P746_1M_IED :
								gActiveSchemeIED = teIED.P746_1M_IED;
								return true;

                            case teIED.P746_2M_IED :
                                gActiveSchemeIED = teIED.P746_2M_IED;
                                return true;

							default :
								return false;
						}
						
					}					
				}
			}

			// IED Type information not found.
			return false;
        }


		/// <summary>
		/// Subroutine called from the File Open routine to get the scheme 
		/// version information from within the scheme. 
		/// </summary>
		/// <returns> True if found successfully and False otherwise.</returns>
		private bool GetSchemeVersionfromScheme()
		{
			NodeCollection tNodes = this.ActiveScheme.Model.Nodes;
			TextNode tNode = null;			

			if (tNodes != null && tNodes.Count != 0)
			{
				for (int iNodeCount=0; iNodeCount < tNodes.Count; iNodeCount++)
				{
					Node tnode = tNodes[iNodeCount];
					if (tnode is TextNode && tnode.Name.StartsWith("SchemeVersion"))
					{
						tNode = tnode as TextNode;

						if ( tNode.Tag == null )
						{
							// Doesnt have the Scheme Version information
							return false;
						}

						// Only versions 1.0 and 2.0 are accepted; any other value returns false.
						switch((teSchemeVersion)tNode.Tag)
						{
							case teSchemeVersion.Version_1_0 :
								gActiveSchemeVersion = teSchemeVersion.Version_1_0;
								return true;

							case teSchemeVersion.Version_2_0 :
								gActiveSchemeVersion = teSchemeVersion.Version_2_0;
								return true;
								
							default :
								return false;
						}						
					}					
				}
			}
			
			// Scheme Version information not found.
			return false;
		}


		/// <summary>
		/// Save the current active scheme file.
		/// </summary>
		/// <returns>True if the scheme is sazed successfully and false otherwise.</returns>
		private bool SaveScheme()
		{
			if (ActiveDesignForm != null)
			{
				// A scheme with no file name is handled as Save As. Cancelling the dialog returns
				// false, which also cancels a pending form close.
				if (!ActiveDesignForm.HasFileName)
				{
					// Save As
					sfdSaveScheme.FileName = gRecentFile;
					sfdSaveScheme.InitialDirectory = gRecentFolder;
					if (sfdSaveScheme.ShowDialog(this) == DialogResult.OK)
					{
						// The new path is tested first. If it cannot be locked, the lock is taken
						// again on the old file and nothing is written.
						if (!LockScheme(sfdSaveScheme.FileName))
						{
							MsgBox.Show(FILE_SAVE_ERROR, MsgType.Error, MsgBoxButtons.Ok);
							LockScheme(ActiveDesignForm.FileName);
							return false;
						}
						// The lock is released before the write and taken again after it, so the
						// file is locked while the scheme is open but not while it is being
						// written.
						this.UnlockScheme();
						ActiveDesignForm.SaveAsFile(sfdSaveScheme.FileName);
						LockScheme(sfdSaveScheme.FileName);
						gRecentFile = sfdSaveScheme.FileName;
						gRecentFolder = System.IO.Path.GetDirectoryName(sfdSaveScheme.FileName);						
					}
					else
					{
						return false;
					}
				}
				else
				{
					// The file is unlocked for the write and locked again afterwards.
					this.UnlockScheme();
					ActiveDesignForm.SaveFile();
					this.LockScheme(ActiveDesignForm.FileName);
				}
			}

			return true;
		}


		/// <summary>
		/// File menu within the mainform to save scheme files.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuFileSave_Click(object sender, System.EventArgs e)
		{
			SaveScheme();
		}

		
		/// <summary>
		/// File menu in the mainForm to save scheme files as.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuFileSaveAs_Click(object sender, System.EventArgs e)
		{
			DesignForm desForm = ActiveDesignForm;
			if (desForm != null)
			{

				if (desForm.HasFileName)
				{
					sfdSaveScheme.FileName = desForm.FileName;
				}

				// This overwrites the name set just above, so the dialog always opens with the
				// most recent file.
				sfdSaveScheme.FileName = gRecentFile;
				sfdSaveScheme.InitialDirectory = gRecentFolder;
				if (sfdSaveScheme.ShowDialog(this) == DialogResult.OK)
				{
					// The current lock is released first, so choosing the same file as the new
					// target can still be locked.
					this.UnlockScheme();
					if (!LockScheme(sfdSaveScheme.FileName))
					{
						MsgBox.Show(FILE_SAVE_ERROR, MsgType.Error, MsgBoxButtons.Ok);
						LockScheme(ActiveDesignForm.FileName);
						return;
					}

					this.UnlockScheme();
					desForm.SaveAsFile(sfdSaveScheme.FileName);
					LockScheme(sfdSaveScheme.FileName);
					gRecentFile = sfdSaveScheme.FileName;
					gRecentFolder = System.IO.Path.GetDirectoryName(sfdSaveScheme.FileName);
				}
			}
		}


		/// <summary>
		/// File menu on the mainform to close the currently active scheme.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuFileClose_Click(object sender, System.EventArgs e)
		{
			if (ActiveDesignForm != null)
			{
				ActiveDesignForm.Close();
			}
		}


		/// <summary>
		/// File menu in the mainform to bring up the page setup for the currently
		/// active scheme.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuFilePageSetup_Click(object sender, System.EventArgs e)
		{
			// Bring up the page setup dialog box for the view.
			PageSetup();
		}


		/// <summary>
		/// File menu in the mainform used to print the currently active scheme.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuFilePrint_Click(object sender, System.EventArgs e)
		{
			Print();
		}


		/// <summary>
		/// File menu in the mainform to get the print preview of the currently
		/// active scheme.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuFilePrintPreview_Click(object sender, System.EventArgs e)
		{
			PrintPreview();
		}


		/// <summary>
		/// File menu in the mainform to close the application. The close action
		/// is filtered in the DesignForm_FormClosing routine.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuFileExit_Click(object sender, System.EventArgs e)
		{
			gCloseApplication = true;
			Close();
		}


		/// <summary>
		/// Edit Menu in the mainform to undo the last action taken
		/// in the currently active scheme.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuEditUndo_Click(object sender, System.EventArgs e)
		{
			if (ActiveScheme != null)
			{
				// To find out what is the top of the stack at present
				ActiveScheme.Model.HistoryManager.GetUndoDescriptions(DEPTH_UNDO_REDO_OPERATION, out gstrUndoRedoDesc);

				// Perform Undo Operation
				ActiveScheme.Model.HistoryManager.Undo();

                // To prevent the new FDR group symbol from being dublicated on creation
                if (gstrUndoRedoDesc == null || gstrUndoRedoDesc.Length == 0 || 
					gstrUndoRedoDesc[0] != "Remove Nodes" || 
					ActiveScheme.View.SelectionList.Count != 1)
                {
					gSV.PerformDynamicZoneAssociation(ActiveScheme);
					return;
                }
                else
                {   
                    classSchemeEditor tNodeDlgBox = new classSchemeEditor();
                    tNodeDlgBox.DefineSchemeEditorConstraints( gActiveSchemeP746Mode, gActiveSchemeIED);
                    tNodeDlgBox.HandleDragAndDropEvent(ActiveScheme);

					gSV.PerformDynamicZoneAssociation(ActiveScheme);
                }               
			}
		}
		

		/// <summary>
		/// Edit Menu in the mainform to redo the last action taken
		/// in the currently active scheme.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuEditRedo_Click(object sender, System.EventArgs e)
		{
			if (ActiveScheme != null)
			{
				// Read before Redo for the same reason as in Undo.
				ActiveScheme.Model.HistoryManager.GetRedoDescriptions(DEPTH_UNDO_REDO_OPERATION, out gstrUndoRedoDesc);
				ActiveScheme.Model.HistoryManager.Redo();

                // To prevent the new FDR group symbol from being dublicated on creation
                if (gstrUndoRedoDesc == null || gstrUndoRedoDesc.Length == 0 || 
					gstrUndoRedoDesc[0] != "Remove Nodes" || 
					ActiveScheme.View.SelectionList.Count != 1)
                {
					gSV.PerformDynamicZoneAssociation(ActiveScheme);
					return;
                }
                else
                {
                    classSchemeEditor tNodeDlgBox = new classSchemeEditor();
                    tNodeDlgBox.DefineSchemeEditorConstraints( gActiveSchemeP746Mode, gActiveSchemeIED);
                    tNodeDlgBox.HandleDragAndDropEvent(ActiveScheme);

					gSV.PerformDynamicZoneAssociation(ActiveScheme);
				}
			}
		}


		/// <summary>
		/// Edit Menu in the mainform to cut the selected items
		/// in the currently active scheme.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuEditCut_Click(object sender, System.EventArgs e)
		{
			if (ActiveScheme != null)
			{
				ActiveScheme.Controller.Cut();				
			}
		}
		
		
		/// <summary>
		/// Edit Menu in the mainform to copy the selected items
		/// in the currently active scheme.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuEditCopy_Click(object sender, System.EventArgs e)
		{
			if (ActiveScheme != null)
			{
				ActiveScheme.Controller.Copy();				
			}
		}


		/// <summary>
		/// Edit Menu in the mainform to paste the selected items
		/// in the currently active scheme.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuEditPaste_Click(object sender, System.EventArgs e)
		{
			if (ActiveScheme != null)
			{
				// Paste only arms the paste tool; the design form places the clipboard contents
				// when it next gets input.
				ActiveDesignForm.PasteToolActivated = true;
				ActiveDesignForm.TextToolActivated = false;			
			}
		}		


		/// <summary>
		/// Edit Menu in the mainform to select all the nodes and edges
		/// in the currently active scheme.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuEditSelectAll_Click(object sender, System.EventArgs e)
		{
			if (ActiveScheme != null)
			{
				ActiveScheme.Controller.SelectAll();
			}
		}


		/// <summary>
		/// Edit Menu in the mainform to delete all the selected nodes and edges
		/// in the currently active scheme.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuEditClear_Click(object sender, System.EventArgs e)
		{
			if (ActiveScheme != null)
			{
				ActiveScheme.Controller.Delete();
			}
		}


		/// <summary>
		/// Edit Menu in the mainform to delete all the nodes and edges
		/// in the currently active scheme.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuEditClearAll_Click(object sender, System.EventArgs e)
		{
			if (ActiveScheme != null)
			{
				// Clear All is Select All followed by Delete, so it is undone as one ordinary
				// delete.
				ActiveScheme.Controller.SelectAll();
				ActiveScheme.Controller.Delete();
			}
		}


		/// <summary>
		/// Bring up a print preview dialog box.
		/// </summary>
		private void PrintPreview()
		{
			try
			{
				Syncfusion.Windows.Forms.Diagram.Controls.Diagram diag = ActiveScheme;
				if (diag != null)
				{
					System.Drawing.Printing.PrintDocument doc = diag.CreatePrintDocument();
					PrintPreviewDialog pvwDlg = new PrintPreviewDialog();
					pvwDlg.StartPosition = FormStartPosition.CenterScreen;
					// Page 0 to 0 with AllPages makes the preview show every page.
					doc.PrinterSettings.FromPage = 0;
					doc.PrinterSettings.ToPage = 0;
					doc.PrinterSettings.PrintRange = System.Drawing.Printing.PrintRange.AllPages;
					pvwDlg.Document = doc;
					pvwDlg.ShowDialog(this);
				}
			}
			catch
			{
				MsgBox.Show(MSG.NO_PRINTERS_INSTALLED, MsgType.Warning, MsgBoxButtons.Ok);
			}
		}


		/// <summary>
		/// Print the scheme.
		/// </summary>
		private void Print()
		{
			try
			{
				Syncfusion.Windows.Forms.Diagram.Controls.Diagram diag = ActiveScheme;
				
                if (diag != null)
				{
					System.Drawing.Printing.PrintDocument doc = diag.CreatePrintDocument();
					System.Windows.Forms.PrintDialog printDlg = new PrintDialog();
					printDlg.Document = doc;
					printDlg.AllowSomePages = true;
					if (printDlg.ShowDialog(this) == DialogResult.OK)
					{
						doc.PrinterSettings = printDlg.PrinterSettings;
                        doc.Print();
					}
				}
			}
			catch
			{
                MsgBox.Show( MSG.NO_PRINTERS_INSTALLED, MsgType.Warning, MsgBoxButtons.Ok);
			}
		}


		/// <summary>
		/// Set the pagesettings for the view to be retained across file saves/opens.
		/// </summary>
		private void PageSetup()
		{
			try
			{
				Syncfusion.Windows.Forms.Diagram.Controls.Diagram diag = ActiveScheme;
				if (diag != null && diag.Model != null)
				{
					// The dialog edits the view's page settings, which are saved with the scheme.
					this.dlgPageSetup.PageSettings = diag.View.PageSettings;					
					if (this.dlgPageSetup.ShowDialog() == DialogResult.OK)
					{
						diag.View.PageSettings = this.dlgPageSetup.PageSettings;
						diag.View.RefreshPageSettings();
						diag.UpdateView();
					}
				}
			}
			catch
			{
                MsgBox.Show(MSG.NO_PRINTERS_INSTALLED, MsgType.Warning, MsgBoxButtons.Ok);
			}
		}


		private void mnuFormatAlignTop_Click(object sender, System.EventArgs e)
		{

		}


		private void mnuFormatAlignBottom_Click(object sender, System.EventArgs e)
		{

		}


		private void mnuFormatNudgeUp_Click(object sender, System.EventArgs e)
		{

		}


		private void mnuFormatNudgeDown_Click(object sender, System.EventArgs e)
		{

		}


		private void mnuFormatNudgeLeft_Click(object sender, System.EventArgs e)
		{

		}


		private void mnuFormatNudgeRight_Click(object sender, System.EventArgs e)
		{

		}


		/// <summary>
		/// View Menu in the mainform used to zoom in the view (200% max).
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuViewZoomIn_Click(object sender, System.EventArgs e)
		{
			// Zoom moves in steps of 25%. From 190% one step in gives 215%, which is above 200%,
			// so nothing changes; the zoom cannot reach 200% exactly from a value that is not a
			// multiple of 25.
			int iMagnification = System.Convert.ToInt32(ActiveScheme.View.Magnification);
			iMagnification += 25;
			if (iMagnification <= 200)
			{
				ActiveScheme.View.Magnification = iMagnification;
				cboZoomToPercent.TextBoxValue = iMagnification.ToString() + "%";
			}
		}


		/// <summary>
		/// View Menu in the mainform used to zoom out in the view (25% min).
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuViewZoomOut_Click(object sender, System.EventArgs e)
		{
			int iMagnification = System.Convert.ToInt32(ActiveScheme.View.Magnification);
			iMagnification -= 25;
			// From 40%, a step out gives 15%, which is below the 25% floor, so the zoom stays at
			// 40%.
			if (iMagnification >= 25 && iMagnification <= 200)
			{
				ActiveScheme.View.Magnification = iMagnification;
				cboZoomToPercent.TextBoxValue = iMagnification.ToString() + "%";
			}
		}


		/// <summary>
		/// View Menu in the mainform to zoom in the view by the required percent
		/// for the current action in the Zoom to percent combo box.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="args"></param>
		private void cboZoomToPercent_TextBoxValueChange(object sender, Syncfusion.Windows.Forms.Tools.XPMenus.TextBoxValueChangeEventArgs args )
		{
			string strNewValue = args.NewValue;
			if ("" == strNewValue || null == strNewValue)
			{
				return;
			}

			// Only the first '%' is removed, so "150%" becomes 150. Text that still does not
			// parse, such as "%%", is ignored.
			int iPos = strNewValue.IndexOf ('%');
			if (iPos >= 0)
			{
				strNewValue = strNewValue.Remove (iPos,1);
			}
			int iMagnification;
			if (!int.TryParse(strNewValue, out iMagnification))
			{
				return;
			}

			// A typed value is not held to the 25 to 200% range used by the menu zoom.
			ActiveScheme.View.Magnification = iMagnification;
		}


		/// <summary>
		/// View Menu in the mainform to make the grid visible or not.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuViewGrid_Click(object sender, System.EventArgs e)
		{
			mnuViewGrid.Checked = !mnuViewGrid.Checked;
			ActiveScheme.View.Grid.Visible = mnuViewGrid.Checked;
			ActiveScheme.Invalidate (true);
		}


		/// <summary>
		/// Device Menu in the mainform to fire the Comm Setup dialog box.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuDeviceCommSetup_Click(object sender, System.EventArgs e)
		{
			Communication.HandleCommSetup();				
			UpdateCommunicationStatus();
			UpdateDeviceStatus();			
			UpdateP746ModeAndVtZone();	
			SetupVTConnectedToLabelVisibility();
			SetupZoneStatusLabelsVisibility();
		}


		/// <summary>
		/// Device Menu in the mainform to connect to one/three P746s
		/// and run in the dynamic synoptic mode.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuDeviceConnectToP746_Click(object sender, System.EventArgs e)
		{
			Communication.HandleConnectToP746( gActiveSchemeP746Mode, gActiveSchemeIED );

			// Start Polling and run the scheme in the dynamic synoptic mode 
			if (	Communication.gP746PhaseAConnectionStatus ||
					Communication.gP746PhaseBConnectionStatus ||
					Communication.gP746PhaseCConnectionStatus	)
			{
				StartPolling();
			}				
		}


		/// <summary>
		/// Device Menu in the mainform to dump the file of required data
		/// as read from the device.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuDeviceGetDevData_Click(object sender, System.EventArgs e)
		{
			DeviceDataDialog deviceDataDlg = new DeviceDataDialog( gActiveSchemeP746Mode );
			deviceDataDlg.ShowDialog();
		}


		/// <summary>
		/// Device Menu in the mainform to bring up the Set Poll Timer
		/// Dialog box.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuDeviceSetPollTmr_Click(object sender, System.EventArgs e)
		{
			SetPollTimerDialog oSetPollTmrDlg = new SetPollTimerDialog();
			
			if( DialogResult.OK == oSetPollTmrDlg.ShowDialog())
			{
				// The dialog stores the new period in Communication.gPollTimer, and it is applied
				// to the running timer only when the user presses OK.
				gPollTmr.SetPollingTimer( Communication.gPollTimer );
			}
		}
        

		/// <summary>
		/// Device Menu in the mainform to stop polling
		/// the P746 when clicked if it is in the dynamic synoptic mode.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void mnuDeviceStartStopPolling_Click(object sender, System.EventArgs e)
		{
			// The item is disabled before StopPolling, so a second click cannot stop polling
			// twice.
			mnuDeviceStartStopPolling.Enabled = false;
			StopPolling();
		}
		

        /// <summary>
        /// Mode Menu in the mainform to switch between Editor and 
        /// Dynapmic Synoptic mode if the focus is on the diagram form
        /// and there is a diagram scheme present within it.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mnuModeSwitchBwSeAndDs_Click(object sender, System.EventArgs e)
        {
            DesignForm desForm = ActiveDesignForm;
            string tFileName = desForm.FileName;

			// Live mode reloads the scheme from its file, so a scheme that has never been saved
			// cannot switch.
			if (false == desForm.HasFileName)
			{
				// Display a msg asking to save the file before switching mode
				MsgBox.Show(MSG.SAVE_SCHEME_BEFORE_SWT_TO_DS_MODE, MsgType.Information, MsgBoxButtons.Ok);
				return;
			}                                
            
            if (teActiveSchemeMode.SchemeEditorMode == gActiveSchemeMode)
            {                
                // Unsaved changes must be saved before switching to the Dynamic Synoptic mode
                if ( desForm.Scheme.Model.Modified )
                {
					MsgBox.Show(MSG.SAVE_SCHEME_BEFORE_SWT_TO_DS_MODE, 
								MsgType.Information, MsgBoxButtons.Ok);
					return;
                }

                // Check validity of FDR Group Assignment
                if ( ActiveDesignForm.SchemeValidStatus == true )
                {                  
					// Check for enough space available to insert the info list controls
					if ( false == gDS.CheckForEnoughSpaceAndInfoListControls(
								ActiveScheme,
								gActiveSchemeP746Mode,
								gActiveSchemeIED ) )
					{
						MsgBox.Show(MSG.NOT_ENOUGH_SPACE, MsgType.Error, MsgBoxButtons.Ok);
						// Lack of space also reloads the file, hides the measurement panel and
						// shows the toolbox again, so the editor starts out in a known state.
						SwitchBackModeToEditor();
						return;
					}                   

                    // Switch Diagram Mode to Dynamic Synoptic mode
					UnlockScheme();
					// The scheme is reloaded from disk so live mode starts from the saved scheme,
					// not from any edits held only in memory.
					ReloadFile();
					ActiveDesignForm.OpenFile(ActiveDesignForm.FileName);
					LockScheme(ActiveDesignForm.FileName);

					// Turn the grid visiblity off as dynamic synoptic mode is being set
					this.HideToolbox();
                    ActiveScheme.View.Grid.Visible = false;

                    gActiveSchemeMode = teActiveSchemeMode.DynamicSynopticMode;
                    mnuModeSwitchBwSeAndDs.Text = MNU_TXT.SWT_TO_SE_MODE;

					UpdateP746ModeAndVtZone();	
					SetupVTConnectedToLabelVisibility();
					SetupZoneMeasurementsTableSize();
					SetupZoneMeasurementsTableColumns();
					ShowMeasurementsWindow();
					SetupMeasurementsDataPanelSize();
					InitializeZoneStatus();
					SetupZoneStatusLabelsVisibility();					                    
                    mnuDeviceConnectToP746.Enabled = true;

                    // Editing controls are disabled, and the idle handler runs once more to update
                    // menu states before it is removed, so idle updates cannot enable edit actions
                    // during live view.
                    gDS.DisableAllControls(ActiveScheme);                    
					OnIdle(null, null);
                    		
					//Before entering dynamic synoptic mode, unregister idle event.
					UnregisterIdleEventHandler();                    
				
				}
                else
                {
					MsgBox.Show(MSG.FDR_GRP_NOT_LINKED_WITH_BB, MsgType.Warning, MsgBoxButtons.Ok);
                }

			}
			else
			{	
				SwitchBackModeToEditor();	
				
				RegisterIdleEventHandler();					
			}
        }


		/// <summary>
		/// Switch back mode to scheme editor from the dynamic synoptic mode
		/// if it is already switched to the dynamic synoptic mode.
		/// </summary>
		private void SwitchBackModeToEditor()
		{
			ActiveScheme.View.Grid.Visible = true;
			gActiveSchemeMode = teActiveSchemeMode.SchemeEditorMode;
			mnuModeSwitchBwSeAndDs.Text = MNU_TXT.SWT_TO_DS_MODE;
                    
			// The lock is released for the reload and taken again afterwards, as in the switch to
			// live mode.
			UnlockScheme();
			ReloadFile();
			this.Refresh();
			ActiveDesignForm.OpenFile(ActiveDesignForm.FileName);
			LockScheme(ActiveDesignForm.FileName);

			HideMeasurementsWindow();
			ShowToolbox();
			
			this.Refresh();

			mnuDeviceStartStopPolling.Enabled = false;
			mnuDeviceConnectToP746.Enabled = false;				
			mnuDeviceSetPollTmr.Enabled = true;
			mnuDeviceSetTripLatchPeriod.Enabled = true;
			// Only the flags are cleared here; the connections are not closed in this method.
			Communication.gP746PhaseAConnectionStatus = false;
			Communication.gP746PhaseBConnectionStatus = false;
			Communication.gP746PhaseCConnectionStatus = false;
        
			UpdateDeviceStatus();
		}


	}
}
