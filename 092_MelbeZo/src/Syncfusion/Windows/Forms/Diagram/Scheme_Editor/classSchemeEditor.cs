/*
 * Enforces the layout rules of a single-line scheme drawn in a Syncfusion Diagram control. It sets
 * per-device limits on feeder groups, busbars, busbar links and tie groups, checks each dropped
 * node against those limits and against the nodes already placed, then opens a properties dialog
 * and writes the chosen numbers into the node's label text and Tag values. Placement checks
 * compare shrunk "virtual" rectangles, so neighbouring shapes may touch without counting as
 * overlapping. DefineSchemeEditorConstraints must run first because it allocates the occupancy
 * arrays. RefreshNodesList then rebuilds those arrays and the counters from the model before every
 * validation or property edit.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.Windows.Forms.Diagram; 
using Syncfusion.Windows.Forms.Diagram.Controls;
using Diagram_Wrapper;

using Set_Fdr_Grp_Prop;
using Set_Busbar_Prop;
using Set_Busbar_Grp_Prop;

using Diagram_Wrapper;
using MelbeZo.Globals;
using MelbeZo.Scheme_Editor;

namespace Syncfusion.Windows.Forms.Diagram.Scheme_Editor
{
    /// <summary>
    /// Holds per-scheme state: limits set by DefineSchemeEditorConstraints, and occupancy flags and
    /// counters rebuilt by RefreshNodesList. One instance should therefore serve one diagram, and
    /// that diagram's nodes must be passed in each time.
    /// </summary>
    public class classSchemeEditor
    {
        #region "Private Declarations"

        // --------------------------------------------------------------------
        // Private constants
        // --------------------------------------------------------------------
        // grid defines
        // GRID 2.0
        private const int GRID_SPACING = 60;
        /// <summary>
        /// Pixel adjustments that trim feeder-group rectangles. The X offset is the gap between a
        /// feeder group's left edge and its grid line. The two label heights are cut off the bottom
        /// or the top of a feeder group's virtual bounds, depending on whether it is inverted.
        /// </summary>
        private const int FDR_GRP_X_OFFSET = 10;
        private const int FDR_GRP_FDR_LBL_HEIGHT = 20;
        private const int FDR_GRP_INV_FDR_LBL_HEIGHT = 60;
        /// <summary>
        /// Inset applied on each side of most virtual bounds, so shapes that share a grid edge do
        /// not count as intersecting.
        /// </summary>
        private const int SIZE_OFFSET = 2;
        
        // --------------------------------------------------------------------
        // Private globals
        // --------------------------------------------------------------------
        // Defines number of diagram elements
        private int gSeMaxNoOfBusbars = 0;

        /// <summary>
        /// Limit on busbar link nodes. Links are only counted; no number is assigned to them.
        /// </summary>
        private int gSeMaxNoOfBbLinks = 0;

        /// <summary>
        /// Occupancy flags for busbar numbers: entry n-1 is true when another node already uses
        /// busbar number n. Its length equals gSeMaxNoOfBusbars. It is handed to the busbar dialog
        /// so that only free numbers can be offered.
        /// </summary>
        private bool[] gBusbarsList;

        /// <summary>
        /// Limit on feeder numbers. Feeder groups and tie-group CTs both consume these numbers, so
        /// the checks below add the two together.
        /// </summary>
        private int gSeMaxNoOfFdrs = 0;
        
        /// <summary>
        /// Occupancy flags for feeder numbers, shared by feeder-group tags and tie-group CT tags:
        /// entry n-1 is true when number n is taken. Its length equals gSeMaxNoOfFdrs. It is passed
        /// to both the feeder-group dialog and the busbar-group dialog.
        /// </summary>
        private bool[] gAscFdrList;
        
        /// <summary>
        /// Limit on busbar (tie) groups, whatever their CT count.
        /// </summary>
        private int gSeMaxNoOfTieGrps = 0;
        
        /// <summary>
        /// The three counters are recomputed from scratch by RefreshNodesList.
        /// gNumOfTieGrpsCtsPresent counts CTs rather than groups: a single-CT tie group adds 1 and
        /// a double-CT group adds 2.
        /// </summary>
        private int gNumOfFdrGrpsPresent = 0;
        private int gNumOfTieGrpsPresent = 0;
        private int gNumOfTieGrpsCtsPresent = 0;

        /// <summary>
        /// Number of busbar nodes, left or right, found by the last RefreshNodesList.
        /// </summary>
        private int gNumOfBusbarsPresent = 0;

        /// <summary>
        /// Number of busbar link nodes found by the last RefreshNodesList.
        /// </summary>
        private int gNumOfBbLinksPresent = 0;
        

        // components config
        private global::MelbeZo.Globals.classFdrGrpCfg gFdrGrpCfg = new global::MelbeZo.Globals.classFdrGrpCfg();
        private global::MelbeZo.Globals.classBbGrpCfg gBbGrpCfg = new global::MelbeZo.Globals.classBbGrpCfg();
        #endregion

        /// <summary>
        /// Does nothing; the flag arrays stay null until DefineSchemeEditorConstraints allocates
        /// them. Any method that refreshes or reads the lists must therefore run after that call.
        /// </summary>
        public classSchemeEditor()
        {
        }
        // Defines the constraints for Scheme Editor
        public void DefineSchemeEditorConstraints(teP746Mode eP746Mode, teIED eIED)
        {
            // define edit mode
            switch (eIED)
            {
                // For each IED kind, the non-one-box modes allow three times the one-box feeder
                // count (6 becomes 18, 7 becomes 21). An eIED outside the three cases keeps the
                // previous limits, which are zero on the first call. The arrays are reallocated at
                // the end on every call, so earlier occupancy flags are discarded.
                case teIED.P746_1K_IED:
                    if (teP746Mode.One_Box_Mode == eP746Mode)
                    {
                        gSeMaxNoOfFdrs = 6;
                    }
                    else
                    {
                        gSeMaxNoOfFdrs = 18;
                    }
                    gSeMaxNoOfBusbars = 2;
                    gSeMaxNoOfBbLinks = 2;
                    gSeMaxNoOfTieGrps = 1;
                    break;
                // Same feeder limits as the first case, but more busbars, busbar links and tie
                // groups are allowed.
                case teIED.P746_1M_IED:
                    if (teP746Mode.One_Box_Mode == eP746Mode)
                    {
                        gSeMaxNoOfFdrs = 6;
                    }
                    else
                    {
                        gSeMaxNoOfFdrs = 18;
                    }
                    gSeMaxNoOfBusbars = 4;
                    gSeMaxNoOfBbLinks = 12;
                    gSeMaxNoOfTieGrps = 6;
                    break;
                // This IED kind allows one extra feeder compared with the other two (7 or 21).
                case teIED.P746_2M_IED:

                    if (teP746Mode.One_Box_Mode == eP746Mode)
                    {
                        gSeMaxNoOfFdrs = 7;
                    }
                    else
                    {
                        gSeMaxNoOfFdrs = 21;
                    }
                    gSeMaxNoOfBusbars = 4;
                    gSeMaxNoOfBbLinks = 12;
                    gSeMaxNoOfTieGrps = 6;
                    break;
            }

            // how many feeders allowed?
            gAscFdrList = new bool[gSeMaxNoOfFdrs];

            // how many busbars allowed?
            gBusbarsList = new bool[gSeMaxNoOfBusbars];

        
        }

        // Clears the nodes list 
        private void InitNodesList()
        {
            // Resets every flag and counter before RefreshNodesList recounts the model. The loops
            // are bounded by the limits, which match the array lengths only while
            // DefineSchemeEditorConstraints was the last thing to change them.
            for (int i32Fdr = 0; i32Fdr < gSeMaxNoOfFdrs; i32Fdr++)
            {
                gAscFdrList[i32Fdr] = false;
            }

            gNumOfFdrGrpsPresent = 0;
            gNumOfTieGrpsPresent = 0;
            gNumOfTieGrpsCtsPresent = 0;

            for (int i32Bus = 0; i32Bus < gSeMaxNoOfBusbars; i32Bus++)
            {
                gBusbarsList[i32Bus] = false;
            }

            gNumOfBusbarsPresent = 0;
            gNumOfBbLinksPresent = 0;

        }

        // snaps bus bar link to grid
        public void SnapBbLinkToGrid(global::Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme)
        {
            // Only acts on a single selected busbar link; any other selection is left untouched.
            if (1 != scheme.View.SelectionList.Count) 
            {
                return;
            }

            Node nLink = scheme.View.SelectionList.First;

            teNodeType eType = Diagram_Wrapper.DW.GetNodeType(nLink);

            if (teNodeType.BusbarLinkNode != eType) 
            {
                return;
            }

            // X is taken from the pin, but Y is taken from the top of the bounding rectangle. The
            // Y row is chosen from the top edge, and the pin is then placed in that row's middle.
            int i32PinX = Convert.ToInt32(nLink.PinPoint.X);
            int i32PinY = Convert.ToInt32(nLink.BoundingRectangle.Top);

            // X floors to a multiple of 60. Y becomes the middle of the row that holds the top
            // edge: for a top of 95, 95 % 60 = 35, so 95 + 30 - 35 = 90. For a pin X of 125, X
            // becomes 120.
            i32PinX -= i32PinX % GRID_SPACING;
            i32PinY = i32PinY + (GRID_SPACING / 2 ) - (i32PinY % GRID_SPACING);

            // avoid 2 links 
            if (i32PinX == 0)
            {
                // A link whose X floors to 0, meaning it was dropped in the first grid column, is
                // pushed one spacing right to X = 60.
                nLink.PinPoint = new PointF(i32PinX + GRID_SPACING, i32PinY);
                return;
            }

            nLink.PinPoint = new PointF(i32PinX, i32PinY);

        }

        // This function checks if the node after being moved or resized is across (inside)
        // another node.
        // Returns false  - if no overlapping is detected
        //         true   - if overlapping of tested node with other node(s) is detected 
        private bool CheckForOverlappingOnDrop(global::Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme, Node newNode)
        {
            bool bIntersect = false;
            // Tests the node where it will end up. It takes the inset rectangle, then shifts it by
            // the snapping correction the drop will apply; busbar correction is off, as in
            // HandleDragAndDropEvent. That rectangle is compared with every other node's full
            // bounding rectangle, and the first hit stops the loop.
            RectangleF rNewRect = GetNodeBoundingRectangle(newNode);

            SizeF trans = GetPinPointGridSnappingCorrection(newNode, newNode.PinPoint, false);
            rNewRect.Location += trans;
            
            for (int i = 0; i < scheme.Model.Nodes.Count; i++)
            {
                if (newNode != scheme.Model.Nodes[i])
                {
                    if (scheme.Model.Nodes[i].BoundingRectangle.IntersectsWith(rNewRect))
                    {
                        bIntersect = true;
                        break;
                    }
                }
            }
            return bIntersect;
        }

        // handles drag and drop
        public bool HandleDragAndDropEvent(global::Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme)
        {
            // only one node is allowed to be drag'n'drop
            // could do nothing if there is some multi-selection
            if (1 != scheme.View.SelectionList.Count)
            {
                // Multi-selection drops are neither validated nor snapped; the caller gets false.
                return false;
            }
    
            Node movedNode = scheme.View.SelectionList.First;

            // A node outside the margins is removed at once. History is paused so that the removal
            // does not appear as an undo step, and the beep signals the refusal.
            if (!SchemaConst.CheckForMargin(scheme, movedNode))
            {
                scheme.Model.HistoryManager.Pause();
                scheme.Controller.Delete();
                scheme.Model.HistoryManager.Resume();
                SOUNDS.ProduceBeepSound();
                return false;
            }

            // Overlap is checked against the snapped position before any dialog opens, so the user
            // is never asked for properties of a node that would be deleted anyway.
            if (CheckForOverlappingOnDrop(scheme, movedNode))
            {
                scheme.Model.HistoryManager.Pause();
                scheme.Controller.Delete();
                scheme.Model.HistoryManager.Resume();
                SOUNDS.ProduceBeepSound();
                return false;
            }

            // Validation may open a dialog and write label text and tags. Pausing history keeps
            // those writes out of the undo stack.
            bool boNodeRejected = false;
            scheme.Model.HistoryManager.Pause();
            ValidateNewNode(scheme.Model.Nodes, scheme.View.SelectionList.First, out boNodeRejected);
            scheme.Model.HistoryManager.Resume();
         
            // Rejection covers a limit message or a cancelled dialog, so the node is deleted
            // without a beep here.
            if (boNodeRejected)
            {
                scheme.Model.HistoryManager.Pause();
                scheme.Controller.Delete();
                scheme.Model.HistoryManager.Resume();
                return false;
            }

            // snap busbar to grid
            Node n = scheme.View.SelectionList.First;
            // Snapping comes last, after validation. A rejected node is deleted before this point
            // and so is never moved.
            scheme.Model.HistoryManager.Pause();
            SnapToGrid(n, false);
            scheme.Model.HistoryManager.Resume();
            
            return true;
        }
        // validates newly added node to scheme
        // adds node to done check list
        // count + 1 ...
        // set appropriate properties
        private void ValidateNewNode(NodeCollection nodesList, Node selNode, out bool boNodeRejected)
        {
            // Recounts the model without selNode, so the limits below compare the other nodes
            // only. For example, with a limit of 6, five other feeder groups still let this one
            // through. Any rejection sets boNodeRejected; the caller deletes the node.
            boNodeRejected = false;

            RefreshNodesList(nodesList, selNode, false);
          
            teNodeType eType = Diagram_Wrapper.DW.GetNodeType(selNode);

            switch (eType)
            {
                case teNodeType.FdrGrpNodeType:
                    

                    // Three checks run in order: the plain feeder limit, then the limit reduced by
                    // tie-group CTs, then a requirement that at least one busbar already exists.
                    if (gNumOfFdrGrpsPresent >= gSeMaxNoOfFdrs)
                    {
                        MsgBox.Show(string.Format(MSG.MAX_NO_OF_FDRS_REACHED, gSeMaxNoOfFdrs), MsgType.Error, MsgBoxButtons.Ok);

                        boNodeRejected = true;
                        break;
                    }

                    if (!CheckIfFdrGrpCanBeCreated())
                    {
                        boNodeRejected = true;
                        break;
                    }

                    if (gNumOfBusbarsPresent < 1)
                    {
                        MsgBox.Show(MSG.FDR_GRP_WITHOUT_BB_NOT_ALLOWED, MsgType.Error, MsgBoxButtons.Ok);

                        boNodeRejected = true;
                        break;
                    }



                    
                    // The dialog gets the feeder occupancy flags and the group type. The number it
                    // returns becomes the group's Tag and is used in its CB, CT, feeder and
                    // isolator labels.
                    int i32FdrGrpType = Diagram_Wrapper.DW.GetFdrGrpTypeIndex(selNode as Group);
                    SetFeederGroupPropertiesDialog fdr = new SetFeederGroupPropertiesDialog(gAscFdrList, i32FdrGrpType);

                    if (DialogResult.OK != fdr.ShowDialog())
                    {
                        boNodeRejected = true;
                        break;
                    }

                    // set node props ....
                    // a, cb, c1, c2, i1, i2
                    UpdateFdrGrpNodeProp((Group)selNode, fdr.i32RetSelFeeder);
                    
                    break;

                case teNodeType.BusbarGrpNodeType:

                    // The tie-group limit counts groups of every kind, with or without CTs.
                    if (gNumOfTieGrpsPresent >= gSeMaxNoOfTieGrps)
                    {
                        MsgBox.Show(string.Format(MSG.MAX_NO_OF_TIE_GRP_REACHED, gSeMaxNoOfTieGrps),  MsgType.Error, MsgBoxButtons.Ok);

                        boNodeRejected = true;
                        break;
                    }

                    int i32BbGrpType = Diagram_Wrapper.DW.GetBbGrpTypeIndex(selNode as Group);

                    // Only type indexes 3, 4 and 5 map to a CT kind in GetBbGrpCtType; larger
                    // indexes pass the CT check through its default case. The dialog then picks
                    // which feeder numbers the CTs take.
                    if (i32BbGrpType > 2) // tie group with CT present ?
                    {

                        if (!CheckIfBbGrpCanBeCreated(i32BbGrpType))
                        {
                            boNodeRejected = true;
                            break;
                        }

                        SetBusbarGroupPropertiesDialog bgrp = new SetBusbarGroupPropertiesDialog(gAscFdrList, i32BbGrpType);

                        if (DialogResult.OK != bgrp.ShowDialog())
                        {
                            boNodeRejected = true;
                            break;
                        }

                        // set node props ....              
                        UpdateBbGrpCtNodeProp((Group)selNode, bgrp.i32RetLinkedCT1Index, bgrp.i32RetLinkedCT2Index);

                    }
                    else // no ct present => no need to set any properties
                    {
                        // With no CTs, both numbers are 0. UpdateBbGrpCtNodeProp writes CT labels
                        // only for CTs that the configuration marks as present.
                        UpdateBbGrpCtNodeProp((Group)selNode, 0, 0);
                        
                    }

                    // Reached only when the tie group is accepted; every new tie group starts
                    // untied.
                    selNode.Tag = teBusbarsTied.NOT_TIED;

                    break;

                case teNodeType.BusbarLeftNodeType:
                case teNodeType.BusbarRightNodeType:

                    // Left and right busbars share one limit and one number pool.
                    if (gNumOfBusbarsPresent >= gSeMaxNoOfBusbars)
                    {
                        MsgBox.Show(string.Format(MSG.MAX_NO_OF_BUSBARS_REACHED, gSeMaxNoOfBusbars), MsgType.Error, MsgBoxButtons.Ok);

                        boNodeRejected = true;
                        break;
                    }

                    // The dialog receives the occupancy flags and the limit, so it can list
                    // numbers 1 to the limit and mark which ones are taken.
                    SetBusbarPropertiesDialog bnode = new SetBusbarPropertiesDialog(gBusbarsList, gSeMaxNoOfBusbars);
                  
                    if (DialogResult.OK != bnode.ShowDialog())
                    {
                        boNodeRejected = true;
                        break;
                    }

                    // set node props ....
                    UpdateBusbarProp((Group)selNode, bnode.i32RetSelBusBar);

                    break;

                case teNodeType.BusbarLinkNode:

                    // Busbar links only have a count check; no dialog opens and nothing is written
                    // to the node.
                    if (gNumOfBbLinksPresent >= gSeMaxNoOfBbLinks)
                    {

                        MsgBox.Show(string.Format(MSG.MAX_NO_OF_BB_LINKS_REACHED, gSeMaxNoOfBbLinks), MsgType.Error, MsgBoxButtons.Ok);

                        boNodeRejected = true;
                       
                    }

                    break;
                
                default:
                    break;
            }

        }

        /// <summary>
        /// Each CT uses up a feeder number. The check asks whether the new group's CTs still fit.
        /// With 6 feeders, 3 feeder groups and 1 CT present, a single-CT group passes (3 + 1 &lt;=
        /// 5) and a double-CT group passes (3 + 1 &lt;= 4). With 4 feeder groups, the double-CT
        /// group fails (5 &gt; 4). Types with no CT always pass.
        /// </summary>
        private bool CheckIfBbGrpCanBeCreated(int i32BbGrpType)
        {
            teBbGrpCtType eTieGrpCtType = GetBbGrpCtType(i32BbGrpType);
           
            switch (eTieGrpCtType)
            {
                case teBbGrpCtType.SinlgleCtPresent:
                    int i32NoOfRemainingFdrs = gSeMaxNoOfFdrs - 1;
                    if (gNumOfFdrGrpsPresent + gNumOfTieGrpsCtsPresent <= i32NoOfRemainingFdrs)
                    {
                        return true;
                    }
                    else
                    {

                        MsgBox.Show(string.Format(MSG.CANCEL_BB_GRP_WITH_1_CT, gSeMaxNoOfFdrs, gNumOfFdrGrpsPresent, gNumOfTieGrpsCtsPresent), MsgType.Error, MsgBoxButtons.Ok);

                        return false;
                    }
                    
                case teBbGrpCtType.DoubleCtPresent:
                    int i32NoOfRemainingFdrs2 = gSeMaxNoOfFdrs - 2 ;
                    if ( gNumOfFdrGrpsPresent + gNumOfTieGrpsCtsPresent <= i32NoOfRemainingFdrs2)
                    {
                        return true;
                    }
                    else
                    {
                         MsgBox.Show(string.Format(MSG.CANCEL_BB_GRP_WITH_2_CT, gSeMaxNoOfFdrs , gNumOfFdrGrpsPresent, gNumOfTieGrpsCtsPresent), MsgType.Error, MsgBoxButtons.Ok);
                        return false;
                    }

                default:
                    return true;
            }

        }
        
        /// <summary>
        /// Feeder groups may only use the numbers left after tie-group CTs. With 6 feeders and one
        /// double-CT group, the limit is 6 - 2 = 4, so a fifth feeder group is refused and the
        /// message reports all three figures.
        /// </summary>
        private bool CheckIfFdrGrpCanBeCreated()
        {
            int i32FdrGrpLimit = gSeMaxNoOfFdrs - gNumOfTieGrpsCtsPresent; 
            if (gNumOfFdrGrpsPresent < i32FdrGrpLimit)
            {
                return true;
            }
            else
            {
                MsgBox.Show(string.Format(MSG.CANCEL_FDR_GRP, gSeMaxNoOfFdrs, gNumOfFdrGrpsPresent, gNumOfTieGrpsCtsPresent), MsgType.Error, MsgBoxButtons.Ok);
                return false;
            }
        }
        
        /// <summary>
        /// Maps a busbar-group type index to its CT count: 3 and 4 give one CT, 5 gives two, and
        /// every other index gives none.
        /// </summary>
        private teBbGrpCtType GetBbGrpCtType(int i32BbGrpType)
        {
            teBbGrpCtType eTieGrpCtType = teBbGrpCtType.NoCtPresent;
            switch (i32BbGrpType)
            {
                case 3:
                case 4:
                    eTieGrpCtType = teBbGrpCtType.SinlgleCtPresent;
                    break;
                case 5:
                    eTieGrpCtType = teBbGrpCtType.DoubleCtPresent;
                    break;
            }
            return eTieGrpCtType;
        
        }
        
        /// <summary>
        /// Reads the busbar number stored in the name label's Tag by UpdateBusbarProp.
        /// CanEditProperties treats a value of -1 as not editable.
        /// </summary>
        private int GetSelectedBusbar(Group gnBbNode)
        {
            TextNode tnBbName = null;
            DW.GetBbNameNode(gnBbNode,out tnBbName);
            
            return Convert.ToInt32(tnBbName.Tag);
        }
        
        /// <summary>
        /// The name label is kept read-only for the user and unlocked only while the text is set.
        /// The Tag keeps the bare number; RefreshNodesList reads it back as the 1-based index into
        /// gBusbarsList. For example, 3 gives PREFIX.BUSBAR_NODE_TEXT followed by "3".
        /// </summary>
        private void UpdateBusbarProp(Group gnBbNode, int i32SelBusbar)
        {
            
            TextNode tnBbName = null;

            DW.GetBbNameNode(gnBbNode,out tnBbName);

            tnBbName.ReadOnly = false;
            tnBbName.Text = PREFIX.BUSBAR_NODE_TEXT + i32SelBusbar.ToString();
            tnBbName.ReadOnly = true;
            tnBbName.Tag = i32SelBusbar; 

                        
        }

        /// <summary>
        /// Looks up, by the group's type index, which child label holds each component and which
        /// isolators exist. It then stamps the chosen feeder number onto the group's Tag and onto
        /// every label. Both ValidateNewNode (on a drop) and EditProperties (on an edit) call it.
        /// </summary>
        public void UpdateFdrGrpNodeProp(Group gnFdrGrpNode, int i32LinkedFdrIndex)
        {
            #region setting text and tag for suitable nodes

            // 2. ==> set valid values
            // add
            // fdr, cb, i1, i2
            // edit
            // fdr, cb, i1, i2
            
            TextNode tnCtName = null;
            TextNode tnFdrNo = null;
            TextNode tnIso = null;
            TextNode tnIso2 = null;
            TextNode tnCb = null;
            
            bool boIso1Present = false;
            bool boIso2Present = false;

            int i32NodeTag1 = 0;
            int i32NodeTag2 = 0;

            int i32CbIndex = 0;
            int i32CtIndex = 0;
            int i32FeederIndex = 0;
            int i32Iso1Index = 0;
            int i32Iso2Index = 0;
                                        
            // The type index must be valid for both configuration tables; it is used directly as
            // an array index.
            int i32FdrGrpType = DW.GetFdrGrpTypeIndex(gnFdrGrpNode);

            i32CbIndex = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpType].bCbNameIndex;
            i32CtIndex = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpType].bCtNameIndex;
            i32FeederIndex = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpType].bFeederNameIndex;
            i32Iso1Index = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpType].bIso1NameIndex;
            i32Iso2Index = gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpType].bIso2NameIndex;

            boIso1Present = gFdrGrpCfg.stFdrGrpCompList[i32FdrGrpType].boIsIso1Present;
            boIso2Present = gFdrGrpCfg.stFdrGrpCompList[i32FdrGrpType].boIsIso2Present;
        
            // sets fdr grp tag to feeder number (de facto)
            gnFdrGrpNode.Tag = i32LinkedFdrIndex;

            DW.GetFdrGrpCbNameNode(gnFdrGrpNode,i32CbIndex, out tnCb);
            tnCb.Text = PREFIX.CB_NODE_TEXT + i32LinkedFdrIndex.ToString();

            // assumption ct must be always present
            DW.GetFdrGrpCtNameNode(gnFdrGrpNode,i32CtIndex, out tnCtName);
            tnCtName.Text = PREFIX.CT_NODE_TEXT + i32LinkedFdrIndex.ToString();

            // assumption fdr must be always present
            DW.GetFdrGrpFdrNameNode(gnFdrGrpNode,i32FeederIndex, out tnFdrNo);
            tnFdrNo.Text = PREFIX.FEEDER_NODE_TEXT + i32LinkedFdrIndex.ToString();

            // The second isolator is only looked at when the first one exists. A type with only a
            // second isolator would get no isolator label. Both isolator labels receive the same
            // text and have their Tag reset to 0.
            if (boIso1Present)
            {
                

                if (boIso2Present)
                {

                    DW.GetFdrGrpIsoNameNode(gnFdrGrpNode, teIsoType.Iso_Type_1,i32Iso1Index, out tnIso);
                    tnIso.Text = PREFIX.ISOLATOR_NODE_TEXT + i32LinkedFdrIndex.ToString();

                    DW.GetFdrGrpIsoNameNode(gnFdrGrpNode, teIsoType.Iso_Type_2,i32Iso2Index, out tnIso2);
                    tnIso2.Text = PREFIX.ISOLATOR_NODE_TEXT + i32LinkedFdrIndex.ToString();
                    
                    i32NodeTag1 = 0;
                    i32NodeTag2 = 0;
                    
                    tnIso.Tag = i32NodeTag1;
                    tnIso2.Tag = i32NodeTag2;
                }
                else
                {
                    DW.GetFdrGrpIsoNameNode(gnFdrGrpNode, teIsoType.Iso_Type_1, i32Iso1Index, out tnIso);
                    tnIso.Text = PREFIX.ISOLATOR_NODE_TEXT + i32LinkedFdrIndex.ToString();

                    i32NodeTag1 = 0;
                    
                    tnIso.Tag = i32NodeTag1;
                }
            }
            #endregion
        }

        /// <summary>
        /// Returns -1 when the group type has no first CT. Otherwise it returns the feeder number
        /// stored in that CT label's Tag by UpdateBbGrpCtNodeProp. CanEditProperties and
        /// EditProperties use -1 on both CTs to mean nothing can be edited.
        /// </summary>
        private int GetBgGrpLinkedCt1Index(Group gnBbGrpNode)
        {
            int i32TieGrp = DW.GetBbGrpTypeIndex(gnBbGrpNode);

            if (!gBbGrpCfg.stBbGrpCompList[i32TieGrp].boCt1Present)
            {
                return (-1);
            }
            
            int i32CtIndex = gBbGrpCfg.stBbGrpCompIndex[i32TieGrp].bCt1NameIndex;

            TextNode tnCt = null;

            DW.GetBbGrpCtNameNode(gnBbGrpNode, teBbCtType.Bb_Ct_Type_1, i32CtIndex, out tnCt);
            
            return Convert.ToInt32(tnCt.Tag);
        }

        /// <summary>
        /// Same as the first-CT reader, but for the second CT; it returns -1 when the type has
        /// none.
        /// </summary>
        private int GetBgGrpLinkedCt2Index(Group gnBbGrpNode)
        {
            int i32TieGrp = DW.GetBbGrpTypeIndex(gnBbGrpNode);
            
            if (!gBbGrpCfg.stBbGrpCompList[i32TieGrp].boCt2Present)
            {
                return (-1);
            }

            int i32CtIndex = gBbGrpCfg.stBbGrpCompIndex[i32TieGrp].bCt2NameIndex;

            TextNode tnCt = null;

            DW.GetBbGrpCtNameNode(gnBbGrpNode, teBbCtType.Bb_Ct_Type_2, i32CtIndex, out tnCt);

            return Convert.ToInt32(tnCt.Tag);
        }


        /// <summary>
        /// Returns false only for a null group. Otherwise it writes each CT that the configuration
        /// marks as present: the text is the CT prefix plus the number, and the Tag is the bare
        /// number. RefreshNodesList later reads that Tag as a 1-based index into gAscFdrList.
        /// Absent CTs are left untouched.
        /// </summary>
        private bool UpdateBbGrpCtNodeProp(Group gnBbGrpNode, int i32LinkedCt1, int i32LinkedCt2)
        {
            if (null == gnBbGrpNode)
            {
                return false;
            }
            
            TextNode tnCt1 = null;
            TextNode tnCt2 = null;
            
            int i32TieGrp = DW.GetBbGrpTypeIndex(gnBbGrpNode);
            
            bool boCt1Present = false;
            bool boCt2Present = false;
          
            boCt1Present = gBbGrpCfg.stBbGrpCompList[i32TieGrp].boCt1Present;
            boCt2Present = gBbGrpCfg.stBbGrpCompList[i32TieGrp].boCt2Present;

            int i32Ct1Index = 0;
            int i32Ct2Index = 0;

            // a, cb, c1, c2, i1, i2

            if (boCt1Present)
            {
                i32Ct1Index = gBbGrpCfg.stBbGrpCompIndex[i32TieGrp].bCt1NameIndex ;
                
                
                DW.GetBbGrpCtNameNode(gnBbGrpNode, teBbCtType.Bb_Ct_Type_1, i32Ct1Index, out tnCt1);
                tnCt1.Text = PREFIX.CT_NODE_TEXT + i32LinkedCt1.ToString();
                tnCt1.Tag = i32LinkedCt1;
                
            }
            
            if (boCt2Present)
            {
                i32Ct2Index = gBbGrpCfg.stBbGrpCompIndex[i32TieGrp].bCt2NameIndex;
                
                DW.GetBbGrpCtNameNode(gnBbGrpNode, teBbCtType.Bb_Ct_Type_2, i32Ct2Index, out tnCt2);
                tnCt2.Text = PREFIX.CT_NODE_TEXT + i32LinkedCt2.ToString();
                tnCt2.Tag = i32LinkedCt2;
                                
            }

            return true;
        }
        
        // refreshes list of feeders in the scheme
        // goes thru schem model and check all nodes [groups]
        // count nunmber of each type 
        // set true to lists of used feeders and busbar names
        private void RefreshNodesList(NodeCollection nodesList, Node selNode, bool boIncludeSelNode)
        {
            // Rebuilds all occupancy flags and counters from the model, leaving out selNode.
            // During an edit, this makes the node's own numbers show as free, so the dialog can
            // keep them. A null list or node returns early, leaving the previous state unchanged.
            int i32CtIndex = 0;

            if ((nodesList == null) || (selNode == null)) return;

            // wipeout the arrays
            InitNodesList();

            
            for (int i32Node = 0; i32Node < nodesList.Count; i32Node++)
            {
                // selNode is skipped by reference, so it is left out of both the counts and the
                // flags.
                if (nodesList[i32Node] == selNode)
                {
                    continue;
                }
                teNodeType eNodeCheck = Diagram_Wrapper.DW.GetNodeType(nodesList[i32Node]);

                switch (eNodeCheck)
                {
                    
                    case teNodeType.FdrGrpNodeType:
                        // A feeder group's Tag holds its feeder number, counted from 1, so number
                        // n marks entry n-1.
                        int i32FdrSel = Convert.ToInt32((nodesList[i32Node] as Group).Tag);
                        gAscFdrList[i32FdrSel-1] = true;
                        gNumOfFdrGrpsPresent++; 
                        break;


                    // A tie group marks the feeder numbers held by its CTs, adds one to the group
                    // count, and adds 1 or 2 to the CT count depending on its CT kind.
                    case teNodeType.BusbarGrpNodeType:
                        Group gTieGrp = nodesList[i32Node] as Group;
                        TextNode tnCt = null;
                        int i32CtTagValue = 0;

                        int i32TieGrpType = DW.GetBbGrpTypeIndex(gTieGrp);

                        bool boCt1Present = gBbGrpCfg.stBbGrpCompList[i32TieGrpType].boCt1Present;
                        bool boCt2Present = gBbGrpCfg.stBbGrpCompList[i32TieGrpType].boCt2Present;

                        
                        if (boCt1Present)
                        {
                            i32CtIndex = gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bCt1NameIndex;
                            DW.GetBbGrpCtNameNode(gTieGrp, teBbCtType.Bb_Ct_Type_1, i32CtIndex, out tnCt);
                            // The CT label's Tag holds the linked feeder number written by
                            // UpdateBbGrpCtNodeProp. It is 1-based, like feeder-group tags.
                            i32CtTagValue = Convert.ToInt32(tnCt.Tag);
                            gAscFdrList[i32CtTagValue-1] = true;
                            
                        }
                        if (boCt2Present)
                        {
                            i32CtIndex = gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bCt2NameIndex;
                            DW.GetBbGrpCtNameNode(gTieGrp, teBbCtType.Bb_Ct_Type_2, i32CtIndex, out tnCt);
                            i32CtTagValue = Convert.ToInt32(tnCt.Tag);
                            gAscFdrList[i32CtTagValue-1] = true;                            
                        }

                        gNumOfTieGrpsPresent++;

                        teBbGrpCtType eTieGrpCtType = GetBbGrpCtType(i32TieGrpType);

                        if (teBbGrpCtType.SinlgleCtPresent == eTieGrpCtType) 
                        {
                            gNumOfTieGrpsCtsPresent++;
                        }
                        else if (teBbGrpCtType.DoubleCtPresent == eTieGrpCtType)
                        {
                            gNumOfTieGrpsCtsPresent = gNumOfTieGrpsCtsPresent + 2;
                        }
                                                                       
                        break;

                    // The busbar number is read from the name label's Tag, not from its text. Text
                    // edits through EditBusbarLabel therefore do not affect occupancy.
                    case teNodeType.BusbarLeftNodeType:
                    case teNodeType.BusbarRightNodeType:

                        Group gBus = nodesList[i32Node] as Group;
                        TextNode tnBus = null;

                        DW.GetBbNameNode(gBus, out tnBus);
                        
                        
                        int i32BusName = Convert.ToInt32(tnBus.Tag);
                        gBusbarsList[i32BusName-1] = true;

                        gNumOfBusbarsPresent++;
                        break;

                    // Links carry no number; only their count matters.
                    case teNodeType.BusbarLinkNode:
                        gNumOfBbLinksPresent++;
                        break;
                    


                    default:	// includes customtext node
                        break;
                }
            }
        }


        #region Snapping to Grid region.


        /// <summary>
        /// Convert.ToInt32 rounds to the nearest integer, with halves going to the even neighbour,
        /// so the result lies between -0.5 and 0.5. For example, 7.7 rounds to 8 and gives -0.3.
        /// </summary>
        private float GetDecimalPart(float sValue)
        {
            Int32 i32PosXIntPart = Convert.ToInt32(sValue);

            return sValue - Convert.ToSingle(i32PosXIntPart);
        }

        /// <summary>
        /// Rounds to the nearest multiple of 60; a remainder below 30 rounds down. For example, 85
        /// gives 60 and 95 gives 120. Zero and negative inputs give 0. The float is first rounded
        /// to an integer by Convert.ToInt32.
        /// </summary>
        private float GetNearestGridPosX(float sPosX)
        {
            Int32 i32PinX;
            
            if (sPosX <= 0)
            {
                return 0;
            }
            
            i32PinX = Convert.ToInt32(sPosX);
            
            if( i32PinX % GRID_SPACING < GRID_SPACING / 2)
            {
                return (i32PinX - i32PinX % GRID_SPACING);
            }
            else
            {
                return (i32PinX - i32PinX % GRID_SPACING + GRID_SPACING);
            }
        }
        
        // moves the node by the correction needed to snap it to the grid
        // busbar position is corrected only if requested
        public void SnapToGrid(Node nNode, bool bCorrectBusbarPosition)
        {

            SizeF sTransValue = GetPinPointGridSnappingCorrection(nNode, nNode.PinPoint, bCorrectBusbarPosition );  
            
            if (!sTransValue.IsEmpty)
            {
                nNode.PinPoint = nNode.PinPoint + sTransValue;
            }
        }

        /// <summary>
        /// Groups whose name starts with "Feeder Group" are snapped as feeders; other groups are
        /// snapped as busbar groups. Lines are snapped along X only. Any other node gets a zero
        /// correction. The pin is passed separately, so CheckForOverlappingOnDrop can compute the
        /// correction without moving the node.
        /// </summary>
        public SizeF GetPinPointGridSnappingCorrection(Node nNode, PointF pPinPointToCorrect, bool bCorrectBusbarPosition)
        {
            Group gGroup = nNode as Group;
            Line lLine = nNode as Line;
            SizeF sTranslation = new SizeF(0, 0);

            if (gGroup != null)
            {
                bool bIsFeeder = nNode.Name.StartsWith("Feeder Group");
                sTranslation = GetPositionCorrectionForGroup(gGroup, pPinPointToCorrect, bIsFeeder, bCorrectBusbarPosition);
            }
            else if (lLine != null)
            {
                sTranslation = GetPositionCorrectionForLine(pPinPointToCorrect, bCorrectBusbarPosition);
            }
            return sTranslation;
        }

        /// <summary>
        /// Lines move only when busbar correction is requested, and only along X: the pin X is
        /// rounded to the nearest grid line. For example, a pin X of 95 gives a translation of +25.
        /// </summary>
        public SizeF GetPositionCorrectionForLine(PointF pPinPointToCorrect, bool bCorrectBusbarPosition)
        {
            SizeF sTranslation = new SizeF(0, 0);
            if (bCorrectBusbarPosition)
            {
                float sPosX = pPinPointToCorrect.X;

                float sNewXPosition = GetNearestGridPosX(sPosX);

                sTranslation = new SizeF(sNewXPosition - sPosX, 0.0f);
            }
            return sTranslation;
        }

        /// <summary>
        /// The group's pin is treated as its centre, so its left edge is the pin X minus half its
        /// width. That left edge is rounded to the nearest grid line.
        /// </summary>
        public SizeF GetPositionCorrectionForGroup(Group gnGroup, PointF pPinPointToCorrect, bool bIsFeeder, bool bCorrectBusbarPosition)
        {
            // calculate new X Position for node
            float sNewPinX = pPinPointToCorrect.X - gnGroup.Size.Width / 2;

            float sNewXPos = GetNearestGridPosX(sNewPinX);

            SizeF sTranslation = new SizeF(0, 0);
            // Busbar groups move only when correction is requested; they then put their left edge
            // on the grid line. Feeder groups always move, and their left edge lands
            // FDR_GRP_X_OFFSET left of the line. For example, with a width of 120 and a pin X of
            // 205, the left edge 145 rounds to 120, and the translation is 120 - 10 + 60 - 205 =
            // -35. The new pin is 170 and the left edge 110.
            if (bIsFeeder == false)
            {
                // translate only busbar groups
                if (bCorrectBusbarPosition)
                {
                    sTranslation = new SizeF(sNewXPos - sNewPinX, 0);
                }
            }
            else
            {
                sTranslation = new SizeF(sNewXPos - FDR_GRP_X_OFFSET + gnGroup.Size.Width / 2 - pPinPointToCorrect.X, 0);
            }
            
            return sTranslation;
        }

        #endregion

        /// <summary>
        /// The mouse position is floored to its grid cell: (130, 75) gives the cell at (120, 60)
        /// with its pin at (150, 90). The text is inserted there as a 60×60 node only if that cell
        /// touches no existing node; otherwise the beep is the only result.
        /// </summary>
        public void InsertCustomText(global::Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme, MouseEventArgs e)
        {
            PointF pMousePosition = scheme.Controller.MouseLocation;
            Int32 i32MousePosX = Convert.ToInt32(pMousePosition.X);
            Int32 i32MousePosY = Convert.ToInt32(pMousePosition.Y);
            Int32 i32NewPinX = i32MousePosX - (i32MousePosX % GRID_SPACING);
            Int32 i32NewPinY = i32MousePosY - (i32MousePosY % GRID_SPACING);
            PointF pNewLocation = new PointF(i32NewPinX, i32NewPinY);
            PointF pNewPinPoint = new PointF(i32NewPinX + GRID_SPACING / 2, i32NewPinY +GRID_SPACING / 2 );
            SizeF sNewSize = new SizeF(GRID_SPACING, GRID_SPACING);
            RectangleF rNewNodePosition = new RectangleF(pNewLocation, sNewSize);

            bool boIntersection = false;

            // The loop does not stop at the first hit; one intersection is enough to refuse the
            // insertion.
            for (int i32Node = 0; i32Node < scheme.Model.Nodes.Count; i32Node++)
            {
                if (rNewNodePosition.IntersectsWith(scheme.Model.Nodes[i32Node].BoundingRectangle))
                {
                    boIntersection = true; // intersection
                }
            }

            if (boIntersection == false)
            {
                InsertTextDialog frmText = new InsertTextDialog();
                if (DialogResult.OK != frmText.ShowDialog())
                {
                    return;
                }
                
                // Named "CustomText" and given the font chosen in the dialog. It has a transparent
                // border and cannot be rotated.
                TextNode ciTextNode = new TextNode(frmText.TextToBeInserted);
                ciTextNode.Name = "CustomText";
                ciTextNode.FontStyle.Family = frmText.SelectedFontName;
                ciTextNode.FontStyle.Style = frmText.SelectedFontStyle;
                ciTextNode.FontStyle.Size = Convert.ToSingle(frmText.SelectedFontSize);

                
                ciTextNode.LineStyle.LineColor = Color.Transparent;
                ciTextNode.HorizontalAlignment = StringAlignment.Near; // Near, Far, Center
                ciTextNode.VerticalAlignment = StringAlignment.Near; // Near, Far, Center
                
                ciTextNode.EditStyle.AllowRotate = false;

                ciTextNode.PinPoint = new PointF(pNewPinPoint.X, pNewPinPoint.Y);
                ciTextNode.Size = new SizeF (GRID_SPACING, GRID_SPACING);
                
                // Added without pausing history, so the insertion can be undone, unlike the fixed
                // header labels added by the Insert methods below.
                scheme.Model.AppendChild(ciTextNode);

            }
            else
            {
                SOUNDS.ProduceBeepSound();
            }
        }

        /// <summary>
        /// Pre-fills the dialog with the label's current text and font; the font size is rounded to
        /// an integer for the dialog. The label changes only when the dialog returns OK.
        /// </summary>
        public void EditCustomText(TextNode tnCustomText)
        {
            if (tnCustomText == null)
            {
                return;
            }
            InsertTextDialog frmText = new InsertTextDialog();
            frmText.CurrentText = tnCustomText.Text;
            frmText.CurrentFontName = tnCustomText.FontStyle.Family;
            frmText.CurrentFontSyle = tnCustomText.FontStyle.Style;
            frmText.CurrentFontSize = Convert.ToInt32(tnCustomText.FontStyle.Size);

            if (DialogResult.OK != frmText.ShowDialog())
            {
                return;
            }

            tnCustomText.Text = frmText.TextToBeInserted;
            tnCustomText.FontStyle.Family = frmText.SelectedFontName;
            tnCustomText.FontStyle.Style = frmText.SelectedFontStyle;
            tnCustomText.FontStyle.Size = Convert.ToSingle(frmText.SelectedFontSize);
        }

        /// <summary>
        /// Runs the same refresh as EditProperties. Editing is refused for a feeder group whose Tag
        /// is -1, a busbar group with no CTs, a busbar whose number Tag is -1, and every other node
        /// type.
        /// </summary>
        public bool CanEditProperties(NodeCollection nodesList, Node nNode)
        {
            if (nNode == null)
            {
                return false;
            }

            RefreshNodesList(nodesList, nNode, false);
            teNodeType eType = Diagram_Wrapper.DW.GetNodeType(nNode);

            switch (eType)
            {
                case teNodeType.FdrGrpNodeType:
                    if (Convert.ToInt32(nNode.Tag) == -1)
                    {
                        return false;
                    }
                    break;
                case teNodeType.BusbarGrpNodeType:

                    Group gBbGrp = nNode as Group;
                    int i32Ct1 = GetBgGrpLinkedCt1Index(gBbGrp);
                    int i32Ct2 = GetBgGrpLinkedCt2Index(gBbGrp);

                    if (i32Ct1 == -1 && i32Ct2 == -1 )
                    {
                        return false;
                    }
                    break;

                case teNodeType.BusbarLeftNodeType:
                case teNodeType.BusbarRightNodeType:
                    Group gBusbar = nNode as Group;

                    if (GetSelectedBusbar(gBusbar) == -1)
                    {
                        return false;
                    }
                    break;

                default:
                    return false;

            }


            return true;
        }

        /// <summary>
        /// Recounts the model without nNode so the node's current numbers remain selectable. Each
        /// dialog is preloaded with the node's present values and put in edit mode. Cancelling
        /// leaves the node unchanged; OK writes the new numbers through the same update methods
        /// used on a drop.
        /// </summary>
        public void EditProperties(NodeCollection nodesList, Node nNode)
        {
            if (nNode == null)
            {
                return;
            }
            RefreshNodesList(nodesList, nNode, false);
            teNodeType eType = Diagram_Wrapper.DW.GetNodeType(nNode);

            switch (eType)
            {
                case teNodeType.FdrGrpNodeType:
                    {
                        int i32FdrGrpTypeIndex = DW.GetFdrGrpTypeIndex(nNode as Group);
                        SetFeederGroupPropertiesDialog fdr = new SetFeederGroupPropertiesDialog(gAscFdrList, i32FdrGrpTypeIndex);
                        int i32SelFdr = Convert.ToInt32(nNode.Tag);
                        fdr.SetSelected(i32SelFdr);
                        fdr.SetEditMode(true);
                        if (DialogResult.OK != fdr.ShowDialog())
                        {
                            break;
                        }
                        UpdateFdrGrpNodeProp((Group)nNode, fdr.i32RetSelFeeder);
                        break;
                    }

                case teNodeType.BusbarGrpNodeType:
                    {
                        // step 0 - get group 
                        Group gTieNode = nNode as Group;
                        int i32LinkedCt1 = GetBgGrpLinkedCt1Index(gTieNode);
                        int i32LinkedCt2 = GetBgGrpLinkedCt2Index(gTieNode);

                        // A busbar group with no CTs has nothing to edit, so no dialog is shown.
                        if (i32LinkedCt1 == -1 && i32LinkedCt2 == -1)
                        {
                            break;
                        }

                        // step 1 - get index
                        int i32TieGrpTypeIndex = DW.GetBbGrpTypeIndex(gTieNode);

                        // step 2 - parse index to proper selection
                        SetBusbarGroupPropertiesDialog bgrp = new SetBusbarGroupPropertiesDialog(gAscFdrList, i32TieGrpTypeIndex);

                        // step 3 - update selected values
                        bgrp.SetSelected(i32LinkedCt1, i32LinkedCt2);

                        // step 4 - switch dialog to edit mode
                        bgrp.SetEditMode(true);

                        if (DialogResult.OK != bgrp.ShowDialog())
                        {
                            break;
                        }

                        UpdateBbGrpCtNodeProp(gTieNode, bgrp.i32RetLinkedCT1Index, bgrp.i32RetLinkedCT2Index);


                        break;
                    }

                case teNodeType.BusbarLeftNodeType:
                case teNodeType.BusbarRightNodeType:
                    {
                        // step 0 - get group 
                        Group gBbLeft = nNode as Group;

                        // step 1 - get selection of busbar
                        int i32SelBusbar = GetSelectedBusbar(gBbLeft);

                        // step 2 - prepare form
                        SetBusbarPropertiesDialog busbar = new SetBusbarPropertiesDialog(gBusbarsList, gSeMaxNoOfBusbars);

                        // The busbar dialog gets the current busbar number and the same flag array
                        // used for new busbars.
                        busbar.SetSelected(i32SelBusbar);

                        busbar.SetEditMode(true);

                        if (DialogResult.OK == busbar.ShowDialog())
                        {
                            UpdateBusbarProp(gBbLeft, busbar.i32RetSelBusBar);
                        }
                        break;
                    }
                default:
                    break;
            }


        }       

        /// <summary>
        /// Dispatches on node type. Node types other than feeder groups, busbar groups and busbars
        /// are ignored.
        /// </summary>
        public void EditLabels(Node nNode)
        {
            if (nNode == null)
            {
                return;
            }

            teNodeType eType = Diagram_Wrapper.DW.GetNodeType(nNode);

            switch (eType)
            {
                case teNodeType.FdrGrpNodeType:
                    EditFeederGrpLabels(nNode as Group);
                    break;
                case teNodeType.BusbarGrpNodeType:
                    EditTieGrpLabels(nNode as Group);
                    break;
                case teNodeType.BusbarLeftNodeType:
                case teNodeType.BusbarRightNodeType:
                    EditBusbarLabel(nNode as Group);
                    break;

            }
        }

        /// <summary>
        /// Passes the busbar name label to the dialog as a one-element array. Only when the user
        /// confirms are the dialog's edits written back through UpdateTextNodes. The Tag holding
        /// the busbar number is not part of this edit.
        /// </summary>
        public void EditBusbarLabel(Group gnBusbar)
        {
            if (gnBusbar == null)
            {
                return;
            }
            TextNode tnBusbar = null;
            DW.GetBbNameNode(gnBusbar,out tnBusbar);
            if (tnBusbar == null)
            {
                return;
            }
            TextNode[] tnNames = new TextNode[1];
            tnNames[0] = tnBusbar;
            EditLabelsDialog frm = new EditLabelsDialog(global::MelbeZo.Scheme_Editor.teEditLabelsDialogVersion.Busbar, tnNames);
            if (DialogResult.OK == frm.ShowDialog())
            {
                frm.UpdateTextNodes();
            }


        }

        /// <summary>
        /// The label array has a fixed order: feeder, CB, CT, first isolator, second isolator.
        /// Isolator slots stay null when the type lacks them. The dialog version is chosen to match
        /// the isolator count; an unlisted isolator type keeps the no-isolator version.
        /// </summary>
        public void EditFeederGrpLabels(Group gnFdrGrp)
        {
            if (gnFdrGrp == null)
            {
                return;
            }

            int i32FdrGrpType = DW.GetFdrGrpTypeIndex(gnFdrGrp);

            TextNode tnFdrName = null;
            TextNode tnCbName = null;
            TextNode tnCtName = null;
            TextNode tnIso1 = null;
            TextNode tnIso2 = null;

            DW.GetFdrGrpFdrNameNode(gnFdrGrp, gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpType].bFeederNameIndex, out tnFdrName);
            DW.GetFdrGrpCbNameNode(gnFdrGrp, gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpType].bCbNameIndex, out tnCbName);
            DW.GetFdrGrpCtNameNode(gnFdrGrp, gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpType].bCtNameIndex, out tnCtName);

            teEditLabelsDialogVersion eDialogVersion = teEditLabelsDialogVersion.FdrGrpNoIsolator;
            teFdrGrpIsoGrpType eIsoType = DW.GetFdrGrpIsoType(gnFdrGrp);
            switch (eIsoType)
            {
             
                case teFdrGrpIsoGrpType.NoIsolatorPresent:
                    eDialogVersion = teEditLabelsDialogVersion.FdrGrpNoIsolator;
                    break;
                case teFdrGrpIsoGrpType.SingleIsolatorGrp:
                    DW.GetFdrGrpIsoNameNode(gnFdrGrp, teIsoType.Iso_Type_1, 
                                            gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpType].bIso1NameIndex, 
                                            out tnIso1);
                    eDialogVersion = teEditLabelsDialogVersion.FdrGrp1Isolator;
                    break;
                case teFdrGrpIsoGrpType.DoubleIsolatorGrp:
                    DW.GetFdrGrpIsoNameNode(gnFdrGrp, teIsoType.Iso_Type_1, gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpType].bIso1NameIndex, out tnIso1);
                    DW.GetFdrGrpIsoNameNode(gnFdrGrp, teIsoType.Iso_Type_2, gFdrGrpCfg.stFdrGrpCompIndexCfgTable[i32FdrGrpType].bIso2NameIndex, out tnIso2);
                    eDialogVersion = teEditLabelsDialogVersion.FdrGrp2Isolators;
                    break;
            }
            TextNode[] tnNames = new TextNode[5];
            tnNames[0] = tnFdrName;
            tnNames[1] = tnCbName;
            tnNames[2] = tnCtName;
            tnNames[3] = tnIso1;
            tnNames[4] = tnIso2;
            EditLabelsDialog frm = new EditLabelsDialog(eDialogVersion, tnNames);
            if (DialogResult.OK == frm.ShowDialog())
            {
                frm.UpdateTextNodes();
            }

        }

        /// <summary>
        /// Fills a six-slot array in a fixed order: tie name, CB, CT1, CT2, first isolator, second
        /// isolator. Which slots are fetched depends on the tie-group type, and the rest stay null.
        /// The name label is fetched for every type. An unlisted type keeps the one-isolator dialog
        /// version.
        /// </summary>
        public void EditTieGrpLabels(Group gnTieGrp)
        {
            if (gnTieGrp == null)
            {
                return;
            }

            int i32TieGrpType = DW.GetBbGrpTypeIndex(gnTieGrp);                        
            
            TextNode tnCb = null;
            TextNode tnCt1 = null;
            TextNode tnCt2 = null;
            TextNode tnIso1 = null;
            TextNode tnIso2 = null;
            TextNode tnBotTieName = null;
            teEditLabelsDialogVersion eDialogVersion = teEditLabelsDialogVersion.TieGrp1Isolator;

            DW.GetBbGrpNameNode(gnTieGrp, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bTieGrpNameIndex, out tnBotTieName);
           
            switch ((teTieGrpType)i32TieGrpType)
            {
             
                case teTieGrpType.TIE_GRP_1:
                    DW.GetBbGrpIsoNameNode(gnTieGrp, teIsoType.Iso_Type_1, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bIso1NameIndex, out tnIso1);
                    eDialogVersion = teEditLabelsDialogVersion.TieGrp1Isolator;
                    break;
                case teTieGrpType.TIE_GRP_2:
                    DW.GetBBGrpCbNameNode(gnTieGrp, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bCbNameIndex, out tnCb);
                    eDialogVersion = teEditLabelsDialogVersion.TieGrp1CB;
                    break;
                case teTieGrpType.TIE_GRP_3:
                    DW.GetBBGrpCbNameNode(gnTieGrp, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bCbNameIndex, out tnCb);
                    DW.GetBbGrpIsoNameNode(gnTieGrp, teIsoType.Iso_Type_1, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bIso1NameIndex, out tnIso1);
                    DW.GetBbGrpIsoNameNode(gnTieGrp, teIsoType.Iso_Type_2, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bIso2NameIndex, out tnIso2);
                    eDialogVersion = teEditLabelsDialogVersion.TieGrp2Isolators1CB;
                    break;
                case teTieGrpType.TIE_GRP_4:
                case teTieGrpType.TIE_GRP_5:
                    DW.GetBBGrpCbNameNode(gnTieGrp, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bCbNameIndex, out tnCb);
                    DW.GetBbGrpCtNameNode(gnTieGrp, teBbCtType.Bb_Ct_Type_1, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bCt1NameIndex, out tnCt1);
                    DW.GetBbGrpIsoNameNode(gnTieGrp, teIsoType.Iso_Type_1, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bIso1NameIndex, out tnIso1);
                    DW.GetBbGrpIsoNameNode(gnTieGrp, teIsoType.Iso_Type_2, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bIso2NameIndex, out tnIso2);
                    eDialogVersion = teEditLabelsDialogVersion.TieGrp2Isolators1CB1CT;
                    break;
                case teTieGrpType.TIE_GRP_6:
                    DW.GetBBGrpCbNameNode(gnTieGrp, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bCbNameIndex, out tnCb);
                    DW.GetBbGrpCtNameNode(gnTieGrp, teBbCtType.Bb_Ct_Type_1, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bCt1NameIndex, out tnCt1);
                    DW.GetBbGrpCtNameNode(gnTieGrp, teBbCtType.Bb_Ct_Type_2, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bCt2NameIndex, out tnCt2);
                    DW.GetBbGrpIsoNameNode(gnTieGrp, teIsoType.Iso_Type_1, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bIso1NameIndex, out tnIso1);
                    DW.GetBbGrpIsoNameNode(gnTieGrp, teIsoType.Iso_Type_2, gBbGrpCfg.stBbGrpCompIndex[i32TieGrpType].bIso2NameIndex, out tnIso2);
                    eDialogVersion = teEditLabelsDialogVersion.TieGrp2Isolators1CB2CT;
                    break;
            }
            
            TextNode[] tnNames = new TextNode[6];
            tnNames[0] = tnBotTieName;
            tnNames[1] = tnCb;
            tnNames[2] = tnCt1;
            tnNames[3] = tnCt2;
            tnNames[4] = tnIso1;
            tnNames[5] = tnIso2;
            
            EditLabelsDialog frm = new EditLabelsDialog(eDialogVersion, tnNames);
            if (DialogResult.OK == frm.ShowDialog())
            {
                frm.UpdateTextNodes();
            }
        }

        /// <summary>
        /// Adds a fixed header label at the top-left, 240×60, that shows the mode. The mode value
        /// is kept in its Tag. Every edit permission is turned off, so the user cannot select,
        /// move, resize, rotate or delete it. History is paused so the insertion cannot be undone.
        /// </summary>
        public void InsertSchemeMode(global::Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme, teP746Mode eP746Mode)
        {
            TextNode tnSchemeModeName = new TextNode(STR.SCHEME_MODE_NODE_TEXT_PREFIX + STR.ToCustomString(eP746Mode), new RectangleF(0, 0, 240, 60));
            tnSchemeModeName.FontStyle.Size = 14;
            tnSchemeModeName.Name = "SchemeMode";
            tnSchemeModeName.Tag = eP746Mode;
            tnSchemeModeName.EditStyle.AllowSelect = false;
            tnSchemeModeName.EditStyle.AllowDelete = false;
            tnSchemeModeName.EditStyle.AllowChangeHeight = false;
            tnSchemeModeName.EditStyle.AllowChangeWidth = false;
            tnSchemeModeName.EditStyle.AllowMoveX = false;
            tnSchemeModeName.EditStyle.AllowMoveY = false;
            tnSchemeModeName.EditStyle.AllowRotate = false;
            tnSchemeModeName.LineStyle.LineColor = Color.Transparent;
            scheme.Model.HistoryManager.Pause();
            scheme.Model.AppendChild(tnSchemeModeName);
            scheme.View.SelectionList.Clear();
            scheme.Refresh();
            scheme.Model.HistoryManager.Resume();
        }

        /// <summary>
        /// Stores the IED kind in a header label with transparent text. Its rectangle starts at X
        /// 240, where the mode label ends; the last two RectangleF arguments are width and height.
        /// It has the same locks and history handling as the mode label.
        /// </summary>
        public void InsertIEDType(global::Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme, teIED eIED)
        {
            TextNode tnIEDTypeName = new TextNode(STR.ToCustomString(eIED), new RectangleF(240, 0, 480, 60));
            tnIEDTypeName.FontStyle.Size = 14;
            tnIEDTypeName.FontColorStyle.Color = Color.Transparent;
            tnIEDTypeName.Name = "IEDType";
            tnIEDTypeName.Tag = eIED;
            tnIEDTypeName.EditStyle.AllowSelect = false;
            tnIEDTypeName.EditStyle.AllowDelete = false;
            tnIEDTypeName.EditStyle.AllowChangeHeight = false;
            tnIEDTypeName.EditStyle.AllowChangeWidth = false;
            tnIEDTypeName.EditStyle.AllowMoveX = false;
            tnIEDTypeName.EditStyle.AllowMoveY = false;
            tnIEDTypeName.EditStyle.AllowRotate = false;
            tnIEDTypeName.LineStyle.LineColor = Color.Transparent;
            scheme.Model.HistoryManager.Pause();
            scheme.Model.AppendChild(tnIEDTypeName);
            scheme.View.SelectionList.Clear();
            scheme.Refresh();
            scheme.Model.HistoryManager.Resume();
        }

        /// <summary>
        /// Any version other than Version_2_0 is written as the 1.0 string. The enum value itself
        /// goes into the Tag. The label is placed at X 480 with transparent text and locked like
        /// the other header labels.
        /// </summary>
        public void InsertSchemeVersion(global::Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme, teSchemeVersion eSchemeVersion)
        {
            string strVersionNumber;

            if (global::MelbeZo.Globals.teSchemeVersion.Version_2_0 == eSchemeVersion)
            {
                strVersionNumber = STR.Version_2_0;
            }
            else
            {
                strVersionNumber = STR.Version_1_0;
            }
            TextNode tnSchemeVersion = new TextNode(strVersionNumber, new RectangleF(480, 0, 720, 60)); // it is an invisible node to store a scheme version
            tnSchemeVersion.FontStyle.Size = 14;
            tnSchemeVersion.FontColorStyle.Color = Color.Transparent;
            tnSchemeVersion.Name = "SchemeVersion";
            tnSchemeVersion.Tag = eSchemeVersion;
            tnSchemeVersion.EditStyle.AllowSelect = false;
            tnSchemeVersion.EditStyle.AllowDelete = false;
            tnSchemeVersion.EditStyle.AllowChangeHeight = false;
            tnSchemeVersion.EditStyle.AllowChangeWidth = false;
            tnSchemeVersion.EditStyle.AllowMoveX = false;
            tnSchemeVersion.EditStyle.AllowMoveY = false;
            tnSchemeVersion.EditStyle.AllowRotate = false;
            tnSchemeVersion.LineStyle.LineColor = Color.Transparent;
            scheme.Model.HistoryManager.Pause();
            scheme.Model.AppendChild(tnSchemeVersion);
            scheme.View.SelectionList.Clear();
            scheme.Refresh();
            scheme.Model.HistoryManager.Resume();

        }

        /// <summary>
        /// Compares virtual bounds and returns true at the first forbidden overlap. The rules
        /// depend on the type being checked. Custom text may overlap anything. Feeder groups may
        /// overlap part of a busbar and get a wider margin against links. Busbars ignore links, and
        /// links ignore busbars.
        /// </summary>
        private bool DoesNodeViolateIntersectionRules(global::Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme, Node nToCheck)
        {
            teNodeType eNodeTypeToCheck = Diagram_Wrapper.DW.GetNodeType(nToCheck);
            RectangleF vNodeRectToCheck = GetNodeVirtualBounds(nToCheck);
            for (int i = 0; i < scheme.Model.Nodes.Count; i++)
            {
                Node nCurrNode = scheme.Model.Nodes[i];
                if (nCurrNode == nToCheck)
                {
                    continue;
                }

                teNodeType eCurrNodeType = Diagram_Wrapper.DW.GetNodeType(nCurrNode);
                RectangleF vCurrNodeOrigRect = GetNodeVirtualBounds(nCurrNode);

                switch (eNodeTypeToCheck)
                {
                    case teNodeType.CustomTextNode:
                        // allow to overlap to anything
                        break;

                    // (CD-184) Changed to allow feeder groups and busbar labels to overlap
                    case teNodeType.FdrGrpNodeType:
                        // Against a busbar, the feeder group uses its reduced bounds, so its label
                        // area may lie over the busbar line. Against a link, the link's strip is
                        // widened to start 4 to the left and to be 10 units wider, so a feeder
                        // cannot sit right next to a link.
                        RectangleF grpRect = vNodeRectToCheck;

                        if (eCurrNodeType == teNodeType.BusbarLeftNodeType || eCurrNodeType == teNodeType.BusbarRightNodeType)
                        {
                            int fdrGrpTypeIndex = DW.GetFdrGrpTypeIndex(nToCheck as Group);
                            grpRect = GetFdrGrpReducedVirtualBounds(grpRect, fdrGrpTypeIndex);
                        }
                        if (teNodeType.BusbarLinkNode == eCurrNodeType)
                        {
                            vCurrNodeOrigRect.X -= 4;
                            vCurrNodeOrigRect.Width += 10;
                        }

                        if (grpRect.IntersectsWith(vCurrNodeOrigRect))
                        {
                            return true;
                        }
                        break;

                    case teNodeType.BusbarGrpNodeType:
                        if (vNodeRectToCheck.IntersectsWith(vCurrNodeOrigRect))
                        {
                            return true;
                        }
                        break;

                    case teNodeType.BusbarLeftNodeType:
                    case teNodeType.BusbarRightNodeType:

                        // Busbars skip links entirely. Against a feeder group, they use the
                        // feeder's reduced bounds, matching the rule applied when a feeder group
                        // is the node being checked.
                        if (teNodeType.BusbarLinkNode != eCurrNodeType)
                        {
                            RectangleF vCurrNodeRect = vCurrNodeOrigRect;

                            if (teNodeType.FdrGrpNodeType == eCurrNodeType)
                            {
                                int currFdrGrpTypeIndex = DW.GetFdrGrpTypeIndex(nCurrNode as Group);
                                vCurrNodeRect = GetFdrGrpReducedVirtualBounds(vCurrNodeRect, currFdrGrpTypeIndex);
                            }

                            if (vNodeRectToCheck.IntersectsWith(vCurrNodeRect) == true)
                            {
                                return true;
                            }
                        }
                        break;

                    case teNodeType.BusbarLinkNode:

                        if (eCurrNodeType != teNodeType.BusbarLeftNodeType && eCurrNodeType != teNodeType.BusbarRightNodeType)
                        {
                            // Recomputed on every pass because the feeder case below changes X and
                            // width. Without this, a narrowed rectangle would carry over to the
                            // next node.
                            vNodeRectToCheck = GetNodeVirtualBounds(nToCheck);

                            // Against a feeder group, the link is tested as a strip 10 wide
                            // starting 4 to the left of its virtual X.
                            if (teNodeType.FdrGrpNodeType == eCurrNodeType)
                            {
                                vNodeRectToCheck.X -= 4;
                                vNodeRectToCheck.Width = 10;
                            }

                            if (vNodeRectToCheck.IntersectsWith(vCurrNodeOrigRect))
                            {
                                return true;
                            }
                        }
                        break;

                    default:
                        break;
                }
            }
            // OK, no any intersection
            return false;
        }
            
        /// <summary>
        /// The checks run in order: a width of 1 or less fails, an unknown node type fails, virtual
        /// bounds outside the margins fail, and then the intersection rules decide. The first
        /// failure returns false.
        /// </summary>
        public bool HasNodeValidPlacement(global::Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme, Node nNode)
        {
            if (nNode.Size.Width <= 1)
            {
                return false;
            }

            teNodeType eTestTypeNode = Diagram_Wrapper.DW.GetNodeType(nNode);

            if (eTestTypeNode == teNodeType.UnknownNodeType)
            {
                return false;
            }

            RectangleF rVirtualNodeBounds = this.GetNodeVirtualBounds(nNode);

            if (!SchemaConst.IsInMarginBounds(scheme, rVirtualNodeBounds))
                return false;

            if (this.DoesNodeViolateIntersectionRules(scheme, nNode))
            {
                return false;
            }

            return true;
        }

        // special version of this method due to the fact, when function is being invoked, node already have new boundaries set
        private RectangleF GetNodeVirtualBounds(Node nNode)
        {
            teNodeType eNodeType = Diagram_Wrapper.DW.GetNodeType(nNode);
            // Uses the node's current bounding rectangle. The other overload takes any rectangle.
            return GetNodeVirtualBounds(nNode, eNodeType, nNode.BoundingRectangle);
        }
        
        /// <summary>
        /// Shrinks a node's rectangle to the part that counts for overlap tests. Coordinates are
        /// rounded with Convert.ToInt32 first. Node types not listed are returned unchanged.
        /// </summary>
        private RectangleF GetNodeVirtualBounds(Node nNode, teNodeType eNodeType, RectangleF rfActualBounds)
        {
            RectangleF rfVirtualBounds = rfActualBounds;
            
            switch (eNodeType)
            {
                // A link becomes a strip 2 wide, starting 1 left of its X and trimmed 2 at the top
                // and bottom. For example, X 120.4, Y 30 and height 120 give (119, 32, 2, 116).
                case teNodeType.BusbarLinkNode:
                    rfVirtualBounds.X = Convert.ToInt32(rfActualBounds.X)  - 1;
                    rfVirtualBounds.Y = Convert.ToInt32(rfActualBounds.Y)  + 2 ;
                    rfVirtualBounds.Width = 2;
                    rfVirtualBounds.Height = Convert.ToInt32(rfActualBounds.Height) - 2 * SIZE_OFFSET;
                    
                    break;

                // A busbar group, like a busbar below, is reduced to a strip 2 high just above Y +
                // 60, inset 2 on each side. For example, (60, 0, 300, h) gives (62, 59, 296, 2).
                case teNodeType.BusbarGrpNodeType:
                    rfVirtualBounds.X = Convert.ToInt32(rfActualBounds.X) + SIZE_OFFSET;
                    rfVirtualBounds.Y = Convert.ToInt32(rfActualBounds.Y) + (GRID_SPACING) - 1;
                    rfVirtualBounds.Width = Convert.ToInt32(rfActualBounds.Width) - 2 * SIZE_OFFSET;
                    rfVirtualBounds.Height = 2;
                    break;

                case teNodeType.BusbarLeftNodeType:
                case teNodeType.BusbarRightNodeType:
                    rfVirtualBounds.X = Convert.ToInt32(rfActualBounds.X) + SIZE_OFFSET;
                    rfVirtualBounds.Y = Convert.ToInt32(rfActualBounds.Y) + (GRID_SPACING) - 1;
                    rfVirtualBounds.Width = Convert.ToInt32(rfActualBounds.Width) - 2 * SIZE_OFFSET;
                    rfVirtualBounds.Height = 2;
                    break;

                // A feeder group starts 12 right of its X; its width loses 4 for the insets plus
                // 20. Its height loses 4 and then either the bottom label (20) or, for types 8 to
                // 15, the top label (60), with Y moved down by 60. For example, type 0 at (110,
                // 60) with size 120×240 gives (122, 62, 96, 216).
                case teNodeType.FdrGrpNodeType:
                    rfVirtualBounds.X = Convert.ToInt32(rfActualBounds.X) + FDR_GRP_X_OFFSET + SIZE_OFFSET;
                    rfVirtualBounds.Y = Convert.ToInt32(rfActualBounds.Y) + SIZE_OFFSET;
                    rfVirtualBounds.Width = Convert.ToInt32(rfActualBounds.Width) - 2 * SIZE_OFFSET - FDR_GRP_FDR_LBL_HEIGHT;
                    rfVirtualBounds.Height = Convert.ToInt32(rfActualBounds.Height) - 2 * SIZE_OFFSET;

                    int fdrTypeIndex = Diagram_Wrapper.DW.GetFdrGrpTypeIndex(nNode as Group);

                    
                    if ((fdrTypeIndex >= 8) && (fdrTypeIndex <= 15)) // Inverted Feeder Type
                    {
                        rfVirtualBounds.Y += FDR_GRP_INV_FDR_LBL_HEIGHT;
                        rfVirtualBounds.Height -= FDR_GRP_INV_FDR_LBL_HEIGHT;
                    }
                    else
                    {
                        rfVirtualBounds.Height -= FDR_GRP_FDR_LBL_HEIGHT;
                    }
                                        
                    break;

                case teNodeType.CustomTextNode:
                case teNodeType.SchemeModeNode:
                    // Text and scheme-mode labels are inset 2 on every side. The width and height
                    // used here are not rounded.
                    rfVirtualBounds.X = Convert.ToInt32(rfActualBounds.X) + SIZE_OFFSET;
                    rfVirtualBounds.Y = Convert.ToInt32(rfActualBounds.Y) + SIZE_OFFSET;
                    rfVirtualBounds.Width = rfVirtualBounds.Width - 2 * SIZE_OFFSET;
                    rfVirtualBounds.Height = rfVirtualBounds.Height - 2 * SIZE_OFFSET;
                    break;
            }

            return rfVirtualBounds;
        }

        // special version for Feeder Groups
        private RectangleF GetFdrGrpReducedVirtualBounds(RectangleF rfActualBounds, int i32FdrGrpTypeIndex)
        {
            // A further trim, applied on top of GetNodeVirtualBounds, that is used only when a
            // feeder group meets a busbar. Types 4 to 7 move down and shrink by 60. Types 12 to 15
            // only shrink by 60, because their virtual bounds were already moved down. Every other
            // index is unchanged.
            RectangleF rfVirtualBounds = rfActualBounds;
            
            switch (i32FdrGrpTypeIndex)
            {
                // feeders which bounds stay unchanged
                case 0: //  Cb             --- CT --- Fdr
                case 1: //  Cb --- Iso     --- CT --- Fdr
                case 2: //  Iso --- Cb     --- CT --- Fdr
                case 3: //  Iso --- Cb --- Iso --- CT --- Fdr
                    break;

                // feeders which are moved down and reduced by the label height
                case 4: //  inverted Cb  ---  CT --- Fdr
                case 5: //  inverted Cb --- Iso  ---  CT --- Fdr
                case 6: //  Iso ---- inverted Cb  ---  CT --- Fdr
                case 7: //  Iso --- inverted Cb --- Iso  ---  CT --- Fdr
                    // move the rectangle down by the label height ...
                    rfVirtualBounds.Y += FDR_GRP_INV_FDR_LBL_HEIGHT;
                    // and reduce its size by the label height
                    rfVirtualBounds.Height -= FDR_GRP_INV_FDR_LBL_HEIGHT;
                    break;

                // feeders which height is reduced by the label height
                case 12: // Fdr --- CT Inv Cb
                case 13: // Fdr --- CT Inv Cb --- Iso
                case 14: // Fdr --- CT Iso --- Inv Cb
                case 15: // Fdr --- CT Iso --- Inv Cb --- Iso
                            rfVirtualBounds.Height -= FDR_GRP_INV_FDR_LBL_HEIGHT;
                            break;
            }
            
            return rfVirtualBounds;
        }

        private RectangleF GetNodeBoundingRectangle(Node nNode)
        {
            // The type is looked up before the generic adjustment, because busbar groups replace
            // the result entirely further down.
            teNodeType eTestTypeNode = Diagram_Wrapper.DW.GetNodeType(nNode);

            RectangleF r = nNode.BoundingRectangle;

            if (nNode is Line)
            {
                // A line is moved 1 left and 2 down, made 3 wider and trimmed 4 in height. Other
                // nodes are inset 2 on each side.
                r.Location = new PointF(r.Location.X - 1, r.Location.Y + 2);

                r.Size = new SizeF(r.Size.Width + 3, r.Size.Height - 4);
            }
            else
            {
                r.Location = new PointF(r.Location.X + 2, r.Location.Y + 2);

                r.Size = new SizeF(r.Size.Width - 4, r.Size.Height - 4);
            }

            if (teNodeType.BusbarGrpNodeType == eTestTypeNode)
            {
                // A busbar group starts again from its full rectangle and becomes a strip 3 high
                // across its vertical middle. For example, (60, 0, 300, 120) gives (62, 59, 296,
                // 3).
                r = nNode.BoundingRectangle;
                r.Location = new PointF(r.Location.X + 2, r.Location.Y + r.Size.Height / 2 - 1);

                r.Size = new SizeF(r.Size.Width - 4, 3);

                return r;
            }

            return r;
        }

        
        // prevent growing node (textnode) to overlap neighbour nodes
        public void HandleSizeChangingEvent(global::Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme, SizeChangingEventArgs evtArgs)
        {
            // Only single-selection resizes are checked; a multi-selection resize is not cancelled
            // here.
            if (1 == scheme.View.SelectionList.Count)
            {
                // get selected node
                Node nTestNode = evtArgs.NodeAffected as Node;

                // prepare rectangle of current node size
                SizeF szTestNewSize = new SizeF(nTestNode.Size.Width + evtArgs.Offset.Width, nTestNode.Size.Height + evtArgs.Offset.Height);
                // The new rectangle starts at the node's current top-left corner, half a size up
                // and to the left of the pin.
                PointF vNewTestNodePinPoint = new PointF(nTestNode.PinPoint.X - nTestNode.Size.Width / 2, nTestNode.PinPoint.Y - nTestNode.Size.Height / 2);

                // The proposed size is the current size plus the event's offset, anchored at the
                // current top-left. If that rectangle touches any other node's full bounding
                // rectangle, the resize is cancelled and the loop stops.
                RectangleF rTestNode = new RectangleF(vNewTestNodePinPoint,szTestNewSize);

                int i32NodesCount = scheme.Model.Nodes.Count;
                NodeCollection nCollection = scheme.Model.Nodes;

                // check with all nodes the test node's rectangle intersect
                for (int i = 0; i < i32NodesCount; i++)
                {
                    
                    if (nCollection[i] != nTestNode)
                    {
                        if (rTestNode.IntersectsWith(nCollection[i].BoundingRectangle))
                        {
                            evtArgs.Cancel = true;
                            return;
                        }

                    }
                }
            }

        }
    }
}
