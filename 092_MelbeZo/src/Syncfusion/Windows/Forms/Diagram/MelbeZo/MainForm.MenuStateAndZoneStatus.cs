/*
 * Keeps the main form's menus and status labels in step with the current state. The idle handler
 * recomputes every menu item's Enabled state on each call from the active scheme, its model and
 * the selection counts, then disables most File and Edit items when the Dynamic Synoptic mode is
 * active. UpdateZoneStatus lets gDS fill a zone status record from measurement data and then
 * colors a caller-supplied set of labels from its flags. InitializeZoneStatus resets all three
 * phases' labels and alarm controls to their not-available look. The closing handler logs the
 * device off when any phase is connected, and the language handlers switch the UI culture, refresh
 * the texts and save the choice.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;
using System.Threading;
using Syncfusion.Windows.Forms.Tools.XPMenus;
using Syncfusion.Windows.Forms.Diagram;
using Syncfusion.Windows.Forms.Diagram.Controls;

using MelbeZo.Globals;
using Syncfusion.Windows.Forms.Diagram.Dynamic_Synoptic;
using Communication = MelbeZo.Communication_Settings;
using Main = MelbeZo.Main;
using Measurement_Data_Database;

namespace Syncfusion.Windows.Forms.Diagram.MelbeZo 
{
	/// <summary>
	/// Summary description for MainForm.
	/// </summary>
	public partial class MainForm : System.Windows.Forms.Form
	{
		#region Look of window while content processing
		/// <summary>
		/// OnIdle, called when main form is idle
		/// </summary>

		private void OnIdle(object sender, System.EventArgs eventArgs)
		{
            // Both ActiveScheme and its Model must be non-null before any member below is read.
            // When either is null, the else branch disables everything that needs an open document
            // and leaves only New, Open and Exit usable. No state is carried between calls: each
            // call sets every item from scratch.
            if (ActiveScheme != null && ActiveScheme.Model != null)
            {
                    //
                    // Update file menu
                    //

                    mnuFileNew.Enabled = true;
                    mnuFileOpen.Enabled = true;
                    mnuFileExit.Enabled = true;
                    mnuFileClose.Enabled = true;
                    mnuFileSave.Enabled = true;
                    mnuFileSaveAs.Enabled = true;
                    mnuFilePageSetup.Enabled = true;
                    mnuFilePrint.Enabled = true;
                    mnuFilePrintPreview.Enabled = true;

                    //
                    // Update edit menu
                    //
                    mnuEditUndo.Enabled = ActiveScheme.Model.HistoryManager.CanUndo;
                    // Undo and Redo follow the model's HistoryManager, so any command that records
                    // history changes these items on the next call without extra code here.
                    mnuEditRedo.Enabled = ActiveScheme.Model.HistoryManager.CanRedo;
                    // Cut and Copy need exactly one selected item as well as CanCut or CanCopy.
                    // With two or more items selected, both stay disabled even when the scheme
                    // allows the operation. These two read the View's selection list, while Clear
                    // and the Format items below read the Controller's.
                    mnuEditCut.Enabled = ActiveScheme.CanCut && ActiveScheme.View.SelectionList.Count == 1;
                    mnuEditCopy.Enabled = ActiveScheme.CanCopy && ActiveScheme.View.SelectionList.Count == 1;
                    // Paste depends only on CanPaste and not on the selection.
                    mnuEditPaste.Enabled = ActiveScheme.CanPaste;
                    mnuEditSelectAll.Enabled = true;
                    mnuEditClearAll.Enabled = true;
                    // Clear needs a non-empty controller selection. Clear All stays enabled
                    // whenever a model exists, even with nothing selected.
                    mnuEditClear.Enabled = ActiveScheme.Controller.SelectionList.Count > 0;

                    //
                    // Format Menu
                    //
                    if (ActiveScheme.Controller.SelectionList.Count >= 2)
                    {
                        // Alignment is offered only with two or more selected items. A count of 1
                        // falls to the else branch and disables both align items.
                        this.mnuFormatAlignTop.Enabled = true;
                        this.mnuFormatAlignBottom.Enabled = true;  
                    }
                    else
                    {
                        this.mnuFormatAlignTop.Enabled = false;
                        this.mnuFormatAlignBottom.Enabled = false;
                    }

                    if (ActiveScheme.Controller.SelectionList.Count >= 1)
                    {  
                        // Nudging accepts any non-empty selection. A count of 0 disables all four
                        // directions together.
                        this.mnuFormatNudgeLeft.Enabled = true;
                        this.mnuFormatNudgeRight.Enabled = true;
                        this.mnuFormatNudgeUp.Enabled = true;
                        this.mnuFormatNudgeDown.Enabled = true;
                    }
                    else
                    {
                        this.mnuFormatNudgeLeft.Enabled = false;
                        this.mnuFormatNudgeRight.Enabled = false;
                        this.mnuFormatNudgeUp.Enabled = false;
                        this.mnuFormatNudgeDown.Enabled = false;
                    }
                    //
                    // View Menu
                    //
                    this.mnuViewZoomIn.Enabled = true;
                    this.mnuViewZoomOut.Enabled = true;
                    this.cboZoomToPercent.Enabled = true;

                    this.mnuViewGrid.Enabled = true;
                    // The check mark mirrors the view's grid visibility on every call, so toggling
                    // the grid elsewhere shows up here on the next call.
                    this.mnuViewGrid.Checked = ActiveScheme.View.Grid.Visible;


                    ////////////////////////////////////
                    // Added for activate text tool
                    this.mnuActivateTxtTool.Enabled = true;
            }
            else
            {
                /////////////////////////////////
                // Enable
                mnuFileNew.Enabled = true;
                mnuFileOpen.Enabled = true;
                mnuFileExit.Enabled = true;

                /////////////////////////////////
                // Disable
                mnuFileClose.Enabled = false;
                // Without a model, every item that acts on a document is disabled, including the
                // View and Format items.
                mnuFileSave.Enabled = false;
                mnuFileSaveAs.Enabled = false;
                mnuFilePageSetup.Enabled = false;
                mnuFilePrint.Enabled = false;
                mnuFilePrintPreview.Enabled = false;

                mnuEditUndo.Enabled = false;
                mnuEditRedo.Enabled = false;
                mnuEditCut.Enabled = false;
                mnuEditCopy.Enabled = false;
                mnuEditPaste.Enabled = false;
                mnuEditSelectAll.Enabled = false;
                mnuEditClear.Enabled = false;
                mnuEditClearAll.Enabled = false;

                this.mnuFormatAlignTop.Enabled = false;
                this.mnuFormatAlignBottom.Enabled = false;
                
                this.mnuFormatNudgeLeft.Enabled = false;
                this.mnuFormatNudgeRight.Enabled = false;
                this.mnuFormatNudgeUp.Enabled = false;
                this.mnuFormatNudgeDown.Enabled = false;
                
                this.mnuViewZoomIn.Enabled = false;
                this.mnuViewZoomOut.Enabled = false;
                this.cboZoomToPercent.Enabled = false;

                this.mnuViewGrid.Enabled = false;
                this.mnuViewGrid.Checked = false;

                // The device and mode items are set only in this no-model branch. While a model
                // exists, this method never touches them, so they keep whatever state other code
                // gave them.
                this.mnuDeviceConnectToP746.Enabled = false;
                this.mnuDeviceStartStopPolling.Enabled = false;
				this.mnuDeviceGetDevData.Enabled = false;
				this.mnuModeSwitchBwSeAndDs.Enabled = false;

               	/////////////////////////////////////////
				// Disable
				this.mnuActivateTxtTool.Enabled = false;
            }	

			//////////////////////////////////////////////////////////
			// If Dynamic Synoptic Mode activated
			// Disable some items
			if (teActiveSchemeMode.DynamicSynopticMode == gActiveSchemeMode)
			{
				// This check runs after both branches above and overrides them. In Dynamic
				// Synoptic mode, every File item except Exit is disabled, matched by reference
				// against mnuFileExit. Moving this block before the branches would let them
				// re-enable the items.
				for (int i=0;i<this.mnuFile.Items.Count;i++)
				{
					if (this.mnuFile.Items[i] != this.mnuFileExit)
					{
						this.mnuFile.Items[i].Enabled = false;
					}
				}
				
				for (int i=0;i<this.mnuEdit.Items.Count;i++)
				{
					// Every Edit item is disabled, including Undo and Redo, whatever the history
					// manager reports.
					this.mnuEdit.Items[i].Enabled = false;
				}

				// The text tool is also switched off here, overriding the true that the model
				// branch set.
				this.mnuActivateTxtTool.Enabled = false;
			}
		}
      
		#endregion

		#region Correct ACSI classes supports - for displaying distance fault location

        /// <summary>
        /// The labels arrive as parameters, so one method can color any phase's set, such as the
        /// PhaseA, PhaseB or PhaseC labels that InitializeZoneStatus resets. zoneStatus and
        /// tripLatchTime are passed by ref, so the caller's own variables hold the updated values
        /// after the call.
        /// </summary>
        private void UpdateZoneStatus(MDDB measurementData, ref tstZoneStatus zoneStatus, ref double tripLatchTime,

                                               System.Windows.Forms.Label lbl87BBProtStatus,
                                               System.Windows.Forms.Label lbl50BFProtStatus,
                                               System.Windows.Forms.Label lbl87BBTripStatus,
                                               System.Windows.Forms.Label lbl50BFTripStatus,
                                               System.Windows.Forms.Label lblCZBlockedStatus,
                                               System.Windows.Forms.Label lblZ1BlockedStatus,
                                               System.Windows.Forms.Label lblZ2BlockedStatus,
                                               System.Windows.Forms.Label lblZ3BlockedStatus,
                                               System.Windows.Forms.Label lblZ4BlockedStatus,
                                               System.Windows.Forms.Label lblZ1TripStatus,
                                               System.Windows.Forms.Label lblZ2TripStatus,
                                               System.Windows.Forms.Label lblZ3TripStatus,
                                               System.Windows.Forms.Label lblZ4TripStatus)
			{
                // This call must come first. It fills zoneStatus and tripLatchTime from the
                // measurement data, and every color choice below reads the record as it stands
                // after this call.
                gDS.UpdateZoneStatus(measurementData, ref zoneStatus, ref tripLatchTime);

                //////////////////////
                // 87BB prot status
                if (zoneStatus.bo87BBProtStatus == true)
                {
                    // A true protection flag shows the blocked color, and anything else shows the
                    // OK color. The 50BF flag below follows the same rule.
                    lbl87BBProtStatus.ForeColor = COLORS.PROTECTION_BLOCKED;
                }
                //87BB prot status OK
                else
                {
                    lbl87BBProtStatus.ForeColor = COLORS.PROTECTION_OK;
                }

                //////////////////////
                // 50BF prot status
                if (zoneStatus.bo50BFProtStatus == true)
                {
                    lbl50BFProtStatus.ForeColor = COLORS.PROTECTION_BLOCKED;
                }
                //50BF prot status OK
                else
                {
                    lbl50BFProtStatus.ForeColor = COLORS.PROTECTION_OK;
                }

                //////////////////////
                // 87BB trip status
                if (zoneStatus.bo87BBTripStatus == true)
                {
                    // Trip flags use the TRIPPED and NO_TRIP colors, which are separate from the
                    // protection and zone-blocking colors.
                    lbl87BBTripStatus.ForeColor = COLORS.TRIPPED;
                }
                //87BB trip signal not active
                else
                {
                    lbl87BBTripStatus.ForeColor = COLORS.NO_TRIP;
                }

                //////////////////////
                // 50BF trip status
                if (zoneStatus.bo50BFTripStatus == true)
                {
                    lbl50BFTripStatus.ForeColor = COLORS.TRIPPED;
                }
                //50BF trip signal not active
                else
                {
                    lbl50BFTripStatus.ForeColor = COLORS.NO_TRIP;
                }

                ///////////////////
                // C-Zone blocked
                if (zoneStatus.boCZBlockedStatus == true)
                {
                    // Order matters here. Blocked wins over the alarm, so blocked=true with
                    // alarm=true shows ZONE_BLOCKED. Only blocked=false with alarm=true shows
                    // ZONE_DIFF_AND_NOT_BLOCKED.
                    lblCZBlockedStatus.ForeColor = COLORS.ZONE_BLOCKED;
                }
                // - Model 4&5 - CZ diff exceeded, not send to other terminal & not blocked
                else if (zoneStatus.boCZAlmStatus == true)
                {
                    lblCZBlockedStatus.ForeColor = COLORS.ZONE_DIFF_AND_NOT_BLOCKED;
                }
                else if (zoneStatus.boCZBlockedStatus == false)
                {
                    // This branch is reached only when the alarm flag is not true.
                    lblCZBlockedStatus.ForeColor = COLORS.ZONE_NOT_BLOCKED;
                }
                // - Model 3 - Status has not been updated yet
                else
                {
                    // This is the fallback when boCZBlockedStatus matches neither true nor false
                    // in the tests above.
                    lblCZBlockedStatus.ForeColor = COLORS.NOT_AVAILABLE;
                }

                ///////////////////
                // Z1 blocked
                if (zoneStatus.boZ1BlockedStatus == true)
                {
                    // Z1 and Z2 are always updated, whatever the IED's feature set.
                    lblZ1BlockedStatus.ForeColor = COLORS.ZONE_BLOCKED;
                }
                else
                {
                    lblZ1BlockedStatus.ForeColor = COLORS.ZONE_NOT_BLOCKED;
                }

                ///////////////////
                // Z2 blocked
                if (zoneStatus.boZ2BlockedStatus == true)
                {
                    lblZ2BlockedStatus.ForeColor = COLORS.ZONE_BLOCKED;
                }
                else
                {
                    lblZ2BlockedStatus.ForeColor = COLORS.ZONE_NOT_BLOCKED;
                }
                
                // Z3 and Z4 are recolored only when the active IED supports four zones. Otherwise
                // their labels keep their previous color, such as NOT_AVAILABLE from
                // InitializeZoneStatus.
                if (IEDFeaturesInfo.Is4ZonesSupported(gActiveSchemeIED))
                {
                    ///////////////////
                    // Z3 blocked
                    if (zoneStatus.boZ3BlockedStatus == true)
                    {
                        lblZ3BlockedStatus.ForeColor = COLORS.ZONE_BLOCKED;
                    }
                    else
                    {
                        lblZ3BlockedStatus.ForeColor = COLORS.ZONE_NOT_BLOCKED;
                    }

                    ///////////////////
                    // Z4 blocked
                    if (zoneStatus.boZ4BlockedStatus == true)
                    {
                        lblZ4BlockedStatus.ForeColor = COLORS.ZONE_BLOCKED;
                    }
                    else
                    {
                        lblZ4BlockedStatus.ForeColor = COLORS.ZONE_NOT_BLOCKED;
                    }
                }

                ////////////////
                // Z1 trip status
                if (zoneStatus.boZ1TripStatus == true)
                {
                    // Z1 and Z2 trip labels are always updated, matching the blocked labels above.
                    lblZ1TripStatus.ForeColor = COLORS.TRIPPED;
                }
                //Z1 trip signal not active
                else
                {
                    lblZ1TripStatus.ForeColor = COLORS.NO_TRIP;
                }

                ////////////////
                // Z2 trip status
                if (zoneStatus.boZ2TripStatus == true)
                {
                    lblZ2TripStatus.ForeColor = COLORS.TRIPPED;
                }
                //Z2 trip signal not active
                else
                {
                    lblZ2TripStatus.ForeColor = COLORS.NO_TRIP;
                }

                // The same four-zone check gates the Z3 and Z4 trip labels, so on a two-zone IED
                // they also keep their earlier color.
                if (IEDFeaturesInfo.Is4ZonesSupported(gActiveSchemeIED))
                {
                    ////////////////
                    // Z3 trip status
                    if (zoneStatus.boZ3TripStatus == true)
                    {
                        lblZ3TripStatus.ForeColor = COLORS.TRIPPED;
                    }
                    //Z3 trip signal not active
                    else
                    {
                        lblZ3TripStatus.ForeColor = COLORS.NO_TRIP;
                    }

                    ////////////////
                    // Z4 trip status
                    if (zoneStatus.boZ4TripStatus == true)
                    {
                        lblZ4TripStatus.ForeColor = COLORS.TRIPPED;
                    }
                    //Z4 trip signal not active
                    else
                    {
                        lblZ4TripStatus.ForeColor = COLORS.NO_TRIP;
                    }
                }
				
			}

            //Initialize zone status
            private void InitializeZoneStatus()
            {
                //Label Zone prot status
                lbl87BBProtStatusPhaseA.ForeColor = COLORS.NOT_AVAILABLE;
                // Every phase's label goes to NOT_AVAILABLE, including the Z3 and Z4 labels.
                // UpdateZoneStatus never repaints those on IEDs without four zones, so they keep
                // this color.
                lbl50BFProtStatusPhaseA.ForeColor = COLORS.NOT_AVAILABLE;
                lbl87BBProtStatusPhaseB.ForeColor = COLORS.NOT_AVAILABLE;
                lbl50BFProtStatusPhaseB.ForeColor = COLORS.NOT_AVAILABLE;
                lbl87BBProtStatusPhaseC.ForeColor = COLORS.NOT_AVAILABLE;
                lbl50BFProtStatusPhaseC.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Trip status
                lbl87BBTripStatusPhaseA.ForeColor = COLORS.NOT_AVAILABLE;
                lbl50BFTripStatusPhaseA.ForeColor = COLORS.NOT_AVAILABLE;
                lbl87BBTripStatusPhaseB.ForeColor = COLORS.NOT_AVAILABLE;
                lbl50BFTripStatusPhaseB.ForeColor = COLORS.NOT_AVAILABLE;
                lbl87BBTripStatusPhaseC.ForeColor = COLORS.NOT_AVAILABLE;
                lbl50BFTripStatusPhaseC.ForeColor = COLORS.NOT_AVAILABLE;

                //Label C Zone blocked
                lblCZBlockedStatusPhaseA.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z1 blocked
                lblZ1BlockedStatusPhaseA.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z2 blocked
                lblZ2BlockedStatusPhaseA.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z3 blocked
                lblZ3BlockedStatusPhaseA.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z4 blocked
                lblZ4BlockedStatusPhaseA.ForeColor = COLORS.NOT_AVAILABLE;

                //Label C Zone blocked
                lblCZBlockedStatusPhaseB.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z1 blocked
                lblZ1BlockedStatusPhaseB.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z2 blocked
                lblZ2BlockedStatusPhaseB.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z3 blocked
                lblZ3BlockedStatusPhaseB.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z4 blocked
                lblZ4BlockedStatusPhaseB.ForeColor = COLORS.NOT_AVAILABLE;

                //Label C Zone blocked
                lblCZBlockedStatusPhaseC.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z1 blocked
                lblZ1BlockedStatusPhaseC.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z2 blocked
                lblZ2BlockedStatusPhaseC.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z3 blocked
                lblZ3BlockedStatusPhaseC.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z4 blocked
                lblZ4BlockedStatusPhaseC.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z1 trip status
                lblZ1TripStatusPhaseA.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z2 trip status
                lblZ2TripStatusPhaseA.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z3 trip status
                lblZ3TripStatusPhaseA.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z4 trip status
                lblZ4TripStatusPhaseA.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z1 trip status
                lblZ1TripStatusPhaseB.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z2 trip status
                lblZ2TripStatusPhaseB.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z3 trip status
                lblZ3TripStatusPhaseB.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z4 trip status
                lblZ4TripStatusPhaseB.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z1 trip status
                lblZ1TripStatusPhaseC.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z2 trip status
                lblZ2TripStatusPhaseC.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z3 trip status
                lblZ3TripStatusPhaseC.ForeColor = COLORS.NOT_AVAILABLE;

                //Label Z4 trip status
                lblZ4TripStatusPhaseC.ForeColor = COLORS.NOT_AVAILABLE;

                // Alarm status
                cboAlarmSignalsPhaseA.Items.Clear();
                // Together with phase A's list above, each phase's alarm signal list starts empty.
                cboAlarmSignalsPhaseB.Items.Clear();
                cboAlarmSignalsPhaseC.Items.Clear();

                // Each phase's alarm label shows the disabled bitmap.
                lblAlarmStatusPhaseA.Image = BMP.STATUS_DISABLED;
                lblAlarmStatusPhaseB.Image = BMP.STATUS_DISABLED;
                lblAlarmStatusPhaseC.Image = BMP.STATUS_DISABLED;

                // The alarm combo and label of each phase are disabled, so no alarm control can be
                // used until other code enables them again.
                cboAlarmSignalsPhaseA.Enabled = false;
                lblAlarmStatusPhaseA.Enabled = false;
                cboAlarmSignalsPhaseB.Enabled = false;
                lblAlarmStatusPhaseB.Enabled = false;
                cboAlarmSignalsPhaseC.Enabled = false;
                lblAlarmStatusPhaseC.Enabled = false;
            }

		#endregion

        #region MainForm_FormClosing
        /// <summary>
        /// Logoff runs only when at least one of the three phase connection flags is set. The form
        /// first switches to idle mode and then logs off with the active scheme's P746 mode and
        /// IED. If no phase is connected, nothing happens. e.Cancel is never set, so closing always
        /// goes ahead.
        /// </summary>
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            //check all possible cases of connection
            if (  Communication.Communication.gP746PhaseAConnectionStatus ||
                  Communication.Communication.gP746PhaseBConnectionStatus ||
                  Communication.Communication.gP746PhaseCConnectionStatus  )
            {
                //switch to idle mode
                this.SwitchToIdleModeOnFormClose();

                //logoff device
                Communication.Communication.LogOffDevice(gActiveSchemeP746Mode, gActiveSchemeIED);
            }
        }

        #endregion

        #region Select English Language

        private void mnuLanguageEnglish_Click(object sender, System.EventArgs e)
        {
            // != compares references here, because CultureInfo does not overload the operator.
            // Choosing the culture object that is already active does nothing: there is no refresh
            // and no save.
            if (Thread.CurrentThread.CurrentUICulture != Main.Program.m_EnglishCulture)
            {
                // The culture is set before RefreshCurrentLocalisation so that the refresh loads
                // texts for the new language.
                Thread.CurrentThread.CurrentUICulture = Main.Program.m_EnglishCulture;
                this.RefreshCurrentLocalisation();

                // The choice is saved only after the UI has been refreshed, and only when the
                // language actually changed.
                LNG_SEL.SaveLanguageSettings(LNG.ENGLISH);
            }
        }

        #endregion

        #region Select French Language
        private void mnuLanguageFrench_Click(object sender, System.EventArgs e)
        {
            // This follows the same pattern as English: a reference check against the French
            // culture object, then set the culture, refresh and save.
            if (Thread.CurrentThread.CurrentUICulture != Main.Program.m_FrenchCulture)
            {
                Thread.CurrentThread.CurrentUICulture = Main.Program.m_FrenchCulture;
                this.RefreshCurrentLocalisation();

                LNG_SEL.SaveLanguageSettings(LNG.FRENCH);
            }
        }
        #endregion

        #region Select Spanish Language
        private void mnuLanguageSpanish_Click(object sender, System.EventArgs e)
        {
            // The Spanish culture is applied only when it is not already the current object. The
            // refresh follows the culture change, and the save comes last.
            if (Thread.CurrentThread.CurrentUICulture != Main.Program.m_SpanishCulture)
            {
                Thread.CurrentThread.CurrentUICulture = Main.Program.m_SpanishCulture;
                this.RefreshCurrentLocalisation();

                LNG_SEL.SaveLanguageSettings(LNG.SPANISH);
            }
        }

        #endregion

        #region Select German Language
        private void mnuLanguageGerman_Click(object sender, System.EventArgs e)
        {
            // The German culture object must differ by reference from the current one before
            // anything is changed or saved.
            if (Thread.CurrentThread.CurrentUICulture != Main.Program.m_GermanCulture)
            {
                Thread.CurrentThread.CurrentUICulture = Main.Program.m_GermanCulture;
                this.RefreshCurrentLocalisation();

                LNG_SEL.SaveLanguageSettings(LNG.GERMAN);
            }
        }
        #endregion

        #region Select Russian Language
        private void mnuLanguageRussian_Click(object sender, System.EventArgs e)
        {
            // The Russian culture is set first so that RefreshCurrentLocalisation reloads texts in
            // it. LNG.RUSSIAN is then saved.
            if (Thread.CurrentThread.CurrentUICulture != Main.Program.m_RussianCulture)
            {
                Thread.CurrentThread.CurrentUICulture = Main.Program.m_RussianCulture;
                this.RefreshCurrentLocalisation();

                LNG_SEL.SaveLanguageSettings(LNG.RUSSIAN);
            }
        }
        #endregion

        #region Select Chinese Language
        private void mnuLanguageChinese_Click(object sender, System.EventArgs e)
        {
            // This follows the same order as the other language handlers: culture, then refresh,
            // then LNG_SEL.SaveLanguageSettings with LNG.CHINESE.
            if (Thread.CurrentThread.CurrentUICulture != Main.Program.m_ChineseCulture)
            {
                Thread.CurrentThread.CurrentUICulture = Main.Program.m_ChineseCulture;
                this.RefreshCurrentLocalisation();

                LNG_SEL.SaveLanguageSettings(LNG.CHINESE);
            }
        }
        #endregion
	}
}
