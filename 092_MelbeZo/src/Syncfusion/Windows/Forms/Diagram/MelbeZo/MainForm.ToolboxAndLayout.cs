/*
 * Handles the main form's work around leaving polling mode, loading the three-group toolbox
 * palette with hover tooltips and translated names, holding an exclusive lock on the open scheme
 * file, and sizing and showing the measurement and zone-status panel. The panel's layout depends
 * on the active IED's features, the P746 mode and the communication type. LoadToolBox stores the
 * three palette views in gViewBusbars, gViewBusbarGroups and gViewFeederGroups, and the tooltip
 * and renaming methods read those fields afterwards. LockScheme and UnlockScheme share
 * gFsFileHandle. StopPolling relies on that pair to release the file before it is reloaded and to
 * lock it again afterwards.
 */
#region

using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Resources;
using System.Text;
using System.Windows.Forms;
using MelbeZo.Communication_Settings;
using Diagram_Wrapper;
using MelbeZo.Globals;
using MelbeZo.Help;
using MelbeZo.Main;
using Syncfusion.Windows.Forms.Diagram;
using Syncfusion.Windows.Forms.Diagram.Controls;
using Syncfusion.Windows.Forms.Diagram.Dynamic_Synoptic;
using Syncfusion.Windows.Forms.Diagram.ToolBox;
using Syncfusion.Windows.Forms.Tools;
using Syncfusion.Windows.Forms.Tools.XPMenus;
using Syncfusion.Windows.Forms.Diagram.MelbeZo;

#endregion

namespace Syncfusion.Windows.Forms.Diagram.MelbeZo
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Leaves polling mode: it stops the timer, disconnects and logs off the device, then
        /// rebuilds the design form from the saved file and resets the zone display.
        /// </summary>
        private void StopPolling()
        {
            gPollTmr.StopPollingTimer();
            // Detaches this form's elapsed handler once the timer is stopped, so later elapsed
            // events no longer reach gPollTmr_OnPollTmrElapsed.
            gPollTmr.OnPollTmrElapsed -= gPollTmr_OnPollTmrElapsed;

            gDS.StopDynamicSynopticMode();
            // The menu states are the reverse of those used while polling: setup, connect, timer,
            // latch-period and mode-switch items are enabled again, while fetching device data and
            // starting or stopping polling are disabled.
            mnuDeviceCommSetup.Enabled = true;
            mnuDeviceConnectToP746.Enabled = true;
            mnuDeviceSetPollTmr.Enabled = true;
            mnuDeviceSetTripLatchPeriod.Enabled = true;
            mnuModeSwitchBwSeAndDs.Enabled = true;

            mnuDeviceGetDevData.Enabled = false;
            mnuDeviceStartStopPolling.Enabled = false;

            // All three phase connection flags are cleared before UpdateDeviceStatus, so the
            // status it shows is the disconnected state.
            Communication.gP746PhaseAConnectionStatus = false;
            Communication.gP746PhaseBConnectionStatus = false;
            Communication.gP746PhaseCConnectionStatus = false;
            UpdateDeviceStatus();

            Communication.CloseConnectionsWithP746();
            Communication.LogOffDevice(gActiveSchemeP746Mode, gActiveSchemeIED);
            // The lock handle was opened with FileShare.None, so it is released before ReloadFile
            // and OpenFile read the file again, then LockScheme takes it back for the same file
            // name.
            UnlockScheme();
            ReloadFile();
            ActiveDesignForm.OpenFile(ActiveDesignForm.FileName);
            LockScheme(ActiveDesignForm.FileName);
            ActiveDesignForm.UnRegisterEventHandlers();
            // The reopened scheme stays read-only here: its event handlers are unregistered and
            // its controls disabled, then the zoom, grid, mode and VT-zone display are reset.
            gDS.DisableAllControls(ActiveScheme);
            InitialiseZoomPercent();
            ActiveScheme.View.Grid.Visible = false;
            UpdateP746ModeAndVtZone();
            // Old per-zone measurement rows are cleared before the zone status is initialised
            // again.
            lvZonePhaseValues.Items.Clear();
            InitializeZoneStatus();
        }

        #region Setup Tool box

        /// <summary>
        /// Fills the toolbox from gTB and captures the three palette views that the tooltip
        /// handlers and UpdateToolBoxSymbolsName use later.
        /// </summary>
        private void LoadToolBox()
        {
            Cursor.Current = Cursors.WaitCursor;
            gTB.LoadToolBoxSymbols(toolBox);
            // The code below reads groups 0 to 2 by position as busbars, busbar groups and feeder
            // groups, so any group count other than three is reported as an error and the method
            // stops.
            if (toolBox.GroupBarItems.Count != 3)
            {
                MsgBox.Show(MSG.NO_OBJECTS_FOUND, MsgType.Error, MsgBoxButtons.Ok);
                return;
            }

            // `as` yields null when a group's client is not a PaletteGroupView; the null check
            // below catches that before any view is used.
            gViewBusbars = toolBox.GroupBarItems[0].Client as PaletteGroupView;
            gViewBusbarGroups = toolBox.GroupBarItems[1].Client as PaletteGroupView;
            gViewFeederGroups = toolBox.GroupBarItems[2].Client as PaletteGroupView;

            if ((gViewBusbars == null) || (gViewBusbarGroups == null) || (gViewFeederGroups == null))
            {
                MsgBox.Show(MSG.NO_OBJECTS_FOUND, MsgType.Error, MsgBoxButtons.Ok);
                return;
            }

            // Each palette takes the form's background colour.
            gViewBusbars.BackColor = BackColor;
            gViewBusbarGroups.BackColor = BackColor;
            gViewFeederGroups.BackColor = BackColor;

            // Each view gets its own MouseMove handler, which passes the matching image list to
            // UpdateToolTip.
            gViewBusbars.MouseMove += gViewBusbars_MouseMove;
            gViewBusbarGroups.MouseMove += gViewBusbarGroups_MouseMove;
            gViewFeederGroups.MouseMove += gViewFeederGroups_MouseMove;
            Cursor.Current = Cursors.Default;
        }

        //for the item popup
        private void gViewBusbarGroups_MouseMove(object sender, MouseEventArgs e)
        {
            UpdateToolTip(gViewBusbarGroups, imgLstBusbarGroups, e);
        }

        //for the item popup
        private void gViewBusbars_MouseMove(object sender, MouseEventArgs e)
        {
            UpdateToolTip(gViewBusbars, imgLstBusbars, e);
        }

        //for the item popup
        private void gViewFeederGroups_MouseMove(object sender, MouseEventArgs e)
        {
            UpdateToolTip(gViewFeederGroups, imgLstFeederGroups, e);
        }

        /// <summary>
        /// Shows a large preview tooltip for the palette item under the mouse, or removes the
        /// tooltip when the pointer is not over any item.
        /// </summary>
        private void UpdateToolTip(PaletteGroupView grpView, ImageList imgLst, MouseEventArgs e)
        {
            var point = new Point(e.X, e.Y);
            // PointToItem works in the view's client coordinates, which are the coordinates
            // MouseEventArgs already gives.
            GroupViewItem item = grpView.PointToItem(point);

            if (item != null)
            {
                // The preview image is looked up in imgLst using the view's HighlightedItem, so
                // the image list must keep the same order as the palette items.
                gToolTipInfo.Body.Image = imgLst.Images[grpView.HighlightedItem];
                // The tooltip is given a very short initial delay and a long display duration, so
                // the preview appears almost at once and stays while the pointer remains.
                gSuperToolTip.InitialDelay = 1;
                gSuperToolTip.ToolTipDuration = 7200;
                gSuperToolTip.SetToolTip(grpView, gToolTipInfo);
            }

            else
            {
                // Setting null detaches the tooltip from the view when the pointer is over empty
                // space.
                gSuperToolTip.SetToolTip(grpView, null);
            }
        }

        /// <summary>
        /// Used to update the toolbox symbols name in the Selected language.
        /// </summary>
        private void UpdateToolBoxSymbolsName()
        {
            // Group titles are listed in the same order LoadToolBox uses for the groups: busbars,
            // busbar groups, feeder groups.
            String[] tbGrpName = {
                                     Program.m_ResourceManager.GetString("MF_TB_Busbars_Title"),
                                     Program.m_ResourceManager.GetString("MF_TB_BusbarGroups_Title"),
                                     Program.m_ResourceManager.GetString("MF_TB_FeederGroups_Title")
                                 };
            //security code to ensure that we do not get index out of bounds error
            if (toolBox.GroupBarItems.Count != tbGrpName.Length)
            {
                return;
            }
            for (int iPos = 0; iPos < tbGrpName.Length; iPos++)
            {
                // ResourceManager.GetString returns null for a missing key, and a null Text is
                // simply written to the group header.
                toolBox.GroupBarItems[iPos].Text = tbGrpName[iPos];
            }

            if (gViewBusbars != null)
            {
                String[] tbGrpBusbarsItemName = {
                                                    Program.m_ResourceManager.GetString(
                                                        "MF_TB_Busbars_Items_Prefix"),
                                                    Program.m_ResourceManager.GetString("MF_TB_Busbars_BusbarLink")
                                                };

                // The busbars palette is expected to hold at most two items: the first gets the
                // item-prefix text and the second the busbar-link text. A third item would index
                // past this two-element array.
                for (int iBusbarItemNamePos = 0; iBusbarItemNamePos < gViewBusbars.GroupViewItems.Count; iBusbarItemNamePos++)
                {
                    gViewBusbars.GroupViewItems[iBusbarItemNamePos].Text =
                        tbGrpBusbarsItemName[iBusbarItemNamePos];
                }
            }

            if (gViewBusbarGroups != null)
            {
                String tbGrpBusbarGroupsItemPrefx = Program.m_ResourceManager.GetString(
                    "MF_TB_BusbarGroups_Items_Prefix");
                for (int iPos = 0; iPos < gViewBusbarGroups.GroupViewItems.Count; iPos++)
                {
                    // Items are numbered from 1. For example, the item at index 2 gets the prefix
                    // followed by 3, and if the prefix key is missing, null plus 3 gives just "3".
                    gViewBusbarGroups.GroupViewItems[iPos].Text = tbGrpBusbarGroupsItemPrefx + (iPos + 1);
                }
            }
            if (gViewFeederGroups != null)
            {
                String tbGrpFeederGroupsItemPrefx = Program.m_ResourceManager.GetString(
                    "MF_TB_FeederGroups_Items_Prefix");

                for (int iPos = 0; iPos < gViewFeederGroups.GroupViewItems.Count; iPos++)
                {
                    // Feeder group items are numbered the same way as the busbar group items.
                    gViewFeederGroups.GroupViewItems[iPos].Text = tbGrpFeederGroupsItemPrefx + (iPos + 1);
                }
            }
        }

        #endregion

        #region MENU Help

        private void mnuHelpAboutMelbeZo_Click(object sender, EventArgs e)
        {
            var aboutDlg = new AboutDialog();
            aboutDlg.ShowDialog();
        }

        private void mnuActivateTxtTool_Click(object sender, EventArgs e)
        {
            // Turning on the text tool turns off the paste tool, so the two are never active
            // together from this menu.
            ActiveDesignForm.TextToolActivated = true;
            ActiveDesignForm.PasteToolActivated = false;     
        }

        private void mnuHelpUserGuide_Click(object sender, EventArgs e)
        {
            HMIHelp.StartHelp();
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Takes an exclusive handle on the scheme file and returns false if the file cannot be
        /// opened that way.
        /// </summary>
        private bool LockScheme(string strFileName)
        {
            try
            {
                // FileMode.Append opens without truncating and positions at the end, so the file
                // content is left as it is. FileShare.None makes any other open of the file fail
                // while the handle is held.
                gFsFileHandle = new FileStream(strFileName, FileMode.Append, FileAccess.Write, FileShare.None);
            }
            catch
            {
                //file is already open by other process
                return false;
            }
            // The handle stays in gFsFileHandle until UnlockScheme closes it.
            return true;
        }

        /// <summary>
        /// Closes the lock handle if one exists and ignores any exception, so it can be called
        /// whether or not a lock is held.
        /// </summary>
        private void UnlockScheme()
        {
            try
            {
                if (gFsFileHandle != null)
                {
                    gFsFileHandle.Close();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// The toolbox and measurements windows are hidden or shown through the docking manager
        /// rather than by removing their controls.
        /// </summary>
        private void HideToolbox()
        {
            DockingManager.SetDockVisibility(toolBox, false);
        }

        private void ShowToolbox()
        {
            DockingManager.SetDockVisibility(toolBox, true);
        }

        private void HideMeasurementsWindow()
        {
            DockingManager.SetDockVisibility(grpCommonData, false);
        }

        private void ShowMeasurementsWindow()
        {
            DockingManager.SetDockVisibility(grpCommonData, true);
        }

        private void SetupVTConnectedToLabelVisibility()
        {
            // The phase A label depends only on VT support. The phase B and C labels also require
            // three-box mode over Ethernet.
            lblActiveZonePhaseA.Visible = IEDFeaturesInfo.IsVTsSupported(gActiveSchemeIED);
            lblActiveZonePhaseB.Visible = IEDFeaturesInfo.IsVTsSupported(gActiveSchemeIED) &&
                                          (gActiveSchemeP746Mode == teP746Mode.Three_Box_Mode) &&
                                          (ActiveCommunicationSettings.gActiveCommType ==
                                           CommunicationType.ETHERNET);
            lblActiveZonePhaseC.Visible = IEDFeaturesInfo.IsVTsSupported((gActiveSchemeIED)) &&
                                          (gActiveSchemeP746Mode == teP746Mode.Three_Box_Mode) &&
                                          (ActiveCommunicationSettings.gActiveCommType ==
                                           CommunicationType.ETHERNET);
        }

        /// <summary>
        /// Shows the per-phase protection, trip, blocked-zone and alarm labels only in three-box
        /// mode over Ethernet, and turns them all off in every other case.
        /// </summary>
        private void SetupZoneStatusLabelsVisibility()
        {
            if ((gActiveSchemeP746Mode == teP746Mode.Three_Box_Mode) &&
                (ActiveCommunicationSettings.gActiveCommType == CommunicationType.ETHERNET))
            {
                //Phase A zone labels
                lblProtectionStatusPhaseA.Visible = true;
                lblTripStatusPhaseA.Visible = true;
                lblBlockedZonePhaseA.Visible = true;
                lblTripZonePhaseA.Visible = true;
                lblAlarmPhaseA.Visible = true;
                //Phase B zone labels
                lblProtectionStatusPhaseB.Visible = true;
                lbl87BBProtStatusPhaseB.Visible = true;
                lbl50BFProtStatusPhaseB.Visible = true;
                //Phase C zone labels
                lblProtectionStatusPhaseC.Visible = true;
                lbl87BBProtStatusPhaseC.Visible = true;
                lbl50BFProtStatusPhaseC.Visible = true;
                //Phase B sub zone labels
                lblTripStatusPhaseB.Visible = true;
                lbl87BBTripStatusPhaseB.Visible = true;
                lbl50BFTripStatusPhaseB.Visible = true;
                //Phase C sub zone labels
                lblTripStatusPhaseC.Visible = true;
                lbl87BBTripStatusPhaseC.Visible = true;
                lbl50BFTripStatusPhaseC.Visible = true;
                //Phase B blocked zone labels
                lblBlockedZonePhaseB.Visible = true;
                lblCZBlockedStatusPhaseB.Visible = true;
                lblZ1BlockedStatusPhaseB.Visible = true;
                lblZ2BlockedStatusPhaseB.Visible = true;
                //Phase C blocked zone labels
                lblBlockedZonePhaseC.Visible = true;
                lblCZBlockedStatusPhaseC.Visible = true;
                lblZ1BlockedStatusPhaseC.Visible = true;
                lblZ2BlockedStatusPhaseC.Visible = true;
                //Phase B trip zone labels
                lblTripZonePhaseB.Visible = true;
                lblZ1TripStatusPhaseB.Visible = true;
                lblZ2TripStatusPhaseB.Visible = true;
                //Phase C trip zone labels
                lblTripZonePhaseC.Visible = true;
                lblZ1TripStatusPhaseC.Visible = true;
                lblZ2TripStatusPhaseC.Visible = true;

                //Show or hide the Z3 & Z4 labels as required
                if (IEDFeaturesInfo.Is4ZonesSupported(gActiveSchemeIED))
                {
                    lblZ3BlockedStatusPhaseB.Visible = true;
                    lblZ4BlockedStatusPhaseB.Visible = true;
                    lblZ3BlockedStatusPhaseC.Visible = true;
                    lblZ4BlockedStatusPhaseC.Visible = true;
                    lblZ3TripStatusPhaseB.Visible = true;
                    lblZ4TripStatusPhaseB.Visible = true;
                    lblZ3TripStatusPhaseC.Visible = true;
                    lblZ4TripStatusPhaseC.Visible = true;
                }
                else
                {
                    lblZ3BlockedStatusPhaseB.Visible = false;
                    lblZ4BlockedStatusPhaseB.Visible = false;
                    lblZ3BlockedStatusPhaseC.Visible = false;
                    lblZ4BlockedStatusPhaseC.Visible = false;
                    lblZ3TripStatusPhaseB.Visible = false;
                    lblZ4TripStatusPhaseB.Visible = false;
                    lblZ3TripStatusPhaseC.Visible = false;
                    lblZ4TripStatusPhaseC.Visible = false;
                }
                //Phase B alarms
                lblAlarmPhaseB.Visible = true;
                lblAlarmStatusPhaseB.Visible = true;
                cboAlarmSignalsPhaseB.Visible = true;
                //Phase C alarm
                lblAlarmPhaseC.Visible = true;
                lblAlarmStatusPhaseC.Visible = true;
                cboAlarmSignalsPhaseC.Visible = true;
            }
            else
            {
                //Phase A zone labels
                lblProtectionStatusPhaseA.Visible = false;
                lblTripStatusPhaseA.Visible = false;
                lblBlockedZonePhaseA.Visible = false;
                lblTripZonePhaseA.Visible = false;
                lblAlarmPhaseA.Visible = false;
                //Phase B zone labels
                lblProtectionStatusPhaseB.Visible = false;
                lbl87BBProtStatusPhaseB.Visible = false;
                lbl50BFProtStatusPhaseB.Visible = false;
                //Phase C zone labels
                lblProtectionStatusPhaseC.Visible = false;
                lbl87BBProtStatusPhaseC.Visible = false;
                lbl50BFProtStatusPhaseC.Visible = false;
                //Phase B sub zone labels
                lblTripStatusPhaseB.Visible = false;
                lbl87BBTripStatusPhaseB.Visible = false;
                lbl50BFTripStatusPhaseB.Visible = false;
                //Phase C sub zone labels    
                lblTripStatusPhaseC.Visible = false;
                lbl87BBTripStatusPhaseC.Visible = false;
                lbl50BFTripStatusPhaseC.Visible = false;
                //Phase B blocked zone labels
                lblBlockedZonePhaseB.Visible = false;
                lblCZBlockedStatusPhaseB.Visible = false;
                lblZ1BlockedStatusPhaseB.Visible = false;
                lblZ2BlockedStatusPhaseB.Visible = false;
                // Outside three-box Ethernet mode, the zone 3 and 4 labels are hidden too,
                // whatever the IED supports.
                lblZ3BlockedStatusPhaseB.Visible = false;
                lblZ4BlockedStatusPhaseB.Visible = false;
                //Phase C blocked zone labels
                lblBlockedZonePhaseC.Visible = false;
                lblCZBlockedStatusPhaseC.Visible = false;
                lblZ1BlockedStatusPhaseC.Visible = false;
                lblZ2BlockedStatusPhaseC.Visible = false;
                lblZ3BlockedStatusPhaseC.Visible = false;
                lblZ4BlockedStatusPhaseC.Visible = false;
                //Phase B trip zone labels
                lblTripZonePhaseB.Visible = false;
                lblZ1TripStatusPhaseB.Visible = false;
                lblZ2TripStatusPhaseB.Visible = false;
                lblZ3TripStatusPhaseB.Visible = false;
                lblZ4TripStatusPhaseB.Visible = false;
                //Phase C trip zone labels
                lblTripZonePhaseC.Visible = false;
                lblZ1TripStatusPhaseC.Visible = false;
                lblZ2TripStatusPhaseC.Visible = false;
                lblZ3TripStatusPhaseC.Visible = false;
                lblZ4TripStatusPhaseC.Visible = false;
                //Phase B alarms
                lblAlarmPhaseB.Visible = false;
                lblAlarmStatusPhaseB.Visible = false;
                cboAlarmSignalsPhaseB.Visible = false;
                //Phase C alarms
                lblAlarmPhaseC.Visible = false;
                lblAlarmStatusPhaseC.Visible = false;
                cboAlarmSignalsPhaseC.Visible = false;
            }

            // The phase A zone 3 and 4 labels depend only on four-zone support, so they are set
            // after the mode branch whichever branch ran.
            if (IEDFeaturesInfo.Is4ZonesSupported(gActiveSchemeIED))
            {
                lblZ3BlockedStatusPhaseA.Visible = true;
                lblZ4BlockedStatusPhaseA.Visible = true;
                lblZ3TripStatusPhaseA.Visible = true;
                lblZ4TripStatusPhaseA.Visible = true;
            }
            else
            {
                lblZ3BlockedStatusPhaseA.Visible = false;
                lblZ4BlockedStatusPhaseA.Visible = false;
                lblZ3TripStatusPhaseA.Visible = false;
                lblZ4TripStatusPhaseA.Visible = false;
            }
        }

        private void SetupZoneMeasurementsTableSize()
        {
            // The table height is chosen from one of two constants, depending on VT support.
            if (IEDFeaturesInfo.IsVTsSupported(gActiveSchemeIED))
            {
                lvZonePhaseValues.Height = MEAS_DATA_TABLE_VTS_SUPPORTED_HEIGHT;
            }
            else
            {
                lvZonePhaseValues.Height = MEAS_DATA_TABLE_VTS_NOT_SUPPORTED_HEIGHT;
            }
        }

        private void SetupZoneMeasurementsTableColumns()
        {
            // AddRange appends to the existing columns, so clearing first keeps repeated calls
            // from adding duplicate columns. The same ColumnHeader instances are reused each time.
            lvZonePhaseValues.Columns.Clear();
            if (IEDFeaturesInfo.Is4ZonesSupported(gActiveSchemeIED))
            {
                // With four zones the table has name, CZ and Z1 to Z4 columns, which is six
                // columns. Otherwise it has four: name, CZ, Z1 and Z2.
                lvZonePhaseValues.Columns.AddRange(new ColumnHeader[] {
                                                   clmName,
                                                   clmCzValues,
                                                   clmZ1Values,
                                                   clmZ2Values,
                                                   clmZ3Values,
                                                   clmZ4Values});
            }
            else
            {
                lvZonePhaseValues.Columns.AddRange(new ColumnHeader[] {
                                                   clmName,
                                                   clmCzValues,
                                                   clmZ1Values,
                                                   clmZ2Values});
            }
        }


        private void SetupMeasurementsDataPanelSize()
        {
            if (IEDFeaturesInfo.Is4ZonesSupported(gActiveSchemeIED))
            {
                grpCommonData.Width =  MEAS_DATA_WINDOW_FOUR_ZONES_WIDTH;
            }
            else
            {
                grpCommonData.Width = MEAS_DATA_WINDOW_TWO_ZONES_WIDTH;
            }
            // The panel is docked again on the right with its new width, so the docking manager
            // applies the size change.
            DockingManager.DockControl(grpCommonData, this, DockingStyle.Right, grpCommonData.Width);
            // The minimum scroll width follows the panel width, while the existing minimum height
            // is kept.
            grpCommonData.AutoScrollMinSize = new Size(grpCommonData.Width, grpCommonData.AutoScrollMinSize.Height);
        }

        void DockingManager_DragAllow(object sender, DragAllowEventArgs arg)
        {           
            // Every drag request is cancelled, so the user cannot move any docked window this
            // manager handles.
            arg.Cancel = true;
        }

        // reload file means closes the file and load the file again without
        //performing the save operation
        private void ReloadFile()
        {
            // File name, size, window state and location are saved before closing, so the
            // replacement form opens in the same place and with the same geometry.
            String currentFileName = ActiveDesignForm.FileName;
            Size currentActiveSchemeSize = ActiveDesignForm.Size;
            FormWindowState currentWindowState = ActiveDesignForm.WindowState;
            Point currentWindowLocation = ActiveDesignForm.Location;

            // This flag is set before Close.
            ActiveDesignForm.SchemeReloadReqStatus = true;
            //close the file without prompting user for if user wants to save
            ActiveDesignForm.Close();
            var newDesignForm = new DesignForm
                {
                    FileName = currentFileName,
                    Size = currentActiveSchemeSize,
                    WindowState = currentWindowState,
                    Location = currentWindowLocation
                };
            // The new form gets the same closing handler and MDI parent, and is shown before the
            // editor constraints are applied.
            newDesignForm.FormClosing += DesignForm_FormClosing;
            newDesignForm.MdiParent = this;
            newDesignForm.Show();
            //calling define scheme restriction = calling constructor in the sense It gets all related
            //variables in the right consistent state and disables the rest (if any)
            ActiveDesignForm.DefineSchemeEditorConstraints(gActiveSchemeP746Mode, gActiveSchemeIED);
            Refresh();
        }

        #endregion

        #region Menu Set Trip Latch Period

        private void mnuDeviceSetTripLatchPeriod_Click(object sender, EventArgs e)
        {
            // The trip latch period dialog is modal, so the main form waits until it closes.
            var setTripLatchPeriodDialog = new SetTripLatchPeriodDialog();
            setTripLatchPeriodDialog.ShowDialog();
        }
        #endregion

        protected override void Dispose(bool disposing)
        {
            // The designer's components container is disposed only when disposing is true, meaning
            // a call from Dispose rather than from the finalizer. Base form cleanup runs in both
            // cases.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

    }
}
