/*
 * Builds sixteen locked feeder-group symbols for a Syncfusion diagram symbol palette, and can
 * later refresh their captions for a new language. CreateFeederGroupToolBox calls the sixteen
 * numbered builders in order, stores each result in gFdrGrpList and appends it to the palette.
 * Each builder fixes the coordinates for one layout, names the group from FDR_GRP_TYPE_NAMES, adds
 * a transparent border and hands everything to CreateFeederGroup. CreateFeederGroup appends
 * drawing nodes made by the basic node factories, then disables editing on the group and on every
 * child. ChangeLanguage walks the same array and rewrites text nodes whose names match those the
 * factories gave them, so it only has an effect after CreateFeederGroupToolBox has filled the
 * array.
 */
using System;

using Syncfusion.Windows.Forms.Diagram;
using System.Drawing;
using MelbeZo;

namespace Syncfusion.Windows.Forms.Diagram.ToolBox
{
    public class TB_FDR_GRP
    {
        /// <summary>
        /// Width by height of the transparent border. Builders 1 to 4 and 9 to 12 pass this 60 by
        /// 140 size.
        /// </summary>
        private SizeF SIZE_FDR_GRP_WITHOUT_ISO = new SizeF(60, 140);
        private SizeF SIZE_FDR_GRP_WITH_SINGLE_ISO = new SizeF(60, 180);
        /// <summary>
        /// 120 by 300 border passed by the double-isolator builders 5 to 8 and 13 to 16. It is wide
        /// enough for the two isolator branches at x 10 and x 70 and the feeder spine at x 40.
        /// </summary>
        private SizeF SIZE_FDR_GRP_WITH_DOUBLE_ISO = new SizeF(120, 300);

        /// <summary>
        /// A vertical position shared by several layouts. Group 1 puts its CB at 80 - 60 = 20 and
        /// its CT at 60, and group 2 puts its CB at 60. Groups 3 and 4 start the feeder line at 60.
        /// The inverted groups end the feeder line and place the feeder image at 60.
        /// </summary>
        private const float Y_OFFSET = 60.0f;

        /// <summary>
        /// Holds one slot per palette symbol. CreateFeederGroupToolBox fills it in order and
        /// ChangeLanguage reads it. Both use the count 16 directly, so adding a group means
        /// enlarging this array, adding a call in CreateFeederGroupToolBox and raising the loop
        /// bound in ChangeLanguage.
        /// </summary>
        Group[] gFdrGrpList = new Group[16];

        /// <summary>
        /// Feeder caption position for the inverted groups without an isolator or with a single
        /// isolator (builders 9 to 12). 80 - 40 gives (0, 40), which places the caption just above
        /// the feeder image at y 60, because those layouts draw the image at the top.
        /// </summary>
        PointF PT_FDR_NAME_1 = new PointF(0.0f, (80.0f - 40.0f));
        /// <summary>
        /// Same caption height for the inverted double-isolator groups (builders 13 to 16), but at
        /// x 50 - 10 = 40, the x of the feeder spine in those wider layouts, where the image box
        /// starts at x 30.
        /// </summary>
        PointF PT_FDR_NAME_2 = new PointF((50.0f - 10.0f), (80.0f - 40.0f));

        /// <summary>
        /// Method to create feeder group and add it to symbol
        /// </summary>
        /// <param name="spFdrGrp">Symbol palette object where the final feeder group needs to be added</param>
        public void CreateFeederGroupToolBox(SymbolPalette spFdrGrp)
        {
            // index is both the array slot and the palette order. Group N goes into slot N - 1,
            // and each builder reads FDR_GRP_TYPE_NAMES at that same position, so slot, name index
            // and palette position stay aligned. Calling this method again stores new groups over
            // the old ones, and after that only the newer groups are relabelled by ChangeLanguage.
            int index = 0;
            gFdrGrpList[index] = CreateFeederGroup1();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup2();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup3();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup4();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup5();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup6();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup7();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup8();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup9();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup10();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup11();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup12();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

           gFdrGrpList[index] = CreateFeederGroup13();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup14();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup15();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;

            gFdrGrpList[index] = CreateFeederGroup16();
            spFdrGrp.AppendChild(gFdrGrpList[index]);
            index++;
        }

        /// <summary>
        /// Method to create each feeder to a feeder group
        /// </summary>
        /// <param name="gnFdrGrp">Feeder group object to which end nodes need to be added</param>
        /// <param name="eFdrGrpType">Type of feeder group</param>
        /// <param name="ptFdr">Location of feeder</param>
        /// <param name="ptFdrImg">Location of feeder image</param>
        /// <param name="ptFdrName">Location of feeder name</param>
        /// <param name="ptCb">Location of CB</param>
        /// <param name="ptCbLine">Location of CB line</param>
        /// <param name="ptCbName">Location of CB name</param>
        /// <param name="ptCt">Location of CT</param>
        /// <param name="ptCtLine">Location of CT line</param>
        /// <param name="ptCtName">Location of CT name</param>
        /// <param name="ptIsoConnector">Location of isolator conenctor</param>
        /// <param name="ptIso1Swt">Location of single/first isolator switch</param>
        /// <param name="ptIso1Line">Location of single/first isolator line</param>
        /// <param name="ptIso1Name">Location of single/first isolator name node</param>
        /// <param name="ptIso2Swt">Location of second isolator switch</param>
        /// <param name="ptIso2Line">Location of second isolator line</param>
        /// <param name="ptIso2Name">Location of second isolator name node</param>
        private void CreateFeederGroup(Group gnFdrGrp, teFdrGrpType eFdrGrpType, teFdrType eFdrType, 
                                        PointF[] ptFdr, PointF ptFdrImg, PointF ptFdrName,
                                        PointF ptCb, PointF[] ptCbLine, PointF ptCbName, 
                                        PointF ptCt, PointF[] ptCtLine, PointF ptCtName,
                                        PointF[] ptIsoConnector, 
                                        PointF ptIso1Swt, PointF[] ptIso1Line, PointF ptIso1Name, 
                                        PointF ptIso2Swt, PointF[] ptIso2Line, PointF ptIso2Name)
        {
            // Nodes are appended in a fixed order after the border, which the caller added first
            // as child 0: feeder image, feeder line and feeder caption, then the CB box, line and
            // caption, then the CT circle, line and caption. ptFdr, ptCbLine and ptCtLine are read
            // only at indexes 0 and 1, so each must hold at least two points.
            gnFdrGrp.AppendChild(CreateFeederImageNode(ptFdrImg, eFdrType));
            gnFdrGrp.AppendChild(CreateFeederNode(ptFdr[0], ptFdr[1]));
            gnFdrGrp.AppendChild(CreateFeederNameNode(ptFdrName));
            gnFdrGrp.AppendChild(CreateCbNode(ptCb));
            gnFdrGrp.AppendChild(CreateCbLineNode(ptCbLine[0], ptCbLine[1]));
            gnFdrGrp.AppendChild(CreateCbNameNode(ptCbName));
            gnFdrGrp.AppendChild(CreateCtNode(ptCt));
            gnFdrGrp.AppendChild(CreateCtLineNode(ptCtLine[0], ptCtLine[1]));
            gnFdrGrp.AppendChild(CreateCtNameNode(ptCtName));
            // The group type decides which isolator inputs are read. A single isolator adds three
            // nodes from the first-isolator points. A double isolator adds those three, three more
            // from the second-isolator points and the connector polyline. No isolator, or any
            // other value, adds nothing, so the unread inputs may hold any values. The QZ1Name and
            // QZ2Name names must match the prefixes checked in UpdateLocalizationForFdrGrp, or a
            // language change skips those captions.
            switch (eFdrGrpType)
            {
                case teFdrGrpType.FDR_GRP_WITH_SINGLE_ISOLATOR:
                    gnFdrGrp.AppendChild(CreateIsoSwtNode(ptIso1Swt, "QZ1Switch"));
                    gnFdrGrp.AppendChild(CreateIsoLineNode(ptIso1Line[0], ptIso1Line[1], "QZ1Line"));
                    gnFdrGrp.AppendChild(CreateIsoNameNode(ptIso1Name, "QZ1Name"));
                    break;
                case teFdrGrpType.FDR_GRP_WITH_DOUBLE_ISOLATOR:
                    gnFdrGrp.AppendChild(CreateIsoSwtNode(ptIso1Swt, "QZ1Switch"));
                    gnFdrGrp.AppendChild(CreateIsoLineNode(ptIso1Line[0], ptIso1Line[1], "QZ1Line"));
                    gnFdrGrp.AppendChild(CreateIsoNameNode(ptIso1Name, "QZ1Name"));
                    gnFdrGrp.AppendChild(CreateIsoSwtNode(ptIso2Swt, "QZ2Switch"));
                    gnFdrGrp.AppendChild(CreateIsoLineNode(ptIso2Line[0], ptIso2Line[1], "QZ2Line"));
                    gnFdrGrp.AppendChild(CreateIsoNameNode(ptIso2Name, "QZ2Name"));
                    gnFdrGrp.AppendChild(CreateIsoConnectorNode(ptIsoConnector));
                    break;
                case teFdrGrpType.FDR_GRP_WITHOUT_ISOLATOR:
                    break;
                default:
                    break;
            }

            // These are group-level edit limits: the symbol cannot be resized or rotated, and its
            // pin point and rotation handle are hidden. This block does not restrict moving the
            // group.
            gnFdrGrp.EditStyle.AllowChangeHeight = false;
            gnFdrGrp.EditStyle.AllowChangeWidth = false;
            gnFdrGrp.EditStyle.AllowRotate = false;
            gnFdrGrp.EditStyle.HidePinPoint = true;
            gnFdrGrp.EditStyle.HideRotationHandle = true;

            // With the central port off and its connection limit at 0, nothing can attach to the
            // centre of the group. CanUngroup set to false keeps the children from being split out
            // of the symbol.
            gnFdrGrp.EnableCentralPort = false;
            gnFdrGrp.CentralPort.ConnectionsLimit = 0;
            gnFdrGrp.CanUngroup = false;
            // Locks every child, including the border that the caller appended before this method
            // ran. Children cannot be selected, moved, deleted, resized or rotated, and they are
            // disabled, so the group acts as one piece. Any node appended after this loop would
            // not get these settings. At this point a group without an isolator has 10 children, a
            // single-isolator group has 13 and a double-isolator group has 17.
            for (int i = 0; i < gnFdrGrp.ChildCount; i++)
            {
                Node node = gnFdrGrp.GetChild(i);
                node.EditStyle.AllowChangeHeight = false;
                node.EditStyle.AllowChangeWidth = false;
                node.EditStyle.AllowDelete = false;
                node.EditStyle.AllowMoveX = false;
                node.EditStyle.AllowMoveY = false;
                node.EditStyle.AllowRotate = false;
                node.EditStyle.AllowSelect = false;
                node.EditStyle.Enabled = false;
                node.EditStyle.HidePinPoint = true;
                node.EditStyle.HideRotationHandle = true;
                node.EnableCentralPort = false;
                node.CentralPort.ConnectionsLimit = 0;
            }
        }

        //no iso
        private Group CreateFeederGroup1()
        {
            // Layout without an isolator, top to bottom on a spine at x 10 from y 0 to 120. The CB
            // box sits at y 80 - 60 = 20 with its line running 20 to 40, and the CT circle sits at
            // y 60 with its line running 60 to 80. The feeder image is at y 100 and its caption at
            // y 120. Each box starts at x 0 and is 20 wide, so x 10 runs through its middle, and
            // the captions start at x 20 to its right.
            PointF[] ptFdr = new PointF[] { new PointF(10, 0), new PointF(10, 120) };
            PointF ptFdrImg = new PointF(0, 100);
            PointF ptFdrName = new PointF(0, 120);
            PointF ptCb = new PointF(0, (80-Y_OFFSET));
            PointF[] ptCbLine = new PointF[] { new PointF(10, (80-Y_OFFSET)), new PointF(10, 40) }; 
            PointF ptCbName = new PointF(20, (80 - Y_OFFSET));
            PointF ptCt = new PointF(0, Y_OFFSET);
            PointF[] ptCtLine = new PointF[] { new PointF(10, Y_OFFSET), new PointF(10, 80) };
            PointF ptCtName = new PointF(20, Y_OFFSET);

            // The border is appended first so it becomes child 0. The name comes from slot 0 of
            // FDR_GRP_TYPE_NAMES, which matches this group's place in gFdrGrpList.
            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[0];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITHOUT_ISO));
            // Without an isolator, CreateFeederGroup never reads any argument after ptCtName.
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITHOUT_ISOLATOR, teFdrType.NORMAL, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY);
            return gnFdrGrp;
        }

        private Group CreateFeederGroup2()
        {
            // Same spine, image and caption as group 1, with CB and CT swapped: CT at y 20 with
            // its line running 20 to 40, and CB at y 60 with its line running 60 to 80.
            PointF[] ptFdr = new PointF[] { new PointF(10, 0), new PointF(10, 120) };
            PointF ptFdrImg = new PointF(0, 100);
            PointF ptFdrName = new PointF(0, 120);

            PointF ptCb = new PointF(0, Y_OFFSET);
            PointF[] ptCbLine = new PointF[] { new PointF(10, Y_OFFSET), new PointF(10, 80) };
            PointF ptCbName = new PointF(20, Y_OFFSET);

            PointF ptCt = new PointF(0, 20);
            PointF[] ptCtLine = new PointF[] { new PointF(10, 20), new PointF(10, 40) };
            PointF ptCtName = new PointF(20, 20);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[1];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITHOUT_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITHOUT_ISOLATOR, teFdrType.NORMAL, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY);
            return gnFdrGrp;
        }
        
        //Single isolator
        private Group CreateFeederGroup3()
        {
            // Single-isolator layout. The isolator switch sits at y 40, with its line running from
            // the top edge (y 0) down to it. The feeder spine starts at y 60, just below the
            // 20-high switch, and runs to 180. Below the switch come CB at 80, CT at 120, the
            // feeder image at 160 and its caption at 180.
            PointF[] ptFdr = new PointF[] { new PointF(10, Y_OFFSET), new PointF(10, 180) };
            PointF ptFdrImg = new PointF(0, 160);
            PointF ptFdrName = new PointF(0, 180);

            PointF ptCb = new PointF(0, 80);
            PointF[] ptCbLine = new PointF[] { new PointF(10, 80), new PointF(10, 100) };
            PointF ptCbName = new PointF(20, 80);
            PointF ptCt = new PointF(0, 120);
            PointF[] ptCtLine = new PointF[] { new PointF(10, 120), new PointF(10, 140) };
            PointF ptCtName = new PointF(20, 120);

            //Single isolator
            PointF ptIso1Swt = new PointF(0, 40);
            PointF[] ptIso1Line = new PointF[] { new PointF(10, 0), new PointF(10, 40) };
            PointF ptIso1Name = new PointF(20, 40);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[2];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITHOUT_ISO));
            // Only the first-isolator points matter here. CreateFeederGroup does not read the
            // connector or second-isolator arguments for FDR_GRP_WITH_SINGLE_ISOLATOR.
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITH_SINGLE_ISOLATOR, teFdrType.NORMAL, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, TB_CONSTS.PT_LIST_DUMMY, ptIso1Swt, ptIso1Line, ptIso1Name, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY);
            return gnFdrGrp;
        }

        private Group CreateFeederGroup4()
        {
            // As group 3 with CB and CT swapped: CT at y 80 and CB at y 120. The isolator and
            // spine are unchanged.
            PointF[] ptFdr = new PointF[] { new PointF(10, Y_OFFSET), new PointF(10, 180) };
            PointF ptFdrImg = new PointF(0, 160);
            PointF ptFdrName = new PointF(0, 180);
            PointF ptCb = new PointF(0, 120);
            PointF[] ptCbLine = new PointF[] { new PointF(10, 120), new PointF(10, 140) };
            PointF ptCbName = new PointF(20, 120);
            PointF ptCt = new PointF(0, 80);
            PointF[] ptCtLine = new PointF[] { new PointF(10, 80), new PointF(10, 100) };
            PointF ptCtName = new PointF(20, 80);
            PointF ptIso1Swt = new PointF(0, 40);
            PointF[] ptIso1Line = new PointF[] { new PointF(10, 0), new PointF(10, 40) };
            PointF ptIso1Name = new PointF(20, 40);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[3];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITHOUT_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITH_SINGLE_ISOLATOR, teFdrType.NORMAL, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, TB_CONSTS.PT_LIST_DUMMY, ptIso1Swt, ptIso1Line, ptIso1Name, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY);
            return gnFdrGrp;
        }

        //Double Isolator
        private Group CreateFeederGroup5()
        {
            // Double-isolator layout, 120 wide. The feeder spine is at x 40 from y 180 to 300 and
            // carries CB at 200, CT at 240, the image at 280 and the caption at 300. Each box
            // starts at x 30, so the spine passes through its middle.
            PointF[] ptFdr = new PointF[] { new PointF(40, 180), new PointF(40, 300) };
            PointF ptFdrImg = new PointF(30, 280);
            PointF ptFdrName = new PointF(30, 300);
            PointF ptCb = new PointF(30, 200);
            PointF[] ptCbLine = new PointF[] { new PointF(40, 200), new PointF(40, 220) };
            PointF ptCbName = new PointF(50, 200);
            PointF ptCt = new PointF(30, 240);
            PointF[] ptCtLine = new PointF[] { new PointF(40, 240), new PointF(40, 260) };
            PointF ptCtName = new PointF(50, 240);

            // Connector polyline that joins both isolator branches. It starts at (10, 120), the
            // bottom of the left switch placed at y 100, runs down to y 180, across to x 70, and
            // up to (70, 140), the bottom of the right switch placed at y 120. The feeder spine
            // starts at y 180, on the horizontal segment.
            PointF[] ptIsoConnector = new PointF[] { new PointF(10, 120), new PointF(10, 180), new PointF(70, 180), new PointF(70, 140) };
            //Double isolator
            PointF ptIso1Swt = new PointF(0, 100);
            // Left branch: the first isolator line runs from the top edge down to its switch at y
            // 100.
            PointF[] ptIso1Line = new PointF[] { new PointF(10, 0), new PointF(10, 100) };
            PointF ptIso1Name = new PointF(20, 100);

            // Right branch: the second switch sits 20 lower, at y 120, and its line starts at y 60
            // rather than at the top edge.
            PointF ptIso2Swt = new PointF(60, 120);
            PointF[] ptIso2Line = new PointF[] { new PointF(70, 60), new PointF(70, 120) };
            PointF ptIso2Name = new PointF(80, 120);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[4];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITH_DOUBLE_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITH_DOUBLE_ISOLATOR, teFdrType.NORMAL, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, ptIsoConnector, ptIso1Swt, ptIso1Line, ptIso1Name, ptIso2Swt, ptIso2Line, ptIso2Name);
            return gnFdrGrp;
        }

        private Group CreateFeederGroup6()
        {
            // Same spine, CB, CT, image and caption as group 5. Only the two isolators trade
            // sides.
            PointF[] ptFdr = new PointF[] { new PointF(40, 180), new PointF(40, 300) };
            PointF ptFdrImg = new PointF(30, 280);
            PointF ptFdrName = new PointF(30, 300);
            PointF ptCb = new PointF(30, 200);
            PointF[] ptCbLine = new PointF[] { new PointF(40, 200), new PointF(40, 220) };
            PointF ptCbName = new PointF(50, 200);
            PointF ptCt = new PointF(30, 240);
            PointF[] ptCtLine = new PointF[] { new PointF(40, 240), new PointF(40, 260) };
            PointF ptCtName = new PointF(50, 240);

            // Mirror of the group 5 connector. The first isolator now sits on the right at y 100
            // and the second on the left at y 120, so the polyline starts at the bottom of the
            // left switch (10, 140) and ends at the bottom of the right switch (70, 120).
            PointF[] ptIsoConnector = new PointF[] { new PointF(10, 140), new PointF(10, 180), new PointF(70, 180), new PointF(70, 120) };
            //Double isolator
            PointF ptIso1Swt = new PointF(60, 100);
            PointF[] ptIso1Line = new PointF[] { new PointF(70, 0), new PointF(70, 100) };
            PointF ptIso1Name = new PointF(80, 100);

            PointF ptIso2Swt = new PointF(0, 120);
            PointF[] ptIso2Line = new PointF[] { new PointF(10, 60), new PointF(10, 120) };
            PointF ptIso2Name = new PointF(20, 120);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[5];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITH_DOUBLE_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITH_DOUBLE_ISOLATOR, teFdrType.NORMAL, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, ptIsoConnector, ptIso1Swt, ptIso1Line, ptIso1Name, ptIso2Swt, ptIso2Line, ptIso2Name);
            return gnFdrGrp;
        }

        private Group CreateFeederGroup7()
        {
            // As group 5 with CB and CT swapped: CT at y 200 and CB at y 240. The isolators and
            // connector are the same as in group 5.
            PointF[] ptFdr = new PointF[] { new PointF(40, 180), new PointF(40, 300) };
            PointF ptFdrImg = new PointF(30, 280);
            PointF ptFdrName = new PointF(30, 300);
            PointF ptCb = new PointF(30, 240);
            PointF[] ptCbLine = new PointF[] { new PointF(40, 240), new PointF(40, 260) };
            PointF ptCbName = new PointF(50, 240);
            PointF ptCt = new PointF(30, 200);
            PointF[] ptCtLine = new PointF[] { new PointF(40, 200), new PointF(40, 220) };
            PointF ptCtName = new PointF(50, 200);

            PointF[] ptIsoConnector = new PointF[] { new PointF(10, 120), new PointF(10, 180), new PointF(70, 180), new PointF(70, 140) };
            //Double isolator
            PointF ptIso1Swt = new PointF(0, 100);
            PointF[] ptIso1Line = new PointF[] { new PointF(10, 0), new PointF(10, 100) };
            PointF ptIso1Name = new PointF(20, 100);

            PointF ptIso2Swt = new PointF(60, 120);
            PointF[] ptIso2Line = new PointF[] { new PointF(70, 60), new PointF(70, 120) };
            PointF ptIso2Name = new PointF(80, 120);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[6];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITH_DOUBLE_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITH_DOUBLE_ISOLATOR, teFdrType.NORMAL, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, ptIsoConnector, ptIso1Swt, ptIso1Line, ptIso1Name, ptIso2Swt, ptIso2Line, ptIso2Name);
            return gnFdrGrp;
        }

        private Group CreateFeederGroup8()
        {
            // As group 6 with CB and CT swapped: CT at y 200 and CB at y 240. The isolators and
            // connector are the same as in group 6.
            PointF[] ptFdr = new PointF[] { new PointF(40, 180), new PointF(40, 300) };
            PointF ptFdrImg = new PointF(30, 280);
            PointF ptFdrName = new PointF(30, 300);
            PointF ptCb = new PointF(30, 240);
            PointF[] ptCbLine = new PointF[] { new PointF(40, 240), new PointF(40, 260) };
            PointF ptCbName = new PointF(50, 240);
            PointF ptCt = new PointF(30, 200);
            PointF[] ptCtLine = new PointF[] { new PointF(40, 200), new PointF(40, 220) };
            PointF ptCtName = new PointF(50, 200);

            PointF[] ptIsoConnector = new PointF[] { new PointF(10, 140), new PointF(10, 180), new PointF(70, 180), new PointF(70, 120) };
            //Double isolator
            PointF ptIso1Swt = new PointF(60, 100);
            PointF[] ptIso1Line = new PointF[] { new PointF(70, 0), new PointF(70, 100) };
            PointF ptIso1Name = new PointF(80, 100);

            PointF ptIso2Swt = new PointF(0, 120);
            PointF[] ptIso2Line = new PointF[] { new PointF(10, 60), new PointF(10, 120) };
            PointF ptIso2Name = new PointF(20, 120);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[7];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITH_DOUBLE_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITH_DOUBLE_ISOLATOR, teFdrType.NORMAL, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, ptIsoConnector, ptIso1Swt, ptIso1Line, ptIso1Name, ptIso2Swt, ptIso2Line, ptIso2Name);
            return gnFdrGrp;
        }

        //Normal inverted

        //no iso
        private Group CreateFeederGroup9()
        {
            // Inverted layout without an isolator. The feeder line is given from y 180 up to y 60.
            // The feeder image sits at the top at y 60, with the caption above it at y 40, and
            // below come CT at y 100 and CB at y 140. teFdrType.INVERTED makes
            // CreateFeederImageNode use the inverted feeder bitmap.
            PointF[] ptFdr = new PointF[] { new PointF(10, 180), new PointF(10, Y_OFFSET) };
            PointF ptFdrImg = new PointF(0, Y_OFFSET);
            PointF ptFdrName = PT_FDR_NAME_1;
            PointF ptCb = new PointF(0, 140);
            PointF[] ptCbLine = new PointF[] { new PointF(10, 140), new PointF(10, 160) };
            PointF ptCbName = new PointF(20, 140);
            PointF ptCt = new PointF(0, 100);
            PointF[] ptCtLine = new PointF[] { new PointF(10, 100), new PointF(10, 120) };
            PointF ptCtName = new PointF(20, 100);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[8];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITHOUT_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITHOUT_ISOLATOR, teFdrType.INVERTED, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY);
            return gnFdrGrp;
        }

        private Group CreateFeederGroup10()
        {
            // As group 9 with CB and CT swapped: CB at y 100 and CT at y 140.
            PointF[] ptFdr = new PointF[] { new PointF(10, 180), new PointF(10, Y_OFFSET) };
            PointF ptFdrImg = new PointF(0, Y_OFFSET);
            PointF ptFdrName = PT_FDR_NAME_1;

            PointF ptCb = new PointF(0, 100);
            PointF[] ptCbLine = new PointF[] { new PointF(10, 100), new PointF(10, 120) };
            PointF ptCbName = new PointF(20, 100);

            PointF ptCt = new PointF(0, 140);
            PointF[] ptCtLine = new PointF[] { new PointF(10, 140), new PointF(10, 160) };
            PointF ptCtName = new PointF(20, 140);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[9];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITHOUT_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITHOUT_ISOLATOR, teFdrType.INVERTED, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY);
            return gnFdrGrp;
        }

        
        //Single isolator
        private Group CreateFeederGroup11()
        {
            // Inverted single isolator. The upper part matches group 9, and the isolator switch
            // hangs below the spine's lower end at y 180.
            PointF[] ptFdr = new PointF[] { new PointF(10, 180), new PointF(10, Y_OFFSET) };
            PointF ptFdrImg = new PointF(0, Y_OFFSET);
            PointF ptFdrName = PT_FDR_NAME_1;
            PointF ptCb = new PointF(0, 140);
            PointF[] ptCbLine = new PointF[] { new PointF(10, 140), new PointF(10, 160) };
            PointF ptCbName = new PointF(20, 140);
            PointF ptCt = new PointF(0, 100);
            PointF[] ptCtLine = new PointF[] { new PointF(10, 100), new 
                PointF(10, 120) };
            PointF ptCtName = new PointF(20, 100);

            // The isolator line is given bottom-up, from y 240 to y 200, so it ends at the bottom
            // of the 20-high switch placed at y 180.
            PointF ptIso1Swt = new PointF(0, 180);
            PointF[] ptIso1Line = new PointF[] { new PointF(10, 240), new PointF(10, 200) };
            PointF ptIso1Name = new PointF(20, 180);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[10];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITHOUT_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITH_SINGLE_ISOLATOR, teFdrType.INVERTED, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, TB_CONSTS.PT_LIST_DUMMY, ptIso1Swt, ptIso1Line, ptIso1Name, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY);
            return gnFdrGrp;
        }

        private Group CreateFeederGroup12()
        {
            // As group 11 with CB and CT swapped: CB at y 100 and CT at y 140, with the same
            // isolator below.
            PointF[] ptFdr = new PointF[] { new PointF(10, 180), new PointF(10, Y_OFFSET) };
            PointF ptFdrImg = new PointF(0, Y_OFFSET);
            PointF ptFdrName = PT_FDR_NAME_1;
            PointF ptCb = new PointF(0, 100);
            PointF[] ptCbLine = new PointF[] { new PointF(10, 100), new PointF(10, 120) };
            PointF ptCbName = new PointF(20, 100);
            PointF ptCt = new PointF(0, 140);
            PointF[] ptCtLine = new PointF[] { new PointF(10, 140), new PointF(10, 160) };
            PointF ptCtName = new PointF(20, 140);
            
            PointF ptIso1Swt = new PointF(0, 180);
            PointF[] ptIso1Line = new PointF[] { new PointF(10, 240), new PointF(10, 200) };
            PointF ptIso1Name = new PointF(20, 180);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[11];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITHOUT_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITH_SINGLE_ISOLATOR, teFdrType.INVERTED, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, TB_CONSTS.PT_LIST_DUMMY, ptIso1Swt, ptIso1Line, ptIso1Name, TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY);
            return gnFdrGrp;
        }
        
        //Double Isolator
        private Group CreateFeederGroup13()
        {
            // Inverted double-isolator layout. The spine runs at x 40 from y 180 up to 60, the
            // image is at (30, 60) and the caption is at PT_FDR_NAME_2. Below them come CT at y
            // 100 and CB at y 140.
            PointF[] ptFdr = new PointF[] { new PointF(40, 180), new PointF(40, Y_OFFSET) };
            PointF ptFdrImg = new PointF(30, Y_OFFSET);
            PointF ptFdrName = PT_FDR_NAME_2;
            PointF ptCb = new PointF(30, 140);
            PointF[] ptCbLine = new PointF[] { new PointF(40, 140), new PointF(40, 160) };
            PointF ptCbName = new PointF(50, 140);
            PointF ptCt = new PointF(30, 100);
            PointF[] ptCtLine = new PointF[] { new PointF(40, 100), new PointF(40, 120) };
            PointF ptCtName = new PointF(50, 100);

            // The connector runs upward from the top of the left switch (10, 240) to y 180, across
            // to x 70, and down to the top of the right switch (70, 220). The lower end of the
            // spine at y 180 meets its horizontal segment.
            PointF[] ptIsoConnector = new PointF[] { new PointF(10, 240), new PointF(10, 180), new PointF(70, 180), new PointF(70, 220) };
            //Double isolator
            PointF ptIso1Swt = new PointF(60, 220);
            // The first isolator is on the right at y 220, with its line drawn from y 300 up to
            // the switch bottom at 240. The second, on the left, sits 20 lower at y 240, with its
            // line running from y 360 up to its bottom at 260.
            PointF[] ptIso1Line = new PointF[] { new PointF(70, 300), new PointF(70, 240) };
            PointF ptIso1Name = new PointF(80, 220);

            PointF ptIso2Swt = new PointF(0, 240);
            PointF[] ptIso2Line = new PointF[] { new PointF(10, 360), new PointF(10, 260) };
            PointF ptIso2Name = new PointF(20, 240);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[12];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITH_DOUBLE_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITH_DOUBLE_ISOLATOR, teFdrType.INVERTED, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, ptIsoConnector, ptIso1Swt, ptIso1Line, ptIso1Name, ptIso2Swt, ptIso2Line, ptIso2Name);
            return gnFdrGrp;
        }

        private Group CreateFeederGroup14()
        {
            // As group 13, but the isolators trade sides: the first is on the left at y 220 and
            // the second on the right at y 240, and the connector runs from (10, 220) to (70,
            // 240).
            PointF[] ptFdr = new PointF[] { new PointF(40, 180), new PointF(40, Y_OFFSET) };
            PointF ptFdrImg = new PointF(30, Y_OFFSET);
            PointF ptFdrName = PT_FDR_NAME_2;
            PointF ptCb = new PointF(30, 140);
            PointF[] ptCbLine = new PointF[] { new PointF(40, 140), new PointF(40, 160) };
            PointF ptCbName = new PointF(50, 140);
            PointF ptCt = new PointF(30, 100);
            PointF[] ptCtLine = new PointF[] { new PointF(40, 100), new PointF(40, 120) };
            PointF ptCtName = new PointF(50, 100);

            PointF[] ptIsoConnector = new PointF[] { new PointF(10, 220), new PointF(10, 180), new PointF(70, 180), new PointF(70, 240) };
            //Double isolator
            PointF ptIso1Swt = new PointF(0, 220);
            PointF[] ptIso1Line = new PointF[] { new PointF(10, 300), new PointF(10, 240) };
            PointF ptIso1Name = new PointF(20, 220);

            PointF ptIso2Swt = new PointF(60, 240);
            PointF[] ptIso2Line = new PointF[] { new PointF(70, 360), new PointF(70, 260) };
            PointF ptIso2Name = new PointF(80, 240);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[13];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITH_DOUBLE_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITH_DOUBLE_ISOLATOR, teFdrType.INVERTED, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, ptIsoConnector, ptIso1Swt, ptIso1Line, ptIso1Name, ptIso2Swt, ptIso2Line, ptIso2Name);
            return gnFdrGrp;
        }

        private Group CreateFeederGroup15()
        {
            // As group 13 with CB and CT swapped: CB at y 100 and CT at y 140. The isolators and
            // connector are the same as in group 13.
            PointF[] ptFdr = new PointF[] { new PointF(40, 180), new PointF(40, Y_OFFSET) };
            PointF ptFdrImg = new PointF(30, Y_OFFSET);
            PointF ptFdrName = PT_FDR_NAME_2;
            PointF ptCb = new PointF(30, 100);
            PointF[] ptCbLine = new PointF[] { new PointF(40, 100), new PointF(40, 120) };
            PointF ptCbName = new PointF(50, 100);
            PointF ptCt = new PointF(30, 140);
            PointF[] ptCtLine = new PointF[] { new PointF(40, 140), new PointF(40, 160) };
            PointF ptCtName = new PointF(50, 140);

            PointF[] ptIsoConnector = new PointF[] { new PointF(10, 240), new PointF(10, 180), new PointF(70, 180), new PointF(70, 220) };
            //Double isolator
            PointF ptIso1Swt = new PointF(60, 220);
            PointF[] ptIso1Line = new PointF[] { new PointF(70, 300), new PointF(70, 240) };
            PointF ptIso1Name = new PointF(80, 220);

            PointF ptIso2Swt = new PointF(0, 240);
            PointF[] ptIso2Line = new PointF[] { new PointF(10, 360), new PointF(10, 260) };
            PointF ptIso2Name = new PointF(20, 240);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[14];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITH_DOUBLE_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITH_DOUBLE_ISOLATOR, teFdrType.INVERTED, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, ptIsoConnector, ptIso1Swt, ptIso1Line, ptIso1Name, ptIso2Swt, ptIso2Line, ptIso2Name);
            return gnFdrGrp;
        }

        private Group CreateFeederGroup16()
        {
            // As group 14 with CB and CT swapped: CB at y 100 and CT at y 140. The isolators and
            // connector are the same as in group 14.
            PointF[] ptFdr = new PointF[] { new PointF(40, 180), new PointF(40, Y_OFFSET) };
            PointF ptFdrImg = new PointF(30, Y_OFFSET);
            PointF ptFdrName = PT_FDR_NAME_2;
            PointF ptCb = new PointF(30, 100);
            PointF[] ptCbLine = new PointF[] { new PointF(40, 100), new PointF(40, 120) };
            PointF ptCbName = new PointF(50, 100);
            PointF ptCt = new PointF(30, 140);
            PointF[] ptCtLine = new PointF[] { new PointF(40, 140), new PointF(40, 160) };
            PointF ptCtName = new PointF(50, 140);

            PointF[] ptIsoConnector = new PointF[] { new PointF(10, 220), new PointF(10, 180), new PointF(70, 180), new PointF(70, 240) };
            //Double isolator
            PointF ptIso1Swt = new PointF(0, 220);
            PointF[] ptIso1Line = new PointF[] { new PointF(10, 300), new PointF(10, 240) };
            PointF ptIso1Name = new PointF(20, 220);

            PointF ptIso2Swt = new PointF(60, 240);
            PointF[] ptIso2Line = new PointF[] { new PointF(70, 360), new PointF(70, 260) };
            PointF ptIso2Name = new PointF(80, 240);

            Group gnFdrGrp = new Group();
            gnFdrGrp.Name = global::MelbeZo.Globals.PREFIX.FDR_GRP_TYPE_NAMES[15];
            gnFdrGrp.AppendChild(CreateBorder(SIZE_FDR_GRP_WITH_DOUBLE_ISO));
            CreateFeederGroup(gnFdrGrp, teFdrGrpType.FDR_GRP_WITH_DOUBLE_ISOLATOR, teFdrType.INVERTED, ptFdr, ptFdrImg, ptFdrName, ptCb, ptCbLine, ptCbName, ptCt, ptCtLine, ptCtName, ptIsoConnector, ptIso1Swt, ptIso1Line, ptIso1Name, ptIso2Swt, ptIso2Line, ptIso2Name);
            return gnFdrGrp;
        }


        #region Create Basic Node
        /// <summary>
        /// Method to create feeder group border
        /// </summary>
        /// <param name="size">Size of border</param>
        /// <returns>Border node</returns>
        private Rectangle CreateBorder(SizeF size)
        {
            // Rectangle from the group origin at the given size. Fill, fore colour and outline are
            // all transparent, so it covers the symbol's area without showing. Builders append it
            // first, making it child 0.
            Rectangle nBorder = new Rectangle(0, 0, size.Width, size.Height);
            nBorder.Name = "Border";
            nBorder.FillStyle.Color = Color.Transparent;
            nBorder.FillStyle.ForeColor = Color.Transparent;
            nBorder.LineStyle.LineColor = Color.Transparent;
            return nBorder;
        }

        /// <summary>
        /// Method to create feeder node
        /// </summary>
        /// <param name="ptStart">Start point of feeder</param>
        /// <param name="ptEnd">End point of feeder</param>
        /// <returns>Feeder node</returns>
        private Line CreateFeederNode(PointF ptStart, PointF ptEnd)
        {
            // A 2-wide line between the two given points. The inverted layouts pass the lower
            // point first.
            Line nFdr = new Line(ptStart, ptEnd);
            nFdr.Name = "Feeder";
            nFdr.LineStyle.LineWidth = 2.0f;
            return nFdr;
        }

        /// <summary>
        /// Method to create feeder image node
        /// </summary>
        /// <param name="ptLoc">Location of feeder image</param>
        /// <param name="eFdrType">Type of feeder</param>
        /// <returns>Feeder image node</returns>
        private Rectangle CreateFeederImageNode(PointF ptLoc, teFdrType eFdrType)
        {
            // Fixed 20 by 20 box filled with a bitmap texture. The Clamp wrap mode stops the
            // texture from tiling across the box.
            Rectangle nFdrImg = new Rectangle(ptLoc.X, ptLoc.Y, 20f, 20f);
            nFdrImg.Name = "FeederImage";
            nFdrImg.FillStyle.Type = FillStyleType.Texture;
            nFdrImg.FillStyle.TextureWrapMode = System.Drawing.Drawing2D.WrapMode.Clamp;
            // NORMAL selects TB_FEEDER, and every other feeder type, INVERTED included, selects
            // TB_INVERTED_FEEDER.
            if (eFdrType == teFdrType.NORMAL)
                nFdrImg.FillStyle.Texture = global::MelbeZo.Globals.BMP.TB_FEEDER;
            else
                nFdrImg.FillStyle.Texture = global::MelbeZo.Globals.BMP.TB_INVERTED_FEEDER;

            nFdrImg.LineStyle.LineColor = Color.Transparent;
            nFdrImg.FillStyle.Color = Color.Transparent;
            return nFdrImg;
        }

        /// <summary>
        /// Method to create feeder info node
        /// </summary>
        /// <param name="ptLoc">Location of name node</param>
        /// <returns>Feeder name node</returns>
        private TextNode CreateFeederNameNode(PointF ptLoc)
        {
            // Caption box at ptLoc, using the size from TB_CONSTS. Its text is read from
            // PREFIX.FEEDER_NODE_TEXT at creation time. The name FeederName is what
            // UpdateLocalizationForFdrGrp looks for when it refreshes that text later.
            RectangleF rtNameLoc = new RectangleF(ptLoc, TB_CONSTS.SIZE_FEEDER_NAME_NODE);

            TextNode nFdrName = new TextNode(global::MelbeZo.Globals.PREFIX.FEEDER_NODE_TEXT, rtNameLoc);
            nFdrName.Name = "FeederName";
            nFdrName.LineStyle.LineColor = Color.Transparent;
            nFdrName.VerticalAlignment = StringAlignment.Center;
            nFdrName.FontStyle.Bold = true;
            nFdrName.FontStyle.Family = "Arial";
            nFdrName.FontStyle.Size = 7;
            return nFdrName;
        }

        /// <summary>
        /// Method to create CB node
        /// </summary>
        /// <param name="ptLoc">Location of CB node</param>
        /// <returns>CB node</returns>
        private Rectangle CreateCbNode(PointF ptLoc)
        {
            // CB symbol: a 20 by 20 rectangle with a 2-wide outline and transparent fill. The
            // builders place it on the spine so the CB line runs along its height, for example (0,
            // 20) with the line from y 20 to 40 in group 1.
            Rectangle nCb = new Rectangle(ptLoc.X, ptLoc.Y, 20f, 20f);
            nCb.Name = "CB.";
            nCb.FillStyle.Color = Color.Transparent;
            nCb.FillStyle.ForeColor = Color.Transparent;
            nCb.LineStyle.LineWidth = 2.0f;
            return nCb;
        }

        /// <summary>
        /// Method to create CB line node
        /// </summary>
        /// <param name="ptStart">Start point of CB line</param>
        /// <param name="ptEnd">End point of CB line</param>
        /// <returns>CB line node</returns>
        private Line CreateCbLineNode(PointF ptStart, PointF ptEnd)
        {
            Line nCbLine = new Line(ptStart, ptEnd);
            nCbLine.Name = "CBLine";
            nCbLine.LineStyle.LineWidth = 2.0f;
            return nCbLine;
        }

        /// <summary>
        /// Method to create CB name node
        /// </summary>
        /// <param name="ptLoc">Location of CB name node</param>
        /// <returns>CB name node</returns>
        private TextNode CreateCbNameNode(PointF ptLoc)
        {
            // Same caption pattern as the feeder name, keyed by CBName and filled from
            // CB_NODE_TEXT.
            RectangleF rtNameLoc = new RectangleF(ptLoc, TB_CONSTS.SIZE_CB_NAME_NODE);
            TextNode nCbName = new TextNode(global::MelbeZo.Globals.PREFIX.CB_NODE_TEXT, rtNameLoc);
            nCbName.Name = "CBName";
            nCbName.LineStyle.LineColor = Color.Transparent;
            nCbName.VerticalAlignment = StringAlignment.Center;
            nCbName.FontStyle.Bold = true;
            nCbName.FontStyle.Family = "Arial";
            nCbName.FontStyle.Size = 7;
            return nCbName;
        }

        /// <summary>
        /// Method to create CT node
        /// </summary>
        /// <param name="ptLoc">Location of CT node</param>
        /// <returns>CT node</returns>
        private Ellipse CreateCtNode(PointF ptLoc)
        {
            // CT symbol: a 19 by 19 circle with a black outline, transparent inside. It is placed
            // at the same offsets the 20-wide CB box uses, so the CT line runs down through it.
            Ellipse nCt = new Ellipse(ptLoc.X, ptLoc.Y, 19f, 19f);
            nCt.Name = "CT.";
            nCt.FillStyle.ForeColor = Color.Transparent;
            nCt.FillStyle.Color = Color.Transparent;
            nCt.LineStyle.LineColor = Color.Black;
            nCt.LineStyle.LineWidth = 2.0f;
            return nCt;
        }

        /// <summary>
        /// Method to create CT line node
        /// </summary>
        /// <param name="ptStart">Start point of CT line</param>
        /// <param name="ptEnd">End point of CT line</param>
        /// <returns>CT line node</returns>
        private Line CreateCtLineNode(PointF ptStart, PointF ptEnd)
        {
            Line nCtLine = new Line(ptStart, ptEnd);
            nCtLine.Name = "CTLine";
            nCtLine.LineStyle.LineWidth = 2.0f;
            return nCtLine;
        }

        /// <summary>
        /// Method to create CT name node
        /// </summary>
        /// <param name="ptLoc">Location of CT name node</param>
        /// <returns>CT name node</returns>
        private TextNode CreateCtNameNode(PointF ptLoc)
        {
            // Keyed by CTName and filled from CT_NODE_TEXT, with the same 7-point bold Arial as
            // the other captions.
            RectangleF rtNameLoc = new RectangleF(ptLoc, TB_CONSTS.SIZE_CT_NAME_NODE);

            TextNode nCtName = new TextNode(global::MelbeZo.Globals.PREFIX.CT_NODE_TEXT, rtNameLoc);
            nCtName.Name = "CTName";
            nCtName.LineStyle.LineColor = Color.Transparent;
            nCtName.VerticalAlignment = StringAlignment.Center;
            nCtName.FontStyle.Bold = true;
            nCtName.FontStyle.Family = "Arial";
            nCtName.FontStyle.Size = 7;
            return nCtName;
        }

        /// <summary>
        /// Method to create isolator connector node
        /// </summary>
        /// <param name="ptLoc">Location of isolator connector node</param>
        /// <returns>Isolator connector node</returns>
        private PolylineNode CreateIsoConnectorNode(PointF[] ptLoc)
        {
            // Polyline through every point in ptLoc, in the given order. The double-isolator
            // builders pass four points that form the U or upside-down U joining the two branches.
            PolylineNode nIsoConnector = new PolylineNode(ptLoc);
            nIsoConnector.Name = "QConnector";
            nIsoConnector.LineStyle.LineWidth = 2.0f;
            return nIsoConnector;
        }

        /// <summary>
        /// Method to create isolator switch
        /// </summary>
        /// <param name="ptLoc">Location of isolator switch</param>
        /// <param name="strIsoName">Isolator name (First/Second)</param>
        /// <returns>Isolator switch node</returns>
        private Rectangle CreateIsoSwtNode(PointF ptLoc, string strIsoName)
        {
            // Every isolator switch starts with the FG_Q_OPEN bitmap. strIsoName, QZ1Switch or
            // QZ2Switch, is what tells the two switches apart in a double-isolator group.
            Rectangle nIsoSwt = new Rectangle(ptLoc.X, ptLoc.Y, 20f, 20f);
            nIsoSwt.Name = strIsoName;
            nIsoSwt.FillStyle.Type = FillStyleType.Texture;
            nIsoSwt.FillStyle.TextureWrapMode = System.Drawing.Drawing2D.WrapMode.Clamp;
            nIsoSwt.FillStyle.Texture = global::MelbeZo.Globals.BMP.FG_Q_OPEN;
            nIsoSwt.LineStyle.LineColor = Color.Transparent;
            return nIsoSwt;
        }

        /// <summary>
        /// Method to create isolator line node
        /// </summary>
        /// <param name="ptStart">Start point of isolator line</param>
        /// <param name="ptEnd">End point of isolator line</param>
        /// <param name="strIsoLineName">Isolator line name (First/Second)</param>
        /// <returns>Isolator line node</returns>
        private Line CreateIsoLineNode(PointF ptStart, PointF ptEnd, string strIsoLineName)
        {
            // The name given here, QZ1Line or QZ2Line, is the only thing that tells the two
            // isolator lines apart.
            Line nIsoLine = new Line(ptStart, ptEnd);
            nIsoLine.LineStyle.LineWidth = 2.0f;
            nIsoLine.Name = strIsoLineName;
            return nIsoLine;
        }

        /// <summary>
        /// Method to create isolator name node
        /// </summary>
        /// <param name="ptLoc">Location of isolator name node</param>
        /// <param name="strIsoName">Isolator name node's name (First/Second)</param>
        /// <returns>Isolator name node</returns>
        private TextNode CreateIsoNameNode(PointF ptLoc, string strIsoName)
        {
            // The caption box is raised 5 above ptLoc, so the first isolator name of group 3 at
            // (20, 40) becomes a box starting at (20, 35). Its name must begin with QZ1Name or
            // QZ2Name for relabelling to find it.
            RectangleF rtNameLoc = new RectangleF(new PointF(ptLoc.X, ptLoc.Y - 5), TB_CONSTS.SIZE_ISOLATOR_NAME_NODE);

            TextNode nIsoName = new TextNode(global::MelbeZo.Globals.PREFIX.ISOLATOR_NODE_TEXT, rtNameLoc);
            nIsoName.Name = strIsoName;
            nIsoName.LineStyle.LineColor = Color.Transparent;
            nIsoName.VerticalAlignment = StringAlignment.Center;
            nIsoName.FontStyle.Bold = true;
            nIsoName.FontStyle.Family = "Arial";
            nIsoName.FontStyle.Size = 7;
            return nIsoName;
        }
        #endregion

        /// <summary>
        /// Method to change language in feeder group
        /// </summary>
        public void ChangeLanguage()
        {
            // The fixed bound of 16 matches gFdrGrpList. Before CreateFeederGroupToolBox runs,
            // every slot is null, each call returns at once, and nothing changes.
            for (int i = 0; i < 16; i++)
                UpdateLocalizationForFdrGrp(gFdrGrpList[i]);
        }

        /// <summary>
        /// Method to update localized value to feeder group
        /// </summary>
        /// <param name="gnFdrGrp">Reference of feeder group needs to be updated</param>
        private void UpdateLocalizationForFdrGrp(Group gnFdrGrp)
        {
            // Skips a null slot or an empty group instead of walking it.
            if (gnFdrGrp == null || gnFdrGrp.ChildCount == 0)
                return;
            // Only direct children are scanned. That covers these groups, because
            // CreateFeederGroup and the builders append every node straight onto the group.
            for(int i=0; i<gnFdrGrp.ChildCount; i++)
            {
                Node node = gnFdrGrp.GetChild(i);
                // Only text nodes carry captions, so the border, shapes, lines and connector are
                // skipped.
                if (node is TextNode)
                {
                    TextNode tnNode = node as TextNode;
                    // Each prefix test is separate rather than else-if. None of the five names is
                    // a prefix of another, so at most one test matches a node. The text is read
                    // again from PREFIX, so it reflects whatever those fields hold at the time of
                    // the call.
                    if (tnNode.Name.StartsWith("FeederName"))
                        tnNode.Text = global::MelbeZo.Globals.PREFIX.FEEDER_NODE_TEXT;
                    if (tnNode.Name.StartsWith("CBName"))
                        tnNode.Text = global::MelbeZo.Globals.PREFIX.CB_NODE_TEXT;
                    if (tnNode.Name.StartsWith("CTName"))
                        tnNode.Text = global::MelbeZo.Globals.PREFIX.CT_NODE_TEXT;
                    // Both isolator captions take the same ISOLATOR_NODE_TEXT, as they did when
                    // they were created.
                    if (tnNode.Name.StartsWith("QZ1Name"))
                        tnNode.Text = global::MelbeZo.Globals.PREFIX.ISOLATOR_NODE_TEXT;
                    if (tnNode.Name.StartsWith("QZ2Name"))
                        tnNode.Text = global::MelbeZo.Globals.PREFIX.ISOLATOR_NODE_TEXT;
                }
            }
        }
    }
}
