using System;
using System.Drawing;

using Syncfusion.Windows.Forms.Diagram.Controls;
using Syncfusion.Windows.Forms.Diagram;

using Globals = MelbeZo.Globals;
using Utils = MelbeZo.Utils;

namespace Syncfusion.Windows.Forms.Diagram.Scheme_Validation
{
    /// <summary>
    /// This class checks the input data for RHMI diagram.
    /// </summary>
    public class classSchemeValidation
    {
        #region Variables

        //Variables used for checking the input data
        private int gBbCount;
        private int gBbLinkCount;
        private tstBusbarInfo[] gBusbarNodesList;
        private Line[] gBusbarLinkNodesList;
        private int gTieGrpCount;
        private tstTieGrpInfo[] gTieGrpNodesList;
        private int gFdrGrpCount;
        private tstFdrGrpInfo[] gFdrGrpNodesList;

        //Used to invalidate the scheme if needed
        private bool invalidSchemeDetectedDuringZoneAssociation = false;

        //Max gap between nodes in pixels that accepted due to approximation
        private int MAX_GAP_ALLOWED = 10;
        private int NO_ZONE_ASSOCIATION = 255;

        //The grid spacing in pixels
        private int GRID_SPACING = 60;

        //Keep track of which bus bars already have tie graphics drawn between them
        private bool[] gBusbarsAlreadyTied = new bool[6];
        #endregion Varibales

        #region Constructors

        public classSchemeValidation()
        {

        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// True unless the last zone association found a tie group that could not be matched to any
        /// busbar pair.
        /// </summary>
        public bool IsSchemeValid
        {
            get
            {
                return !this.invalidSchemeDetectedDuringZoneAssociation;
            }
        }
        #endregion Properties

        #region Operations
        /*******************************************************************************

   Function name: InitNodesList

   Function Description: This function initializes the node list in every scan

   *******************************************************************************/
        private void InitNodesList()
        {
            this.gBbCount = 0;
            this.gBbLinkCount = 0;
            // Fixed capacities: four busbars, twelve busbar links, six tie groups and twenty-one
            // feeder groups. The counters index into these arrays as nodes are found.
            this.gBusbarNodesList = new tstBusbarInfo[4];
            this.gBusbarLinkNodesList = new Line[12];
            this.gTieGrpCount = 0;
            this.gTieGrpNodesList = new tstTieGrpInfo[6];
            this.gFdrGrpCount = 0;
            this.gFdrGrpNodesList = new tstFdrGrpInfo[21];
        }


        /*******************************************************************************

    Function name: ParseNodes

    Function Description: This function parses input nodelist and tokenize all nodes 
                                according to their node type

    *******************************************************************************/
        private void ParseNodes(NodeCollection nodesList)
        {
            InitNodesList();
            if (nodesList == null || nodesList.Count == 0)
            {
                return;
            }

            Diagram_Wrapper.teNodeType eNodeType = Diagram_Wrapper.teNodeType.UnknownNodeType;
            for (int i = 0; i < nodesList.Count; i++)
            {
                Node nodeCurrentNode = (Node)nodesList[i];
                // Node types come from Diagram_Wrapper.DW; types not listed here are ignored.
                eNodeType = Diagram_Wrapper.DW.GetNodeType(nodeCurrentNode);

                switch (eNodeType)
                {
                    case Diagram_Wrapper.teNodeType.BusbarLeftNodeType:
                    case Diagram_Wrapper.teNodeType.BusbarRightNodeType:
                        ParseBusbarNode(nodeCurrentNode as Group);
                        break;

                    case Diagram_Wrapper.teNodeType.BusbarLinkNode:
                        ParseBusbarLinkNode(nodeCurrentNode as Line);
                        break;

                    case Diagram_Wrapper.teNodeType.BusbarGrpNodeType:
                        ParseTieGrpNode(nodeCurrentNode as Group);
                        break;

                    case Diagram_Wrapper.teNodeType.FdrGrpNodeType:
                        ParseFdrGrpNode(nodeCurrentNode as Group);
                        break;
                    default:
                        break;
                }
            }
        }

        /*******************************************************************************

    Function name: ParseBusbarNode

    Function Description: This function gets gnBb object

   *******************************************************************************/
        private void ParseBusbarNode(Group gnBb)
        {
            if (gnBb == null)
            {
                return;
            }

            TextNode gnBbName = null;
            Diagram_Wrapper.DW.GetBbNameNode(gnBb, out gnBbName);

            // A busbar without a name node is not counted, so it never takes part in any zone
            // match.
            if (gnBbName == null)
            {
                return;
            }

            this.gBusbarNodesList[this.gBbCount].gnBusbarNode = gnBb;
            // The busbar number comes from the Tag of the busbar's name text node. It is the value
            // later written into zone labels and paired by CombinationPairsIndex.
            this.gBusbarNodesList[this.gBbCount].gBbAsc = Convert.ToInt32(gnBbName.Tag);
            this.gBbCount++;
            return;
        }

        /*******************************************************************************

    Function name: ParseBusbarLinkNode

    Function Description: This function gets lnBbLink object

   *******************************************************************************/
        private void ParseBusbarLinkNode(Line lnBbLink)
        {
            if (lnBbLink == null)
            {
                return;
            }

            // Busbar link lines are stored without any check of where they end; matching happens
            // later.
            this.gBusbarLinkNodesList[this.gBbLinkCount] = lnBbLink;

            this.gBbLinkCount++;

            return;
        }


        /*******************************************************************************

    Function name: ParseTieGrpNode

    Function Description: This function gets gnTieGrp object

   *******************************************************************************/
        private void ParseTieGrpNode(Group gnTieGrp)
        {
            if (gnTieGrp == null)
            {
                return;
            }

            this.gTieGrpNodesList[this.gTieGrpCount].gnTieGrpNode = gnTieGrp;
            // The isolator type decides which child lines give the tie group's endpoints and which
            // name nodes get relabelled.
            this.gTieGrpNodesList[this.gTieGrpCount].eTieGrpIsoType = Diagram_Wrapper.DW.GetBbGrpIsoType(gnTieGrp);

            this.gTieGrpCount++;

            return;
        }

        /*******************************************************************************

    Function name: ParseFdrGrpNode

    Function Description: This function gets gnFdrGrp object

   *******************************************************************************/
        private void ParseFdrGrpNode(Group gnFdrGrp)
        {
            if (gnFdrGrp == null)
            {
                return;
            }

            this.gFdrGrpNodesList[this.gFdrGrpCount].gnFdrGrpNode = gnFdrGrp;
            this.gFdrGrpNodesList[this.gFdrGrpCount].eFdrGrpIsoType = Diagram_Wrapper.DW.GetFdrGrpIsoType(gnFdrGrp);

            this.gFdrGrpCount++;
            return;
        }


        /*******************************************************************************

    Function name: GetBusbarConnectionPoints

    Function Description: This function gets the connection points coordinates object in a busbar object

   *******************************************************************************/
        private void GetBusbarConnectionPoints(Group gnBb, out PointF[] ptBbConnectionPts)
        {
            ptBbConnectionPts = null;

            if (gnBb == null)
            {
                return;
            }

            //The number of connection points is associated to the busbar length
            int BB_CONNEC_POINTS = Convert.ToInt32(Convert.ToInt32(gnBb.Size.Width) / GRID_SPACING);

            // The extra slot holds the point at X = 0, so even a busbar narrower than one grid
            // step still has one connection point.
            ptBbConnectionPts = new PointF[BB_CONNEC_POINTS + 1];

            //Calculate busbar begin and end position
            for (int i = 0; i < ptBbConnectionPts.Length; i++)
            {
                // All points are taken at local Y = GRID_SPACING and then converted to model
                // coordinates. This is what lets them be compared with link and isolator endpoints
                // drawn elsewhere on the page.
                ptBbConnectionPts[i] = gnBb.ConvertToModelCoordinates(new PointF(i * GRID_SPACING, GRID_SPACING));
            }

            return;
        }

        /*******************************************************************************

    Function name: GetBusbarNodePoints

    Function Description: This function gets the nodes ports coordinates object in a busbar

   *******************************************************************************/
        private void GetBusbarNodePoints(Group gnBb, out PointF ptBbStart, out PointF ptBbEnd)
        {
            ptBbStart = new PointF();
            ptBbEnd = new PointF();

            if (gnBb == null)
            {
                return;
            }

            Line lnBbLine = null;

            for (int i = 0; i < gnBb.ChildCount; i++)
            {
                Node nodeCurrentChild = gnBb.GetChild(i);

                if ((nodeCurrentChild is Line) && nodeCurrentChild.Name.StartsWith("BBLine"))
                {
                    lnBbLine = nodeCurrentChild as Line;
                    break;
                }
            }
            // Without a BBLine child, both busbar end points stay at the origin.
            if (lnBbLine == null)
            {
                return;
            }

            ptBbStart = gnBb.ConvertToModelCoordinates(lnBbLine.TailEndPoint.Location);
            ptBbEnd = gnBb.ConvertToModelCoordinates(lnBbLine.HeadEndPoint.Location);

            return;
        }


        /*******************************************************************************

    Function name: GetBbLinkNodePoints

    Function Description: This function gets the nodes ports coordinates object in a busbar link

   *******************************************************************************/
        private void GetBbLinkNodePoints(Line lnBbLink, out PointF ptBbLinkStart, out PointF ptBbLinkEnd)
        {
            ptBbLinkStart = new PointF();
            ptBbLinkEnd = new PointF();

            if (lnBbLink == null)
            {
                return;
            }



            // The link endpoints are ordered so that "start" is always the upper end, meaning the
            // smaller Y; on equal Y the tail is used. The checks below depend on this ordering,
            // and the Reverted variants swap it to cover links drawn the other way. The locations
            // are used as they are, without ConvertToModelCoordinates.
            if (lnBbLink.TailEndPoint.Location.Y <= lnBbLink.HeadEndPoint.Location.Y)
            {
                ptBbLinkStart = lnBbLink.TailEndPoint.Location;
                ptBbLinkEnd = lnBbLink.HeadEndPoint.Location;
            }
            else
            {
                ptBbLinkStart = lnBbLink.HeadEndPoint.Location;
                ptBbLinkEnd = lnBbLink.TailEndPoint.Location;
            }
            return;
        }


        /*******************************************************************************

    Function name: GetTieGrpNodePoints

    Function Description: This function gets the nodes ports coordinates object in a tie group

   *******************************************************************************/
        private void GetTieGrpNodePoints(tstTieGrpInfo stTieGrpInfo, out PointF ptBbGrpStart, out PointF ptBbGrpEnd)
        {
            ptBbGrpStart = new PointF();
            ptBbGrpEnd = new PointF();

            Line lnQZ1LineNode = null;
            Line lnQZ2LineNode = null;
            Line lnQNCLineNode;

            switch (stTieGrpInfo.eTieGrpIsoType)
            {
                case Globals.teBbIsoGrpType.NoIsolatorPresent:
                    lnQNCLineNode = null;
                    // A tie group with no isolators spans the QConnector line from tail to head.
                    // If that line is missing, both points stay at the origin.
                    for (int i = 0; i < stTieGrpInfo.gnTieGrpNode.ChildCount; i++)
                    {
                        Node nodeCurrentChild = stTieGrpInfo.gnTieGrpNode.GetChild(i);
                        if ((nodeCurrentChild is Line) && nodeCurrentChild.Name.StartsWith("QConnector"))
                        {
                            lnQNCLineNode = nodeCurrentChild as Line;
                            break;
                        }
                    }

                    if (lnQNCLineNode == null)
                    {
                        return;
                    }

                    ptBbGrpStart = stTieGrpInfo.gnTieGrpNode.ConvertToModelCoordinates(lnQNCLineNode.TailEndPoint.Location);
                    ptBbGrpEnd = stTieGrpInfo.gnTieGrpNode.ConvertToModelCoordinates(lnQNCLineNode.HeadEndPoint.Location);
                    break;

                case Globals.teBbIsoGrpType.SingleIsolatorGrp:
                    for (int i = 0; i < stTieGrpInfo.gnTieGrpNode.ChildCount; i++)
                    {
                        Node nodeCurrentChild = stTieGrpInfo.gnTieGrpNode.GetChild(i);
                        // In a single-isolator tie group, the start point is the tail of the QZ1
                        // line and the end point is the tail of the QConnector line. If a name
                        // repeats, the last matching child wins.
                        if ((nodeCurrentChild is Line) && nodeCurrentChild.Name.StartsWith("QZ1Line"))
                        {
                            lnQZ1LineNode = nodeCurrentChild as Line;
                        }
                        if ((nodeCurrentChild is Line) && nodeCurrentChild.Name.StartsWith("QConnector"))
                        {
                            lnQZ2LineNode = nodeCurrentChild as Line;
                        }
                    }

                    if (lnQZ1LineNode == null || lnQZ2LineNode == null)
                    {
                        return;
                    }

                    ptBbGrpStart = stTieGrpInfo.gnTieGrpNode.ConvertToModelCoordinates(lnQZ1LineNode.TailEndPoint.Location);
                    ptBbGrpEnd = stTieGrpInfo.gnTieGrpNode.ConvertToModelCoordinates(lnQZ2LineNode.TailEndPoint.Location);
                    break;

                case Globals.teBbIsoGrpType.DoubleIsolatorGrp:
                    for (int i = 0; i < stTieGrpInfo.gnTieGrpNode.ChildCount; i++)
                    {
                        Node nodeCurrentChild = stTieGrpInfo.gnTieGrpNode.GetChild(i);
                        if ((nodeCurrentChild is Line) && nodeCurrentChild.Name.StartsWith("QZ1Line"))
                        {
                            lnQZ1LineNode = nodeCurrentChild as Line;
                        }
                        if ((nodeCurrentChild is Line) && nodeCurrentChild.Name.StartsWith("QZ2Line"))
                        {
                            lnQZ2LineNode = nodeCurrentChild as Line;
                        }
                    }

                    if (lnQZ1LineNode == null || lnQZ2LineNode == null)
                    {
                        return;
                    }

                    // In a double-isolator tie group, the start and end are the tails of the QZ1
                    // and QZ2 lines, converted to model coordinates.
                    ptBbGrpStart = stTieGrpInfo.gnTieGrpNode.ConvertToModelCoordinates(lnQZ1LineNode.TailEndPoint.Location);
                    ptBbGrpEnd = stTieGrpInfo.gnTieGrpNode.ConvertToModelCoordinates(lnQZ2LineNode.TailEndPoint.Location);
                    break;

                default:
                    break;
            }

            return;
        }


        /*******************************************************************************

   Function name: PerformDynamicZoneAssociation

   Function Description: This function dynamically performs zone association in the scheme
                            validation time

   *******************************************************************************/
        public bool PerformDynamicZoneAssociation(Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme)
        {

            // The undo history is paused so that the label and Tag changes below are not recorded
            // as user edits. It is resumed only if it was running before, and the same captured
            // status is tested again afterwards.
            ServiceStatus ssHistoryStatus = scheme.Model.HistoryManager.ServiceStatus;
            if (ssHistoryStatus == ServiceStatus.Running ||
            ssHistoryStatus == ServiceStatus.Started)
            {
                scheme.Model.HistoryManager.Pause();
            }

            // Parsing rebuilds every node list from scratch. The invalid flag is cleared only
            // after parsing, so an empty diagram still reports as valid.
            this.ParseNodes(scheme.Model.Nodes);

            this.invalidSchemeDetectedDuringZoneAssociation = false;

            // Six entries, which matches the number of unordered pairs among the four busbar
            // slots.
            for (int i = 0; i < 6; i++)
                this.gBusbarsAlreadyTied[i] = false;

            if (this.gTieGrpCount != 0)
            {
                this.AscZoneForTieGrpNodes();
            }
            if (this.gFdrGrpCount != 0)
            {
                this.AscZoneForFdrGrpNodes();
            }

            if (ssHistoryStatus == ServiceStatus.Running ||
            ssHistoryStatus == ServiceStatus.Started)
            {
                scheme.Model.HistoryManager.Resume();
            }
            // The result is always true; whether the scheme resolved is read from IsSchemeValid.
            return true;
        }



        /*******************************************************************************

        Function name: AscZoneForTieGrp

        Function Description: This function dynamically performs zone association for a tie group

       *******************************************************************************/
        private void AscZoneForTieGrp(tstTieGrpInfo stTieGrpInfo)
        {
            // A tie group whose ends meet another tie group is given no zones. This is not counted
            // as an invalid scheme; only the final fall-through below sets the invalid flag.
            if (this.CheckIfExistsAnyConnectionBetweenTieGrps(stTieGrpInfo))
            {
                this.UpdateTieGrpZones(stTieGrpInfo.gnTieGrpNode, stTieGrpInfo.eTieGrpIsoType, (int)NO_ZONE_ASSOCIATION, (int)NO_ZONE_ASSOCIATION);
                return;
            }

            bool boBusbarsSwapped = false;
            bool boFound = false;
            for (int i = 0; i < gBbCount - 1 && !boFound; i++)
            {

                for (int j = i + 1; j < gBbCount && !boFound; j++)
                {
                    if (this.CheckIfBbConnectBbGrpWithoutBbLinks(stTieGrpInfo, gBusbarNodesList[i].gnBusbarNode, gBusbarNodesList[j].gnBusbarNode, out boBusbarsSwapped))
                    {
                        if (boBusbarsSwapped)
                        {
                            this.UpdateTieGrpZones(stTieGrpInfo.gnTieGrpNode, stTieGrpInfo.eTieGrpIsoType, (int)gBusbarNodesList[j].gBbAsc, (int)gBusbarNodesList[i].gBbAsc);
                        }
                        else
                        {
                            this.UpdateTieGrpZones(stTieGrpInfo.gnTieGrpNode, stTieGrpInfo.eTieGrpIsoType, (int)gBusbarNodesList[i].gBbAsc, (int)gBusbarNodesList[j].gBbAsc);
                        }

                        //Check if the zone association was valid for tieGrps               
                        if ((Globals.teBusbarsTied)stTieGrpInfo.gnTieGrpNode.Tag == Globals.teBusbarsTied.NOT_TIED)
                        {
                            boFound = false; //continue checking for other zone association in the diagram
                        }
                        else
                        {
                            boFound = true; //exit thus stop checking other zone association
                        }

                    }
                }
            }

            if (boFound)
            {
                return;
            }


            boBusbarsSwapped = false;
            bool boFound2 = false;   //Auxiliary bool for setting the tie group state while checking the second alternative
            // Each unordered pair of links (i < q) is tried against each unordered pair of
            // busbars, both with the links' upper-to-lower orientation and with both links
            // reversed. Which busbar feeds QZ1 is decided by the boBusbarsSwapped flag the check
            // returns.
            for (int i = 0; i < gBbLinkCount - 1 && !boFound2; i++)
            {
                for (int q = i + 1; q < gBbLinkCount && !boFound2; q++)
                {
                    for (int j = 0; j < gBbCount - 1 && !boFound2; j++)
                    {
                        for (int k = j + 1; k < gBbCount && !boFound2; k++)
                        {
                            if (this.CheckIfBbConnectToTieGrpWithBbLinks(stTieGrpInfo, gBusbarNodesList[j].gnBusbarNode, gBusbarNodesList[k].gnBusbarNode, gBusbarLinkNodesList[i], gBusbarLinkNodesList[q], out boBusbarsSwapped) ||
                                this.CheckIfBbConnectToTieGrpWithBbLinksReverted(stTieGrpInfo, gBusbarNodesList[j].gnBusbarNode, gBusbarNodesList[k].gnBusbarNode, gBusbarLinkNodesList[i], gBusbarLinkNodesList[q], out boBusbarsSwapped))
                            {
                                if (boBusbarsSwapped)
                                {
                                    this.UpdateTieGrpZones(stTieGrpInfo.gnTieGrpNode, stTieGrpInfo.eTieGrpIsoType, (int)gBusbarNodesList[k].gBbAsc, (int)gBusbarNodesList[j].gBbAsc);
                                }
                                else
                                {
                                    this.UpdateTieGrpZones(stTieGrpInfo.gnTieGrpNode, stTieGrpInfo.eTieGrpIsoType, (int)gBusbarNodesList[j].gBbAsc, (int)gBusbarNodesList[k].gBbAsc);
                                }

                                //Check if the zone association was valid for tieGrps                
                                if ((Globals.teBusbarsTied)stTieGrpInfo.gnTieGrpNode.Tag == Globals.teBusbarsTied.NOT_TIED)
                                {
                                    boFound2 = false; //continue checking for other zone association in the diagram
                                }
                                else
                                {
                                    boFound2 = true; //exit thus stop checking other zone association
                                }

                            }
                        }
                    }
                }
            }

            if (boFound2)
                return;

            //Auxiliary bool for setting the tie group state while checking the third alternative
            bool boFound3 = false;
            for (int i = 0; i < gBbCount - 1 && !boFound3; i++)
            {
                for (int j = i + 1; j < gBbCount && !boFound3; j++)
                {
                    for (int k = 0; k < gBbLinkCount && !boFound3; k++)
                    {
                        if (this.CheckIfBbConnectBbGrpWitBbLinkAndInDirctWay(stTieGrpInfo, gBusbarNodesList[i].gnBusbarNode, gBusbarNodesList[j].gnBusbarNode, gBusbarLinkNodesList[k], out boBusbarsSwapped) ||
                                this.CheckIfBbConnectBbGrpWitBbLinkAndInDirctWayReverted(stTieGrpInfo, gBusbarNodesList[i].gnBusbarNode, gBusbarNodesList[j].gnBusbarNode, gBusbarLinkNodesList[k], out boBusbarsSwapped))
                        {
                            if (boBusbarsSwapped)
                            {
                                this.UpdateTieGrpZones(stTieGrpInfo.gnTieGrpNode, stTieGrpInfo.eTieGrpIsoType, (int)gBusbarNodesList[j].gBbAsc, (int)gBusbarNodesList[i].gBbAsc);
                            }
                            else
                            {
                                this.UpdateTieGrpZones(stTieGrpInfo.gnTieGrpNode, stTieGrpInfo.eTieGrpIsoType, (int)gBusbarNodesList[i].gBbAsc, (int)gBusbarNodesList[j].gBbAsc);
                            }

                            //Check if the zone association was valid for tieGrps                
                            if ((Globals.teBusbarsTied)stTieGrpInfo.gnTieGrpNode.Tag == Globals.teBusbarsTied.NOT_TIED)
                            {
                                boFound3 = false; //continue checking for other zone association in the diagram
                            }
                            else
                            {
                                boFound3 = true; //exit thus stop checking other zone association
                            }
                        }
                    }
                }
            }

            if (boFound3)
                return;
            // The scheme is marked invalid only after all three searches fail: direct busbar to
            // busbar, through two busbar links, and through one link plus one direct end. The flag
            // stays set for the rest of the run even if later tie groups resolve.
            this.invalidSchemeDetectedDuringZoneAssociation = true;
            this.UpdateTieGrpZones(stTieGrpInfo.gnTieGrpNode, stTieGrpInfo.eTieGrpIsoType, (int)this.NO_ZONE_ASSOCIATION, (int)this.NO_ZONE_ASSOCIATION);

            return;
        }


        /*******************************************************************************

   Function name: CheckIfBbConnectToTieGrpWithBbLinks

   Function Description: This function checks if the downside link and at least one bus bar is connected to a tie group
                           Returns if the bus bars are swapped or not

   *******************************************************************************/
        private bool CheckIfBbConnectToTieGrpWithBbLinks(tstTieGrpInfo stTieGrpInfo, Group gnBb1, Group gnBb2, Line gnBbLink1, Line gnBbLink2, out bool boBusbarsSwapped)
        {
            return CheckIfBbConnectToTieGrpWithBbLinks(stTieGrpInfo, gnBb1, gnBb2, gnBbLink1, gnBbLink2, out boBusbarsSwapped, false);
        }


        /*******************************************************************************

   Function name:CheckIfBbConnectToTieGrpWithBbLinksReverted

   Function Description: This function checks if the downside link and at least one bus bar is connected to a tie group
                           Returns if the bus bars are swapped or not
                         The function CheckIfBbConnectToTieGrpWithBbLinks() is called with active revert flag which
                         reverts a busbarlink start and end points

  *******************************************************************************/
        private bool CheckIfBbConnectToTieGrpWithBbLinksReverted(tstTieGrpInfo stTieGrpInfo, Group gnBb1, Group gnBb2, Line gnBbLink1, Line gnBbLink2, out bool boBusbarsSwapped)
        {
            return CheckIfBbConnectToTieGrpWithBbLinks(stTieGrpInfo, gnBb1, gnBb2, gnBbLink1, gnBbLink2, out boBusbarsSwapped, true);
        }

        /*******************************************************************************

   Function name: CheckIfBbConnectToTieGrpWithBbLinks

   Function Description: This function checks if the downside link and at least one bus bar is connected to a tie group
                           Returns if the bus bars are swapped or not
                         If isLinkNodeReverted flag is set the busbarlink node start and 
                         end points are reverted.

   *******************************************************************************/
        private bool CheckIfBbConnectToTieGrpWithBbLinks(tstTieGrpInfo stTieGrpInfo, Group gnBb1, Group gnBb2, Line gnBbLink1, Line gnBbLink2, out bool boBusbarsSwapped, bool isLinkNodeReverted)
        {
            boBusbarsSwapped = false;

            PointF ptBbLink1Start;
            PointF ptBbLink1End;
            PointF ptBbLink2Start;
            PointF ptBbLink2End;
            PointF ptTieGrpStart;
            PointF ptTieGrpEnd;
            PointF[] ptBb1ConnectionPts = null;
            PointF[] ptBb2ConnectionPts = null;

            this.GetBusbarConnectionPoints(gnBb1, out  ptBb1ConnectionPts);
            this.GetBusbarConnectionPoints(gnBb2, out  ptBb2ConnectionPts);

            this.GetTieGrpNodePoints(stTieGrpInfo, out  ptTieGrpStart, out  ptTieGrpEnd);

            this.GetBbLinkNodePoints(gnBbLink1, out  ptBbLink1Start, out  ptBbLink1End);
            this.GetBbLinkNodePoints(gnBbLink2, out  ptBbLink2Start, out  ptBbLink2End);

            if (isLinkNodeReverted)
            {
                RevertPoints(ref ptBbLink1Start, ref ptBbLink1End);
                RevertPoints(ref ptBbLink2Start, ref ptBbLink2End);
            }
            // Checking the four alternatives for tyer grid coordinates matching the two busbar and link grid coordinates
            // 1st alternative Tier point toucking Bus Bar 1 and link A
            // 2nd alternative Tier point toucking Bus Bar 1 and link B
            // 3rd alternative Tier point toucking Bus Bar 2 and link A
            // 4th alternative Tier point toucking Bus Bar 2 and link B

            //FIRST ALTERNATIVE
            if (this.CheckIfBbLinkTouchBb(ptBb1ConnectionPts, ptBbLink1Start) &&
                this.CheckIfBbLinkTouchBbGrp(ptTieGrpStart, ptBbLink1End) &&
                this.CheckIfBbLinkTouchBb(ptBb2ConnectionPts, ptBbLink2Start) &&
                this.CheckIfBbLinkTouchBbGrp(ptTieGrpEnd, ptBbLink2End))
            {
                // Not swapped means busbar 1 takes QZ1 and busbar 2 takes QZ2. Swapped reverses
                // this.
                boBusbarsSwapped = false;
                return true;
            }

            //SECOND ALTERNATIVE
            if (this.CheckIfBbLinkTouchBb(ptBb2ConnectionPts, ptBbLink1Start) &&
                this.CheckIfBbLinkTouchBbGrp(ptTieGrpStart, ptBbLink1End) &&
                this.CheckIfBbLinkTouchBb(ptBb1ConnectionPts, ptBbLink2Start) &&
                this.CheckIfBbLinkTouchBbGrp(ptTieGrpEnd, ptBbLink2End))
            {
                boBusbarsSwapped = true;
                return true;
            }

            //THIRD ALTENATIVE
            if (this.CheckIfBbLinkTouchBb(ptBb1ConnectionPts, ptBbLink2Start) &&
                this.CheckIfBbLinkTouchBbGrp(ptTieGrpStart, ptBbLink2End) &&
                this.CheckIfBbLinkTouchBb(ptBb2ConnectionPts, ptBbLink1Start) &&
                this.CheckIfBbLinkTouchBbGrp(ptTieGrpEnd, ptBbLink1End))
            {
                boBusbarsSwapped = false;
                return true;
            }

            //FOURTH ALTERNATIVE
            if (this.CheckIfBbLinkTouchBb(ptBb2ConnectionPts, ptBbLink2Start) &&
                this.CheckIfBbLinkTouchBbGrp(ptTieGrpStart, ptBbLink2End) &&
                this.CheckIfBbLinkTouchBb(ptBb1ConnectionPts, ptBbLink1Start) &&
                this.CheckIfBbLinkTouchBbGrp(ptTieGrpEnd, ptBbLink1End))
            {
                boBusbarsSwapped = true;
                return true;
            }

            //5th

            if (this.CheckIfBbLinkTouchBbGrp(ptTieGrpStart, ptBbLink1Start) &&
                this.CheckIfBbLinkTouchBb(ptBb1ConnectionPts, ptBbLink1End) &&
                this.CheckIfBbLinkTouchBbGrp(ptTieGrpEnd, ptBbLink2End) &&
                this.CheckIfBbLinkTouchBb(ptBb2ConnectionPts, ptBbLink2Start))
            {
                boBusbarsSwapped = false;
                return true;
            }

            //6th

            if (this.CheckIfBbLinkTouchBbGrp(ptTieGrpStart, ptBbLink1Start) &&
                this.CheckIfBbLinkTouchBb(ptBb2ConnectionPts, ptBbLink1End) &&
                this.CheckIfBbLinkTouchBbGrp(ptTieGrpEnd, ptBbLink2End) &&
                this.CheckIfBbLinkTouchBb(ptBb1ConnectionPts, ptBbLink2Start))
            {
                boBusbarsSwapped = true;
                return true;
            }

            //7th
            if (this.CheckIfBbLinkTouchBbGrp(ptTieGrpStart, ptBbLink2Start) &&
                this.CheckIfBbLinkTouchBb(ptBb1ConnectionPts, ptBbLink2End) &&
                this.CheckIfBbLinkTouchBbGrp(ptTieGrpEnd, ptBbLink1End) &&
                this.CheckIfBbLinkTouchBb(ptBb2ConnectionPts, ptBbLink1Start))
            {
                boBusbarsSwapped = false;
                return true;
            }

            //8th
            if (this.CheckIfBbLinkTouchBbGrp(ptTieGrpStart, ptBbLink2Start) &&
                this.CheckIfBbLinkTouchBb(ptBb2ConnectionPts, ptBbLink2End) &&
                this.CheckIfBbLinkTouchBbGrp(ptTieGrpEnd, ptBbLink1End) &&
                this.CheckIfBbLinkTouchBb(ptBb1ConnectionPts, ptBbLink1Start))
            {
                boBusbarsSwapped = true;
                return true;
            }

            return false;
        }


        /// <summary>
        /// Swaps the two endpoints so that a link can be tested with its lower end treated as the
        /// start.
        /// </summary>
        private void RevertPoints(ref PointF ptBbLinkStart, ref PointF ptBbLinkEnd)
        {
            PointF ptBbLinkTempStart = ptBbLinkStart;
            ptBbLinkStart = ptBbLinkEnd;
            ptBbLinkEnd = ptBbLinkTempStart;
        }


        /*******************************************************************************

   Function name: CheckIfBbLinkTouchBb

   Function Description: This function checks if a bus bar link node touch bus bar connection points

   *******************************************************************************/
        private bool CheckIfBbLinkTouchBb(PointF[] ptBbConnectionPts, PointF ptBbLink)
        {
            if (ptBbConnectionPts == null)
            {
                return false;
            }
            for (int i = 0; i < ptBbConnectionPts.Length; i++)
            {
                if (this.CheckIfPointersAreSimilar(ptBbLink, ptBbConnectionPts[i]))
                {
                    return true;
                }
            }
            return false;
        }


        /*******************************************************************************

   Function name: CheckIfBbLinkTouchBbGrp

   Function Description: This function checks if a bus bar link node touch a tie group

   *******************************************************************************/
        private bool CheckIfBbLinkTouchBbGrp(PointF ptBbGrp, PointF ptBbLink)
        {
            return this.CheckIfPointersAreSimilar(ptBbGrp, ptBbLink);
        }




        /*******************************************************************************

   Function name: CheckIfBbConnectBbGrpWithoutBbLinks

   Function Description: This function checks if the location of two busbars are connected to the given tie group
                           in such a way that the busbar have un-splitted layout

  *******************************************************************************/
        private bool CheckIfBbConnectBbGrpWithoutBbLinks(tstTieGrpInfo stTieGrpInfo, Group gnBb1, Group gnBb2, out bool boBusbarsSwapped)
        {
            boBusbarsSwapped = false;

            PointF ptBb1NodeStart;
            PointF ptBb1NodeEnd;


            PointF ptBb2NodeStart;
            PointF ptBb2NodeEnd;

            PointF ptTieGrpStart;
            PointF ptTieGrpEnd;

            this.GetTieGrpNodePoints(stTieGrpInfo, out ptTieGrpStart, out ptTieGrpEnd);

            // Getting busbar left node ,right node points
            this.GetBusbarNodePoints(gnBb1, out  ptBb1NodeStart, out  ptBb1NodeEnd);
            this.GetBusbarNodePoints(gnBb2, out  ptBb2NodeStart, out  ptBb2NodeEnd);

            // Checking the two alternatives for tie grid coordinates are matching two busbar
            // 1st alternative :the busbar-1 end point meets the tie grid start and the tie grid end meets the busbar-2 start point
            // 2nd alternative :the busbar-2 end point meets the tie grid start and the tie grid end meets the busbar-1 start point

            bool matchX1 = this.CheckIfPointersAreSimilar(ptBb1NodeEnd, ptTieGrpStart);
            bool matchX2 = this.CheckIfPointersAreSimilar(ptTieGrpEnd, ptBb2NodeStart);

            //FIRST ALTERNATIVE
            if (matchX1 & matchX2)
            {
                boBusbarsSwapped = false;
                return true;
            }
            //SECOND ALTERNATIVE
            bool matchX3 = this.CheckIfPointersAreSimilar(ptBb2NodeEnd, ptTieGrpStart);
            // matchX2 is reused here for the swapped pairing, in which the tie group end meets
            // busbar 1's start.
            matchX2 = this.CheckIfPointersAreSimilar(ptTieGrpEnd, ptBb1NodeStart);

            if (matchX3 & matchX2)
            {
                boBusbarsSwapped = true;
                return true;
            }

            return false;
        }


        /*******************************************************************************

   Function name: CheckIfBbConnectBbGrpWitBbLinkAndInDirctWay

   Function Description: This function checks if the downside link and at least one bus bar is
                           connecte to a tie group in an un-splitted way
                           Returns if the bus bars are swapped or not

  *******************************************************************************/
        private bool CheckIfBbConnectBbGrpWitBbLinkAndInDirctWay(tstTieGrpInfo stTieGrpInfo, Group gnBb1, Group gnBb2, Line gnBbLink, out bool boBusbarsSwapped)
        {
            return CheckIfBbConnectBbGrpWitBbLinkAndInDirctWay(stTieGrpInfo, gnBb1, gnBb2, gnBbLink, out boBusbarsSwapped, false);
        }

        /*******************************************************************************

   Function name: CheckIfBbConnectBbGrpWitBbLinkAndInDirctWayReverted

   Function Description: This function checks if the downside link and at least one bus bar is
                           connecte to a tie group in an un-splitted way.
                         The function CheckIfBbConnectBbGrpWitBbLinkAndInDirctWay() is called with 
                         active to the isLinkNodeReverted flag 

  *******************************************************************************/
        private bool CheckIfBbConnectBbGrpWitBbLinkAndInDirctWayReverted(tstTieGrpInfo stTieGrpInfo, Group gnBb1, Group gnBb2, Line gnBbLink, out bool boBusbarsSwapped)
        {
            return CheckIfBbConnectBbGrpWitBbLinkAndInDirctWay(stTieGrpInfo, gnBb1, gnBb2, gnBbLink, out boBusbarsSwapped, true);
        }

        /*******************************************************************************

   Function name: CheckIfBbConnectBbGrpWitBbLinkAndInDirctWay

   Function Description: This function checks if the downside link and at least one bus bar is
                           connecte to a tie group in an un-splitted way.
                           Returns if the bus bars are swapped or not
                         If isLinkNodeReverted flag is set the LinkNode start and end points
                         are reverted

  *******************************************************************************/
        private bool CheckIfBbConnectBbGrpWitBbLinkAndInDirctWay(tstTieGrpInfo stTieGrpInfo, Group gnBb1, Group gnBb2, Line gnBbLink, out bool boBusbarsSwapped, bool isLinkNodeReverted)
        {
            boBusbarsSwapped = false;

            PointF ptBbLinkStart;
            PointF ptBbLinkEnd;
            PointF ptTieGrpStart;
            PointF ptTieGrpEnd;


            PointF ptBb1NodeStart;
            PointF ptBb1NodeEnd;
            PointF ptBb2NodeStart;
            PointF ptBb2NodeEnd;

            PointF[] ptBb1ConnectionPts;
            PointF[] ptBb2ConnectionPts;


            this.GetBusbarConnectionPoints(gnBb1, out  ptBb1ConnectionPts);
            this.GetBusbarConnectionPoints(gnBb2, out  ptBb2ConnectionPts);

            this.GetTieGrpNodePoints(stTieGrpInfo, out  ptTieGrpStart, out  ptTieGrpEnd);

            this.GetBbLinkNodePoints(gnBbLink, out  ptBbLinkStart, out  ptBbLinkEnd);

            this.GetBusbarNodePoints(gnBb1, out  ptBb1NodeStart, out  ptBb1NodeEnd);
            this.GetBusbarNodePoints(gnBb2, out  ptBb2NodeStart, out  ptBb2NodeEnd);

            if (isLinkNodeReverted)
            {
                RevertPoints(ref ptBbLinkStart, ref ptBbLinkEnd);
            }

            // Checking the four alternatives for bus bar and tie grid coordinates are matching with another bus bar joining the link connection to the tie conntion
            // 1st alternative :the bus bar coordinates are equal to link coordinates and tie coordinates along with the other busbar node points are in same line
            // 2nd alternative :the switched to other bus bar coordinates are equal to link coordinates
            //                  and tie coordinates along with the other busbar node points are in same line
            // 3rd alternative :the bus bar coordinates are equal to link coordinates and tie coordiantes, also
            //                 check the other busbar coordinates are equal to link coordinates and tie coordiantes
            // 4th alternative :the switched to other bus bar coordinates are equal to link coordinates
            //                  and tie coordiantes, also check the other busbar coordinates are equal to link coordinates and tie coordiantes

            //FIRST ALTERNATIVE
            if (this.CheckIfBbLinkTouchBb(ptBb1ConnectionPts, ptBbLinkStart) &&
                this.CheckIfBbLinkTouchBbGrp(ptTieGrpStart, ptBbLinkEnd) &&
                this.CheckIfBbTouchBbGrp(ptBb2NodeStart, ptTieGrpEnd))
            {
                boBusbarsSwapped = false;
                return true;
            }
            //SECOND ALTERNATIVE
            if (this.CheckIfBbLinkTouchBb(ptBb2ConnectionPts, ptBbLinkStart) &&
                    this.CheckIfBbLinkTouchBbGrp(ptTieGrpStart, ptBbLinkEnd) &&
                    this.CheckIfBbTouchBbGrp(ptBb1NodeStart, ptTieGrpEnd))
            {
                boBusbarsSwapped = true;
                return true;
            }

            //THIRD ALTERNATIVE
            if (this.CheckIfBbLinkTouchBb(ptBb2ConnectionPts, ptBbLinkStart) &&
                    this.CheckIfBbLinkTouchBbGrp(ptBbLinkEnd, ptTieGrpEnd) &&
                    this.CheckIfBbTouchBbGrp(ptBb1NodeEnd, ptTieGrpStart))
            {
                boBusbarsSwapped = false;
                return true;
            }

            //FOURTH ALTERNATIVE
            if (this.CheckIfBbLinkTouchBb(ptBb1ConnectionPts, ptBbLinkStart) &&
                this.CheckIfBbLinkTouchBbGrp(ptBbLinkEnd, ptTieGrpEnd) &&
                this.CheckIfBbTouchBbGrp(ptBb2NodeEnd, ptTieGrpStart))
            {
                boBusbarsSwapped = true;
                return true;
            }

            return false;
        }


        /*******************************************************************************

   Function name: CheckIfBbTouchBbGrp

   Function Description: This function checks if the bus bar node points matches
                           the given tie group node points

*******************************************************************************/
        private bool CheckIfBbTouchBbGrp(PointF ptBb, PointF ptBbGrp)
        {
            return this.CheckIfPointersAreSimilar(ptBb, ptBbGrp);
        }


        /*******************************************************************************

   Function name: CheckIfPointersAreSimilar

   Function Description: This function checks if the two points match within the
                           allowed gap, so that the matching delta is given in one place

  *******************************************************************************/
        private bool CheckIfPointersAreSimilar(PointF pt1, PointF pt2)
        {
            //This includes the approximation of points to 10
            int currentZoneCoordX = Convert.ToInt32(Math.Abs(pt1.X - pt2.X));
            // Convert.ToInt32 rounds each gap to the nearest integer, with halves going to the
            // even neighbour, before it is compared with MAX_GAP_ALLOWED. So with the 10 pixel
            // limit a gap of 10.4 or 10.5 still matches, while 10.6 rounds to 11 and fails. The X
            // and Y gaps are tested separately, so the accepted area is a square 21 pixels wide
            // around the point, not a circle.
            int currentZoneCoordY = Convert.ToInt32(Math.Abs(pt1.Y - pt2.Y));

            if ((currentZoneCoordX <= this.MAX_GAP_ALLOWED) &&
                (currentZoneCoordY <= this.MAX_GAP_ALLOWED))
            {
                return true;
            }
            return false;

        }




        /*******************************************************************************

   Function name: UpdateTieGrpZones

   Function Description: This function will update the zone association for a tie group

  *******************************************************************************/
        private void UpdateTieGrpZones(Group gnTieGrpNode, Globals.teBbIsoGrpType eTieGrpIsoType, int i32Bb1Asc, int i32Bb2Asc)
        {
            TextNode lnQZ1Name = null, lnQZ2Name = null, lnCBName = null;
            Globals.teBusbarsTied eBusbarsTied;
            for (int i = 0; i < gnTieGrpNode.ChildCount; i++)
            {
                Node nodeCurrentChild = gnTieGrpNode.GetChild(i);
                if ((nodeCurrentChild is TextNode) && nodeCurrentChild.Name.StartsWith("QZ1Name"))
                {
                    lnQZ1Name = nodeCurrentChild as TextNode;
                }
                if ((nodeCurrentChild is TextNode) && nodeCurrentChild.Name.StartsWith("QZ2Name"))
                {
                    lnQZ2Name = nodeCurrentChild as TextNode;
                }
                if ((nodeCurrentChild is TextNode) && nodeCurrentChild.Name.StartsWith("CBName"))
                {
                    lnCBName = nodeCurrentChild as TextNode;
                }
            }

            // If either side has no zone, the whole tie group is NOT_TIED, and the tied table is
            // left unchanged.
            if (this.NO_ZONE_ASSOCIATION == i32Bb1Asc ||
                this.NO_ZONE_ASSOCIATION == i32Bb2Asc)
            {
                eBusbarsTied = Globals.teBusbarsTied.NOT_TIED;
            }
            else
            {
                if (i32Bb1Asc < i32Bb2Asc)
                {
                    // CombinationPairsIndex is always given the smaller busbar number first. That
                    // way a coupler drawn from busbar 2 to 1 maps to the same pair value as one
                    // drawn from 1 to 2.
                    eBusbarsTied = (Globals.teBusbarsTied)(uint)Utils.AutoNamingUtils.CombinationPairsIndex(i32Bb1Asc, i32Bb2Asc);
                }
                else
                {
                    eBusbarsTied = (Globals.teBusbarsTied)(uint)Utils.AutoNamingUtils.CombinationPairsIndex(i32Bb2Asc, i32Bb1Asc);
                }
                // Only one tie group per busbar pair is given the zone. Any later tie group that
                // resolves to a pair already taken is forced to NOT_TIED. Because the tied table
                // is only cleared at the start of PerformDynamicZoneAssociation, the order of tie
                // groups in the node list decides which one claims the pair.
                if (true != this.gBusbarsAlreadyTied[(int)eBusbarsTied])
                {
                    this.gBusbarsAlreadyTied[(int)eBusbarsTied] = true;
                }
                else
                {
                    eBusbarsTied = Globals.teBusbarsTied.NOT_TIED;
                }
            }

            switch (eTieGrpIsoType)
            {
                case Globals.teBbIsoGrpType.DoubleIsolatorGrp:
                    // A tie group missing any expected name node keeps its old Tag, because the
                    // method returns before the Tag is written.
                    if (lnQZ1Name == null || lnQZ2Name == null || lnCBName == null)
                    {
                        return;
                    }

                    if (Globals.teBusbarsTied.NOT_TIED == eBusbarsTied)
                    {
                        // A Tag of 0 on an isolator name means it carries no zone. The text is
                        // only reset when one of the isolators currently has a zone, to avoid
                        // needless edits.
                        if (Convert.ToInt32(lnQZ1Name.Tag) != 0 || Convert.ToInt32(lnQZ2Name.Tag) != 0)
                        {
                            lnQZ1Name.Text = Globals.PREFIX.ISOLATOR_NODE_TEXT;
                            lnQZ2Name.Text = Globals.PREFIX.ISOLATOR_NODE_TEXT;
                            lnCBName.Text = Globals.PREFIX.CB_NODE_TEXT;
                            lnQZ1Name.Tag = lnQZ2Name.Tag = 0;
                        }

                    }
                    else
                    {
                        // Labels are rebuilt only when either isolator's stored busbar number
                        // differs from the new one. The Tags then record the numbers that were
                        // written.
                        if (Convert.ToInt32(lnQZ1Name.Tag) != i32Bb1Asc ||
                            Convert.ToInt32(lnQZ2Name.Tag) != i32Bb2Asc)
                        {
                            lnQZ1Name.Text = Globals.PREFIX.ISOLATOR_NODE_TEXT + Globals.PREFIX.NODES_ZONE_TEXT +
                                Utils.AutoNamingUtils.BusbarsTiedToString(eBusbarsTied) + " " +
                                Globals.PREFIX.BUSBAR_NODE_TEXT + i32Bb1Asc.ToString();

                            lnQZ2Name.Text = Globals.PREFIX.ISOLATOR_NODE_TEXT + Globals.PREFIX.NODES_ZONE_TEXT +
                                Utils.AutoNamingUtils.BusbarsTiedToString(eBusbarsTied) + " " +
                                Globals.PREFIX.BUSBAR_NODE_TEXT + i32Bb2Asc.ToString();

                            lnCBName.Text = Globals.PREFIX.NODES_ZONE_TEXT + Utils.AutoNamingUtils.BusbarsTiedToString(eBusbarsTied) + " " +
                                Globals.PREFIX.CB_NODE_TEXT;

                            lnQZ1Name.Tag = i32Bb1Asc;
                            lnQZ2Name.Tag = i32Bb2Asc;
                        }
                    }

                    break;

                case Globals.teBbIsoGrpType.SingleIsolatorGrp:
                    if (lnQZ1Name == null)
                    {
                        return;
                    }

                    if (Globals.teBusbarsTied.NOT_TIED == eBusbarsTied)
                    {
                        // For single-isolator and no-isolator tie groups, the group Tag, not a
                        // name Tag, holds the current zone, and it is compared to skip unchanged
                        // labels.
                        if ((Globals.teBusbarsTied)gnTieGrpNode.Tag != Globals.teBusbarsTied.NOT_TIED)
                        {
                            lnQZ1Name.Text = Globals.PREFIX.ISOLATOR_NODE_TEXT;
                        }
                    }
                    else
                    {
                        if ((Globals.teBusbarsTied)gnTieGrpNode.Tag != eBusbarsTied)
                        {
                            lnQZ1Name.Text = Globals.PREFIX.ISOLATOR_NODE_TEXT + Globals.PREFIX.NODES_ZONE_TEXT +
                                Utils.AutoNamingUtils.BusbarsTiedToString(eBusbarsTied);
                        }

                    }
                    break;
                case Globals.teBbIsoGrpType.NoIsolatorPresent:
                    if (lnCBName == null)
                    {
                        return;
                    }

                    if (Globals.teBusbarsTied.NOT_TIED == eBusbarsTied)
                    {
                        if ((Globals.teBusbarsTied)gnTieGrpNode.Tag != Globals.teBusbarsTied.NOT_TIED)
                        {
                            lnCBName.Text = Globals.PREFIX.CB_NODE_TEXT;
                        }

                    }
                    else
                    {
                        if ((Globals.teBusbarsTied)gnTieGrpNode.Tag != eBusbarsTied)
                        {
                            lnCBName.Text = Globals.PREFIX.NODES_ZONE_TEXT + Utils.AutoNamingUtils.BusbarsTiedToString(eBusbarsTied) + " " +
                                Globals.PREFIX.CB_NODE_TEXT;
                        }

                    }

                    break;

                default:
                    break;
            }

            // The Tag is written last. The single-isolator and no-isolator branches above compare
            // the new value with the previous Tag and only rewrite the label when it changed.
            // AscZoneForTieGrp then reads this Tag straight away to tell whether a match was
            // accepted or rejected as a duplicate pair.
            gnTieGrpNode.Tag = eBusbarsTied;

            
        }


        /// <summary>
        /// Tie groups are processed in list order, which decides which group claims a busbar pair
        /// first.
        /// </summary>
        private void AscZoneForTieGrpNodes()
        {
            for (int i = 0; i < this.gTieGrpCount; i++)
            {           
                this.AscZoneForTieGrp(this.gTieGrpNodesList[i]);
            }

            return;
        }




        /*******************************************************************************

   Function name:AscZoneForFdrGrpNodes

   Function Description: This function dynamically performs zone association in the scheme for all Fdr nodes
                            in a diagram window

  *******************************************************************************/
        private void AscZoneForFdrGrpNodes()
        {
            for (int i = 0; i < this.gFdrGrpCount; i++)
            {           
                // The isolator lines are looked up again on every run and stored back into the
                // list entry before that entry is copied into AscZoneForFdrGrp.
                this.GetFdrGrpNodesInfo(gFdrGrpNodesList[i].gnFdrGrpNode, gFdrGrpNodesList[i].eFdrGrpIsoType,
              out gFdrGrpNodesList[i].lnFdrNode, out gFdrGrpNodesList[i].lnIso1LineNode, out gFdrGrpNodesList[i].lnIso2LineNode);

                this.AscZoneForFdrGrp(this.gFdrGrpNodesList[i]);
            }

            return;
        }


        /*******************************************************************************

   Function name: GetFdrGrpNodesInfo

   Function Description: This function gets feeder group isolator groups info

  *******************************************************************************/
        private void GetFdrGrpNodesInfo(Group gnFdrGrp, Globals.teFdrGrpIsoGrpType eFdrGrpIsoType, out Line lnFdrNode,
            out Line lnIso1LineNode, out Line lnIso2LineNode)
        {

            lnFdrNode = null;
            lnIso1LineNode = null;
            lnIso2LineNode = null;

            if (gnFdrGrp == null)
            {
                return;
            }

            switch (eFdrGrpIsoType)
            {
                case Globals.teFdrGrpIsoGrpType.NoIsolatorPresent:
                    for (int i = 0; i < gnFdrGrp.ChildCount; i++)
                    {
                        Node nodeCurrentChild = gnFdrGrp.GetChild(i);
                        // Without isolators, the feeder's own line is used as its busbar contact.
                        // A single isolator uses QZ1; a double isolator uses QZ1 and QZ2. Other
                        // lines stay null, and a null line makes CheckIfFdrGrpConnectBb return
                        // false.
                        if ((nodeCurrentChild is Line) && nodeCurrentChild.Name.StartsWith("Feeder"))
                        {
                            lnFdrNode = nodeCurrentChild as Line;
                            break;
                        }
                    }
                    break;

                case Globals.teFdrGrpIsoGrpType.SingleIsolatorGrp:
                    for (int i = 0; i < gnFdrGrp.ChildCount; i++)
                    {
                        Node nodeCurrentChild = gnFdrGrp.GetChild(i);
                        if ((nodeCurrentChild is Line) && nodeCurrentChild.Name.StartsWith("QZ1Line"))
                        {
                            lnIso1LineNode = nodeCurrentChild as Line;
                            break;
                        }
                    }
                    break;

                case Globals.teFdrGrpIsoGrpType.DoubleIsolatorGrp:
                    for (int i = 0; i < gnFdrGrp.ChildCount; i++)
                    {
                        Node nodeCurrentChild = gnFdrGrp.GetChild(i);
                        if ((nodeCurrentChild is Line) && nodeCurrentChild.Name.StartsWith("QZ1Line"))
                        {
                            lnIso1LineNode = nodeCurrentChild as Line;
                        }

                        if ((nodeCurrentChild is Line) && nodeCurrentChild.Name.StartsWith("QZ2Line"))
                        {
                            lnIso2LineNode = nodeCurrentChild as Line;
                        }
                    }
                    break;

                default:
                    break;
            }
        }


        /*******************************************************************************

        Function name: AscZoneForFdrGrp

        Function Description: This function dynamically performs zone association in the scheme for a Fdr group

        *******************************************************************************/
        private void AscZoneForFdrGrp(tstFdrGrpInfo stFdrGrpInfo)
        {                            

            switch (stFdrGrpInfo.eFdrGrpIsoType)
            {
                // Feeders without isolators carry no zone label, so association leaves them as
                // they are. Only the check path tests whether they touch a busbar.
                case Globals.teFdrGrpIsoGrpType.NoIsolatorPresent:
                    break;

                case Globals.teFdrGrpIsoGrpType.SingleIsolatorGrp:
                    {
                        bool boConnectStatus = false;

                        // The first busbar whose connection point lies within the gap of the QZ1
                        // line tail gives the zone. Later busbars are not tried.
                        for (int i = 0; i < this.gBbCount; i++)
                        {
                            //Find Fdr Grp connects with a Bb group, i.e. by its ZoneQ1
                            if (this.CheckIfFdrGrpConnectBb(stFdrGrpInfo.gnFdrGrpNode,
                                stFdrGrpInfo.lnIso1LineNode, this.gBusbarNodesList[i].gnBusbarNode))
                            {
                                this.UpdateFdrGrpIsoZones(stFdrGrpInfo.gnFdrGrpNode, stFdrGrpInfo.eFdrGrpIsoType,
                                    (int)this.gBusbarNodesList[i].gBbAsc, (int)NO_ZONE_ASSOCIATION);
                                boConnectStatus = true;
                                break;
                            }
                        }

                        if (true == boConnectStatus)
                        {
                            break;
                        }

                        this.UpdateFdrGrpIsoZones(stFdrGrpInfo.gnFdrGrpNode, stFdrGrpInfo.eFdrGrpIsoType, (int)NO_ZONE_ASSOCIATION, (int)NO_ZONE_ASSOCIATION);
                        break;
                    }
                case Globals.teFdrGrpIsoGrpType.DoubleIsolatorGrp:
                    {
                        // A double-isolator feeder needs two different busbars. With fewer than
                        // two busbars, its names are reset to no zone.
                        if (this.gBbCount < 2)
                        {
                            this.UpdateFdrGrpIsoZones(stFdrGrpInfo.gnFdrGrpNode, stFdrGrpInfo.eFdrGrpIsoType, NO_ZONE_ASSOCIATION, NO_ZONE_ASSOCIATION);
                            break;
                        }

                        int nQZ1BbNodeIndex = -1;
                        int nQZ2BbNodeIndex = -1;
                        for (int i = 0; i < this.gBbCount; i++)
                        {
                            //Find Fdr Grp connects with a Bb group, i.e. by its ZoneQ1
                            if (this.CheckIfFdrGrpConnectBb(stFdrGrpInfo.gnFdrGrpNode,
                            stFdrGrpInfo.lnIso1LineNode, this.gBusbarNodesList[i].gnBusbarNode))
                            {
                                nQZ1BbNodeIndex = i;
                                // QZ2 is only searched among busbars other than the one found for
                                // QZ1. Only the first busbar matching QZ1 is considered, even if
                                // QZ2 would fit with a different choice.
                                for (int j = 0; j < this.gBbCount; j++)
                                {
                                    if (j == i)
                                        continue;

                                    if (this.CheckIfFdrGrpConnectBb(stFdrGrpInfo.gnFdrGrpNode,
                                    stFdrGrpInfo.lnIso2LineNode, this.gBusbarNodesList[j].gnBusbarNode))
                                    {
                                        nQZ2BbNodeIndex = j;
                                        break;
                                    }
                                }
                                break;
                            }
                        }

                        // Both isolators must resolve; otherwise both names fall back to no zone.
                        if (nQZ1BbNodeIndex != -1 && nQZ2BbNodeIndex != -1)
                        {
                            this.UpdateFdrGrpIsoZones(stFdrGrpInfo.gnFdrGrpNode, stFdrGrpInfo.eFdrGrpIsoType,
                                (int)this.gBusbarNodesList[nQZ1BbNodeIndex].gBbAsc, (int)this.gBusbarNodesList[nQZ2BbNodeIndex].gBbAsc);
                            break;
                        }

                        this.UpdateFdrGrpIsoZones(stFdrGrpInfo.gnFdrGrpNode, stFdrGrpInfo.eFdrGrpIsoType, NO_ZONE_ASSOCIATION, NO_ZONE_ASSOCIATION);
                        break;
                    }
                default:
                    break;
            }
        }

        /*******************************************************************************

    Function name:CheckIfFdrGrpConnectBb 

    Function Description: This function checks if the feeder group is connected to the 
                            given bus bar 

  *******************************************************************************/
        private bool CheckIfFdrGrpConnectBb(Group gnFdrGrp, Line lnFdrNode, Group gnBb)
        {
            if (gnFdrGrp == null || lnFdrNode == null || gnBb == null)
            {
                return false;
            }

            bool boDetectedConnection = false;

            PointF ptQNFStart;

            // Only the tail of the given isolator or feeder line is compared, converted out of the
            // feeder group's coordinates.
            ptQNFStart = gnFdrGrp.ConvertToModelCoordinates(lnFdrNode.TailEndPoint.Location);

            PointF[] ptBbConnectionPts;

            this.GetBusbarConnectionPoints(gnBb, out  ptBbConnectionPts);

            if (ptBbConnectionPts == null)
            {
                return boDetectedConnection;
            }

            for (int i = 0; i < ptBbConnectionPts.Length; i++)
            {
                if (this.CheckIfPointersAreSimilar(ptBbConnectionPts[i], ptQNFStart))
                {
                    return true;
                }
            }
            return boDetectedConnection;
        }


        /*******************************************************************************

    Function name:UpdateFdrGrpIsoZones

    Function Description: This function updates the zone association of the isolators
                            in a Fdr group

  *******************************************************************************/
        private void UpdateFdrGrpIsoZones(Group gnFdrGrpNode, Globals.teFdrGrpIsoGrpType eFdrGrpIsoType, int i32Bb1Asc, int i32Bb2Asc)
        {
            // A feeder group without a Tag is left untouched. The Tag supplies the feeder number
            // placed in its isolator names.
            if (gnFdrGrpNode == null || gnFdrGrpNode.Tag == null)
            {
                return;
            }

            // For example, feeder 3 tied to busbar 2 gives ISOLATOR_NODE_TEXT + "3" +
            // NODES_ZONE_TEXT + "2".
            int Fdrcount = Convert.ToInt32(gnFdrGrpNode.Tag);
            TextNode lnQZ1Name = null, lnQZ2Name = null;

            for (int i = 0; i < gnFdrGrpNode.ChildCount; i++)
            {
                Node nodeCurrentChild = gnFdrGrpNode.GetChild(i);
                if ((nodeCurrentChild is TextNode) && nodeCurrentChild.Name.StartsWith("QZ1Name"))
                {

                    lnQZ1Name = nodeCurrentChild as TextNode;
                }

                if ((nodeCurrentChild is TextNode) && nodeCurrentChild.Name.StartsWith("QZ2Name"))
                {
                    lnQZ2Name = nodeCurrentChild as TextNode;
                }
            }

            switch (eFdrGrpIsoType)
            {
                case Globals.teFdrGrpIsoGrpType.NoIsolatorPresent:
                    break;

                case Globals.teFdrGrpIsoGrpType.SingleIsolatorGrp:
                    if (lnQZ1Name == null)
                    {
                        return;
                    }

                    if (this.NO_ZONE_ASSOCIATION == i32Bb1Asc)
                    {
                        // A name Tag of 0 means the isolator currently shows no zone, so the text
                        // is only reset when a zone was shown.
                        if (Convert.ToInt32(lnQZ1Name.Tag) != 0)
                        {
                            lnQZ1Name.Text = Globals.PREFIX.ISOLATOR_NODE_TEXT + Fdrcount.ToString();
                            lnQZ1Name.Tag = 0;
                        }
                    }
                    else
                    {
                        if (Convert.ToInt32(lnQZ1Name.Tag) != i32Bb1Asc)
                        {
                            lnQZ1Name.Text = Globals.PREFIX.ISOLATOR_NODE_TEXT + Fdrcount.ToString() + Globals.PREFIX.NODES_ZONE_TEXT + i32Bb1Asc.ToString();
                            lnQZ1Name.Tag = i32Bb1Asc;
                        }
                    }
                    break;

                case Globals.teFdrGrpIsoGrpType.DoubleIsolatorGrp:
                    if (lnQZ1Name == null || lnQZ2Name == null)
                    {
                        return;
                    }

                    if (this.NO_ZONE_ASSOCIATION == i32Bb1Asc || this.NO_ZONE_ASSOCIATION == i32Bb2Asc)
                    {
                        if (Convert.ToInt32(lnQZ1Name.Tag) != 0 || Convert.ToInt32(lnQZ2Name.Tag) != 0)
                        {
                            lnQZ1Name.Text = Globals.PREFIX.ISOLATOR_NODE_TEXT + Fdrcount.ToString();
                            lnQZ2Name.Text = Globals.PREFIX.ISOLATOR_NODE_TEXT + Fdrcount.ToString();
                            lnQZ1Name.Tag = lnQZ2Name.Tag = 0;
                        }
                    }
                    else
                    {
                        if (Convert.ToInt32(lnQZ1Name.Tag) != i32Bb1Asc || Convert.ToInt32(lnQZ2Name.Tag) != i32Bb2Asc)
                        {
                            lnQZ1Name.Text = Globals.PREFIX.ISOLATOR_NODE_TEXT + Fdrcount.ToString() + Globals.PREFIX.NODES_ZONE_TEXT + i32Bb1Asc.ToString();
                            lnQZ2Name.Text = Globals.PREFIX.ISOLATOR_NODE_TEXT + Fdrcount.ToString() + Globals.PREFIX.NODES_ZONE_TEXT + i32Bb2Asc.ToString();
                            lnQZ1Name.Tag = i32Bb1Asc;
                            lnQZ2Name.Tag = i32Bb2Asc;
                        }
                    }
                    break;

                default:
                    break;
            }
        }




        /*******************************************************************************

    Function name: CheckIfExistsAnyConnectionBetweenTieGrps

    Function Description: This function checks if the iteated tie group is connected to
                            any other existing tie group

   *******************************************************************************/
        private bool CheckIfExistsAnyConnectionBetweenTieGrps(tstTieGrpInfo stTieGrpInfo)
        {
            for (int i = 0; i < this.gTieGrpCount; i++)
            {
                // The group is compared by reference against the list so that it is not matched
                // with itself.
                if ((stTieGrpInfo.gnTieGrpNode != this.gTieGrpNodesList[i].gnTieGrpNode) &&
                        this.CheckIfTieGrpConnectAnotherTieGrp(stTieGrpInfo, this.gTieGrpNodesList[i]))
                {
                    return true;
                }
            }

            return false;
        }



        private bool CheckIfTieGrpConnectAnotherTieGrp(tstTieGrpInfo stTieGrp1Info, tstTieGrpInfo stTieGrp2Info)
        {
            PointF ptTieGrp1Start;
            PointF ptTieGrp1End;

            PointF ptTieGrp2Start;
            PointF ptTieGrp2End;

            this.GetTieGrpNodePoints(stTieGrp1Info, out ptTieGrp1Start, out ptTieGrp1End);
            this.GetTieGrpNodePoints(stTieGrp2Info, out ptTieGrp2Start, out ptTieGrp2End);

            // Two tie groups count as connected when the end of either one lies within the gap of
            // the start of the other.
            if (this.CheckIfPointersAreSimilar(ptTieGrp1End, ptTieGrp2Start) == true)
            {
                return true;
            }
            else
                if (this.CheckIfPointersAreSimilar(ptTieGrp2End, ptTieGrp1Start) == true)
                {
                    return true;
                }
            return false;
        }



        /*******************************************************************************

    Function name: CheckZoneAssociationForAllTieGrpNodes

    Function Description: This function checks the zone association in the scheme
                            for all tie grp nodes in a diagram window

   *******************************************************************************/
        private bool CheckZoneAssociationForAllTieGrpNodes(out int iNumberOfConnectionsWithLinks)
        {
            iNumberOfConnectionsWithLinks = 0;

            for (int i = 0; i < this.gTieGrpCount; i++)
            {
                // A tie group passes if it joins two busbars directly. Otherwise it must not be
                // chained to another tie group, and it must reach two busbars through a pair of
                // links. Each tie group that passes by links adds one to the count.
                if (!this.CheckZoneAssociationForTieGrpNodeWithoutLinks(gTieGrpNodesList[i]))
                {
                    if (!this.CheckIfExistsAnyConnectionBetweenTieGrps(gTieGrpNodesList[i]))
                    {
                        if (!this.CheckZoneAssociationForTieGrpNodeWithLinks(gTieGrpNodesList[i]))
                        {
                            return false;
                        }
                        else
                        {
                            iNumberOfConnectionsWithLinks++;
                        }
                    }
                    else
                    {
                        return false;
                    }
                }
            }

            return true;
        }


        /*******************************************************************************

   Function name:CheckZoneAssociationForTieGrpNodeWithoutLinks

   Function Description: This function checks zone association for a tie group without any bus bar link

  *******************************************************************************/
        private bool CheckZoneAssociationForTieGrpNodeWithoutLinks(tstTieGrpInfo stTieGrpInfo)
        {
            bool boBusbarsSwapped = false;
            for (int i = 0; i < this.gBbCount - 1; i++)
            {
                for (int j = i + 1; j < this.gBbCount; j++)
                {
                    if (this.CheckIfBbConnectBbGrpWithoutBbLinks(stTieGrpInfo, this.gBusbarNodesList[i].gnBusbarNode, this.gBusbarNodesList[j].gnBusbarNode,
                                            out boBusbarsSwapped))
                    {
                        return true;
                    }
                }
            }
            return false;
        }



        /*******************************************************************************

   Function name:CheckZoneAssociationForTieGrpNodeWithLinks

   Function Description: This function checks zone association for a tie group with any bus bar link
                         This function checks all permutation combinations for zone validation check

  *******************************************************************************/
        private bool CheckZoneAssociationForTieGrpNodeWithLinks(tstTieGrpInfo stTieGrpInfo)
        {
            bool boBusbarsSwapped = false;
            // This needs at least two busbar links and two busbars, otherwise no combination is
            // tried and the result is false.
            for (int i = 0; i < this.gBbLinkCount - 1; i++)
            {
                for (int j = i + 1; j < this.gBbLinkCount; j++)
                {
                    for (int k = 0; k < this.gBbCount - 1; k++)
                    {
                        for (int p = k + 1; p < this.gBbCount; p++)
                        {
                            if (this.CheckIfBbConnectToTieGrpWithBbLinks(stTieGrpInfo, this.gBusbarNodesList[k].gnBusbarNode, this.gBusbarNodesList[p].gnBusbarNode, this.gBusbarLinkNodesList[i], this.gBusbarLinkNodesList[j], out boBusbarsSwapped) ||
                                this.CheckIfBbConnectToTieGrpWithBbLinksReverted(stTieGrpInfo, this.gBusbarNodesList[k].gnBusbarNode, this.gBusbarNodesList[p].gnBusbarNode, this.gBusbarLinkNodesList[i], this.gBusbarLinkNodesList[j], out boBusbarsSwapped))
                            {
                                return true;
                            }
                        }
                    }
                }
            }
            return false;
        }




        /*******************************************************************************

   Function name: CheckZoneAssociationForAllFdrGrpNodes

   Function Description: This function checks the zone association in the scheme
                            for all Fdr grp nodes in a diagram window

  *******************************************************************************/
        private bool CheckZoneAssociationForAllFdrGrpNodes()
        {
            // Isolator lines are refreshed before each check so that stale entries from an earlier
            // scan are not used.
            for (int i = 0; i < this.gFdrGrpCount; i++)
            {
                GetFdrGrpNodesInfo(gFdrGrpNodesList[i].gnFdrGrpNode, gFdrGrpNodesList[i].eFdrGrpIsoType,
                    out gFdrGrpNodesList[i].lnFdrNode, out gFdrGrpNodesList[i].lnIso1LineNode,
                    out gFdrGrpNodesList[i].lnIso2LineNode);

                if (!this.CheckZoneAssociationForFdrGrpNode(gFdrGrpNodesList[i]))
                {
                    return false;
                }
            }

            return true;
        }


        /*******************************************************************************

   Function name: CheckZoneAssociationForFdrGrpNode

   Function Description: This function checks zone association for the given Fdr group node

  *******************************************************************************/
        private bool CheckZoneAssociationForFdrGrpNode(tstFdrGrpInfo stFdrGrpInfo)
        {
            switch (stFdrGrpInfo.eFdrGrpIsoType)
            {
                case Globals.teFdrGrpIsoGrpType.NoIsolatorPresent:
                    for (int i = 0; i < this.gBbCount; i++)
                    {
                        if (this.CheckIfFdrGrpConnectBb(stFdrGrpInfo.gnFdrGrpNode,
                                    stFdrGrpInfo.lnFdrNode, this.gBusbarNodesList[i].gnBusbarNode))
                        {
                            return true;
                        }
                    }

                    break;

                case Globals.teFdrGrpIsoGrpType.SingleIsolatorGrp:
                    for (int i = 0; i < this.gBbCount; i++)
                    {
                        //Find Fdr Grp connects with a Bb group, i.e. by its ZoneQ1
                        if (this.CheckIfFdrGrpConnectBb(stFdrGrpInfo.gnFdrGrpNode,
                                stFdrGrpInfo.lnIso1LineNode, this.gBusbarNodesList[i].gnBusbarNode))
                        {
                            return true;
                        }
                    }
                    break;

                case Globals.teFdrGrpIsoGrpType.DoubleIsolatorGrp:
                    // Like the association path, QZ2 must reach a busbar other than the one QZ1
                    // touches.
                    if (this.gBbCount < 2)
                    {
                        return false;
                    }

                    int nQZ1BbNodeIndex = -1;
                    int nQZ2BbNodeIndex = -1;
                    for (int i = 0; i < this.gBbCount; i++)
                    {
                        //Find Fdr Grp connects with a Bb group, i.e. by its ZoneQ1
                        if (this.CheckIfFdrGrpConnectBb(stFdrGrpInfo.gnFdrGrpNode,
                        stFdrGrpInfo.lnIso1LineNode, this.gBusbarNodesList[i].gnBusbarNode))
                        {
                            nQZ1BbNodeIndex = i;
                            for (int j = 0; j < this.gBbCount; j++)
                            {
                                if (j == i)
                                {
                                    continue;
                                }

                                //Find Fdr Grp connects with a Bb group, i.e. by its ZoneQ2
                                if (this.CheckIfFdrGrpConnectBb(stFdrGrpInfo.gnFdrGrpNode,
                                stFdrGrpInfo.lnIso2LineNode, this.gBusbarNodesList[j].gnBusbarNode))
                                {
                                    nQZ2BbNodeIndex = j;
                                    break;
                                }
                            }
                            break;
                        }
                    }

                    if (nQZ1BbNodeIndex != -1 && nQZ2BbNodeIndex != -1)
                    {
                        return true;
                    }

                    break;


                default:
                    break;
            }
            return false;
        }
        #endregion Operations

    }
}
