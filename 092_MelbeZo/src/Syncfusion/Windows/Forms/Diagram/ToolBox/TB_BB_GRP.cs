using System.Drawing;
using System.Drawing.Drawing2D;
using System;
using MelbeZo;

namespace Syncfusion.Windows.Forms.Diagram.ToolBox
{
    /// <summary>
    /// class is used to create the busbar group shape
    /// </summary>
    /// <remarks></remarks>
    public class TB_BB_GRP
    {
        /// <summary>
        /// Each of the six group types looks up its entry in this config by its type index, and
        /// that entry decides which of CB, CT1, CT2, ISO1 and ISO2 are drawn.
        /// </summary>
        private global::MelbeZo.Globals.classBbGrpCfg gBbGrpCfg = new global::MelbeZo.Globals.classBbGrpCfg();
        private SizeF SIZE_BB_GRP_WITH_SINGLE_ISOLATOR = new SizeF(60, 120);
        private SizeF SIZE_BB_GRP_WITH_DOUBLE_ISOLATOR = new SizeF(180, 120);
        private SizeF SIZE_BB_GRP_WITH_DOUBLE_ISOLATOR_AND_DOUBLE_CT = new SizeF(240, 120);
        /// <summary>
        /// One slot per palette shape, filled by CreateBusbarGrpToolBox in type order and read back
        /// by ChangeLanguage. Slots stay null until the palette is built, so the null check in
        /// UpdateLocalizationForBbGrpTB must stay.
        /// </summary>
        private Group[] gBbGrpList = new Group[MAX_NO_OF_BB_GRP_TYPES];
        private const int BB_GRP_1_IDX = 0;
        private const int BB_GRP_2_IDX = 1;
        private const int BB_GRP_3_IDX = 2;
        private const int BB_GRP_4_IDX = 3;
        private const int BB_GRP_5_IDX = 4;
        private const int BB_GRP_6_IDX = 5;
        private const int MAX_NO_OF_BB_GRP_TYPES = 6;

        /// <summary>
        /// Every symbol's top edge sits at this Y. The 20-high symbols span 50..70, labels start at
        /// 70 and the tie group label at 95, all inside the 120-high border.
        /// </summary>
        private const int Y_OFFSET = 50;

        /// <summary>
        /// Slot i must match BB_GRP_(i+1)_IDX, because each builder names its shape from
        /// BB_GRP_TYPE_NAMES at that index. Reordering these calls would mismatch the names and the
        /// language refresh. Calling this twice would append a second set of shapes and overwrite
        /// the stored references.
        /// </summary>
        public void CreateBusbarGrpToolBox(SymbolPalette spBbGrp)
        {
            int i = 0;

            gBbGrpList[i] = CreateBusbarGroup1();
            spBbGrp.AppendChild(gBbGrpList[i++]);

            gBbGrpList[i] = CreateBusbarGroup2();
            spBbGrp.AppendChild(gBbGrpList[i++]);

            gBbGrpList[i] = CreateBusbarGroup3();
            spBbGrp.AppendChild(gBbGrpList[i++]);

            gBbGrpList[i] = CreateBusbarGroup4();
            spBbGrp.AppendChild(gBbGrpList[i++]);

            gBbGrpList[i] = CreateBusbarGroup5();
            spBbGrp.AppendChild(gBbGrpList[i++]);

            gBbGrpList[i] = CreateBusbarGroup6();
            spBbGrp.AppendChild(gBbGrpList[i++]);
        }

        /// <summary>
        /// Type 1 has one isolator. ISO1 line 0..20, switch 20..40 and connector 40..60 fill the
        /// 60-wide border.
        /// </summary>
        private Group CreateBusbarGroup1()
        {
            //When ISO1 is present
            PointF[] ptIsoConnect = { new PointF(60, 10 + Y_OFFSET), new PointF(40, 10 + Y_OFFSET) };
            PointF ptIso1Swt = new PointF(20, Y_OFFSET);
            PointF[] ptIso1Line = { new PointF(0, 10 + Y_OFFSET), new PointF(20, 10 + Y_OFFSET) };
            PointF ptIso1Name = new PointF(5, 20 + Y_OFFSET);
            PointF ptTieGrpName = new PointF(0, 45 + Y_OFFSET);


            // The palette entry is known by this name, taken from the type-name table at this
            // group's index.
            Group gnBbGrp = new Group();
            gnBbGrp.Name = global::MelbeZo.Globals.PREFIX.BB_GRP_TYPE_NAMES[BB_GRP_1_IDX];

            // The transparent border is appended first. It fixes the group footprint at a set
            // size, whichever parts the config turns on.
            gnBbGrp.AppendChild(CreateBorder(SIZE_BB_GRP_WITH_SINGLE_ISOLATOR));
            //CB, CTs and ISO2 not applicable
            CreateBusbarGroup(gnBbGrp, BB_GRP_1_IDX, ptIsoConnect,
                TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY, //if CB is not applicable, the points here are not applicable.
                TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY, //if CT1 is not applicable, the points here are not applicable.
                TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY, //if CT2 is not applicable, the points here are not applicable.
                ptIso1Swt, ptIso1Line, ptIso1Name,
                TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY, //if ISO2 is not applicable, the points here are not applicable.
                ptTieGrpName);
            return gnBbGrp;
        }


        /// <summary>
        /// Type 2 has a CB only. The connector runs 0..60 across the border, and the CB box 20..40
        /// sits on it.
        /// </summary>
        private Group CreateBusbarGroup2()
        {
            //When CB is present
            PointF[] ptIsoConnect = { new PointF(0, 10 + Y_OFFSET), new PointF(60, 10 + Y_OFFSET) };
            PointF ptCb = new PointF(20, Y_OFFSET);
            PointF[] ptCbLine = { new PointF(20, 10 + Y_OFFSET), new PointF(40, 10 + Y_OFFSET) };
            PointF ptCbName = new PointF(5, 20 + Y_OFFSET);
            PointF ptTieGrpName = new PointF(0, 45 + Y_OFFSET);


            Group gnBbGrp = new Group();
            gnBbGrp.Name = global::MelbeZo.Globals.PREFIX.BB_GRP_TYPE_NAMES[BB_GRP_2_IDX];

            gnBbGrp.AppendChild(CreateBorder(SIZE_BB_GRP_WITH_SINGLE_ISOLATOR));
            //Isolator not applicable
            CreateBusbarGroup(gnBbGrp, 1, ptIsoConnect,
                                ptCb, ptCbLine, ptCbName,
                                TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY,//if CT1 is not applicable, the points here are not applicable.
                                TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY,//if CT2 is not applicable, the points here are not applicable.
                                TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY,//if ISO1 is not applicable, the points here are not applicable.
                                TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY,//if ISO2 is not applicable, the points here are not applicable.
                                ptTieGrpName);
            return gnBbGrp;
        }


        /// <summary>
        /// Type 3 has a CB and two isolators in a 180-wide border. ISO1 line 0..40 and switch
        /// 40..60, connector 60..120 with the CB box at 80..100 over it, ISO2 switch 120..140 and
        /// line 140..180.
        /// </summary>
        private Group CreateBusbarGroup3()
        {
            //When CB and 2 isolators are there

            PointF[] ptIsoConnect = { new PointF(60, 10 + Y_OFFSET), new PointF(120, 10 + Y_OFFSET) };
            PointF ptCb = new PointF(80, Y_OFFSET);
            PointF[] ptCbLine = { new PointF(80, 10 + Y_OFFSET), new PointF(100, 10 + Y_OFFSET) };
            PointF ptCbName = new PointF(67, 20 + Y_OFFSET);
            PointF ptIso1Swt = new PointF(40, Y_OFFSET);
            PointF[] ptIso1Line = { new PointF(0, 10 + Y_OFFSET), new PointF(40, 10 + Y_OFFSET) };
            PointF ptIso1Name = new PointF(19, 20 + Y_OFFSET);
            PointF ptIso2Swt = new PointF(120, Y_OFFSET);
            PointF[] ptIso2Line = { new PointF(180, 10 + Y_OFFSET), new PointF(140, 10 + Y_OFFSET) };
            PointF ptIso2Name = new PointF(114, 20 + Y_OFFSET);
            PointF ptTieGrpName = new PointF(60, 45 + Y_OFFSET);


            Group gnBbGrp = new Group();
            gnBbGrp.Name = global::MelbeZo.Globals.PREFIX.BB_GRP_TYPE_NAMES[BB_GRP_3_IDX];

            gnBbGrp.AppendChild(CreateBorder(SIZE_BB_GRP_WITH_DOUBLE_ISOLATOR));
            //CT not applicable
            CreateBusbarGroup(gnBbGrp, 2, ptIsoConnect,
                                ptCb, ptCbLine, ptCbName,
                                TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY,//if CT1 is not applicable, the points here are not applicable.
                                TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY,//if CT2 is not applicable, the points here are not applicable.
                                ptIso1Swt, ptIso1Line, ptIso1Name,
                                ptIso2Swt, ptIso2Line, ptIso2Name,
                                ptTieGrpName);
            return gnBbGrp;
        }


        /// <summary>
        /// Type 4 puts CT1 (60..80) before the CB (100..120), both on the 40..140 connector between
        /// the two isolator switches. The border is 180 wide, the same as type 3.
        /// </summary>
        private Group CreateBusbarGroup4()
        {
            //When CT1, CB and 2 isolators are there

            PointF[] ptCt1Line = { new PointF(60, 10 + Y_OFFSET), new PointF(80, 10 + Y_OFFSET) };
            PointF ptCt1 = new PointF(60, Y_OFFSET);
            PointF ptCt1Name = new PointF(45, 20 + Y_OFFSET);

            PointF ptIso1Swt = new PointF(20, Y_OFFSET);
            PointF[] ptIso1Line = { new PointF(0, 10 + Y_OFFSET), new PointF(20, 10 + Y_OFFSET) };
            PointF ptIso1Name = new PointF(1, 20 + Y_OFFSET);

            PointF ptIso2Swt = new PointF(140, Y_OFFSET);
            PointF[] ptIso2Line = { new PointF(180, 10 + Y_OFFSET), new PointF(160, 10 + Y_OFFSET) };
            PointF ptIso2Name = new PointF(132, 20 + Y_OFFSET);

            PointF[] ptIsoConnect = { new PointF(40, 10 + Y_OFFSET), new PointF(140, 10 + Y_OFFSET) };
            PointF[] ptCbLine = { new PointF(100, 10 + Y_OFFSET), new PointF(120, 10 + Y_OFFSET) };
            PointF ptCb = new PointF(100, Y_OFFSET);
            PointF ptCbName = new PointF(88, 20 + Y_OFFSET);

            PointF ptTieGrpName = new PointF(60, 45 + Y_OFFSET);


            Group gnBbGrp = new Group();
            gnBbGrp.Name = global::MelbeZo.Globals.PREFIX.BB_GRP_TYPE_NAMES[BB_GRP_4_IDX];

            gnBbGrp.AppendChild(CreateBorder(SIZE_BB_GRP_WITH_DOUBLE_ISOLATOR));
            //CT2 not applicable
            CreateBusbarGroup(gnBbGrp, 3, ptIsoConnect,
                                ptCb, ptCbLine, ptCbName,
                                ptCt1, ptCt1Line, ptCt1Name,
                                TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY,//if CT2 is not applicable, the points here are not applicable.
                                ptIso1Swt, ptIso1Line, ptIso1Name,
                                ptIso2Swt, ptIso2Line, ptIso2Name,
                                ptTieGrpName);
            return gnBbGrp;
        }

        /// <summary>
        /// Type 5 uses the same frame as type 4 but swaps the places: CB at 60..80, then CT1 at
        /// 100..120.
        /// </summary>
        private Group CreateBusbarGroup5()
        {
            //When CB, CT1 and 2 isolators are there

            PointF[] ptCbLine = { new PointF(60, 10 + Y_OFFSET), new PointF(80, 10 + Y_OFFSET) };
            PointF ptCb = new PointF(60, Y_OFFSET);
            PointF ptCbName = new PointF(45, 20 + Y_OFFSET);

            PointF[] ptCt1Line = { new PointF(100, 10 + Y_OFFSET), new PointF(120, 10 + Y_OFFSET) };
            PointF ptCt1 = new PointF(100, Y_OFFSET);
            PointF ptCt1Name = new PointF(88, 20 + Y_OFFSET);

            PointF ptIso1Swt = new PointF(20, Y_OFFSET);
            PointF[] ptIso1Line = { new PointF(0, 10 + Y_OFFSET), new PointF(20, 10 + Y_OFFSET) };
            PointF ptIso1Name = new PointF(1, 20 + Y_OFFSET);

            PointF ptIso2Swt = new PointF(140, Y_OFFSET);
            PointF[] ptIso2Line = { new PointF(180, 10 + Y_OFFSET), new PointF(160, 10 + Y_OFFSET) };
            PointF ptIso2Name = new PointF(132, 20 + Y_OFFSET);

            PointF[] ptIsoConnect = { new PointF(40, 10 + Y_OFFSET), new PointF(140, 10 + Y_OFFSET) };

            PointF ptTieGrpName = new PointF(60, 45 + Y_OFFSET);


            Group gnBbGrp = new Group();
            gnBbGrp.Name = global::MelbeZo.Globals.PREFIX.BB_GRP_TYPE_NAMES[BB_GRP_5_IDX];

            gnBbGrp.AppendChild(CreateBorder(SIZE_BB_GRP_WITH_DOUBLE_ISOLATOR));
            //CT2 not applicable
            CreateBusbarGroup(gnBbGrp, 4, ptIsoConnect,
                                ptCb, ptCbLine, ptCbName,
                                ptCt1, ptCt1Line, ptCt1Name,
                                TB_CONSTS.PT_DUMMY, TB_CONSTS.PT_LIST_DUMMY, TB_CONSTS.PT_DUMMY,//if CT2 is not applicable, the points here are not applicable.
                                ptIso1Swt, ptIso1Line, ptIso1Name,
                                ptIso2Swt, ptIso2Line, ptIso2Name,
                                ptTieGrpName);
            return gnBbGrp;
        }
        /// <summary>
        /// Type 6 has both CTs, so it needs the 240-wide border. ISO1 line 0..30 and switch 30..50,
        /// connector 50..190 carrying CT1 70..90, CB 110..130 and CT2 150..170, then ISO2 switch
        /// 190..210 and line 210..240.
        /// </summary>
        private Group CreateBusbarGroup6()
        {
            //When CT1, CT2, CB and 2 isolators are there

            PointF[] ptCt1Line = { new PointF(70, 10 + Y_OFFSET), new PointF(90, 10 + Y_OFFSET) };
            PointF ptCt1 = new PointF(70, Y_OFFSET);
            PointF ptCt1Name = new PointF(54, 20 + Y_OFFSET);

            PointF[] ptCt2Line = { new PointF(150, 10 + Y_OFFSET), new PointF(170, 10 + Y_OFFSET) };
            PointF ptCt2 = new PointF(150, Y_OFFSET);
            PointF ptCt2Name = new PointF(140, 20 + Y_OFFSET);

            PointF ptIso1Swt = new PointF(30, Y_OFFSET);
            PointF[] ptIso1Line = { new PointF(0, 10 + Y_OFFSET), new PointF(30, 10 + Y_OFFSET) };
            PointF ptIso1Name = new PointF(10, 20 + Y_OFFSET);

            PointF ptIso2Swt = new PointF(190, Y_OFFSET);
            PointF[] ptIso2Line = { new PointF(240, 10 + Y_OFFSET), new PointF(210, 10 + Y_OFFSET) };
            PointF ptIso2Name = new PointF(182, 20 + Y_OFFSET);

            PointF[] ptIsoConnect = { new PointF(50, 10 + Y_OFFSET), new PointF(190, 10 + Y_OFFSET) };
            PointF[] ptCbLine = { new PointF(110, 10 + Y_OFFSET), new PointF(130, 10 + Y_OFFSET) };
            PointF ptCb = new PointF(110, Y_OFFSET);
            PointF ptCbName = new PointF(96, 20 + Y_OFFSET);

            PointF ptTieGrpName = new PointF(90, 45 + Y_OFFSET);


            Group gnBbGrp = new Group();
            gnBbGrp.Name = global::MelbeZo.Globals.PREFIX.BB_GRP_TYPE_NAMES[BB_GRP_6_IDX];

            gnBbGrp.AppendChild(CreateBorder(SIZE_BB_GRP_WITH_DOUBLE_ISOLATOR_AND_DOUBLE_CT));
            // The literal 5 equals BB_GRP_6_IDX.
            CreateBusbarGroup(gnBbGrp, 5, ptIsoConnect,
                                ptCb, ptCbLine, ptCbName, ptCt1, ptCt1Line, ptCt1Name,
                                ptCt2, ptCt2Line, ptCt2Name, ptIso1Swt,
                                ptIso1Line, ptIso1Name, ptIso2Swt,
                                ptIso2Line, ptIso2Name, ptTieGrpName);
            return gnBbGrp;
        }



        /// <summary>
        /// Each part's point set is only read when the config flag for that part is set at
        /// i32BbGrpTypeIndex. The dummy points passed for a part are then never used. The flags and
        /// the supplied points must agree: a part flagged present reads [0] and [1] of its line
        /// array.
        /// </summary>
        private void CreateBusbarGroup(Group gnBbGrp, int i32BbGrpTypeIndex,
                                            PointF[] ptIsoConnect, //common to all
                                            PointF ptCb, PointF[] ptCbLine, PointF ptCbName, //depends on CB is present or not
                                            PointF ptCt1, PointF[] ptCt1Line, PointF ptCt1Name, //depends on CT1 is present or not
                                            PointF ptCt2, PointF[] ptCt2Line, PointF ptCt2Name, //depends on CT2 is present or not
                                            PointF ptIso1Swt, PointF[] ptIso1Line, PointF ptIso1Name, //depends on ISO1 is present or not
                                            PointF ptIso2Swt, PointF[] ptIso2Line, PointF ptIso2Name, //depends on ISO2 is present or not
                                            PointF ptTieGrpName //common
                                            )
        {
            //All are common
            gnBbGrp.AppendChild(CreateIsoConnectorNode(ptIsoConnect[0], ptIsoConnect[1]));

            //if CB is there
            if (gBbGrpCfg.stBbGrpCompList[i32BbGrpTypeIndex].boCbPresent)
            {
                // The CB box, its line and its label are added as a trio. The label name "CBName"
                // is what the language refresh looks for.
                gnBbGrp.AppendChild(CreateCbNode(ptCb));
                gnBbGrp.AppendChild(CreateCbLineNode(ptCbLine[0], ptCbLine[1]));
                gnBbGrp.AppendChild(CreateCbNameNode(ptCbName));
            }

            //if CT1 is there
            if (gBbGrpCfg.stBbGrpCompList[i32BbGrpTypeIndex].boCt1Present)
            {
                // The child names differ only by the CT1/CT2 prefix. UpdateLocalizationForBbGrpTB
                // matches on these "CTnName" prefixes, so renaming them stops the label refresh.
                gnBbGrp.AppendChild(CreateCtNode(ptCt1, "CT1."));
                gnBbGrp.AppendChild(CreateCtLineNode(ptCt1Line[0], ptCt1Line[1], "CT1Line"));
                gnBbGrp.AppendChild(CreateCtNameNode(ptCt1Name, "CT1Name"));
            }
            //if CT2 is there
            if (gBbGrpCfg.stBbGrpCompList[i32BbGrpTypeIndex].boCt2Present)
            {
                gnBbGrp.AppendChild(CreateCtNode(ptCt2, "CT2."));
                gnBbGrp.AppendChild(CreateCtLineNode(ptCt2Line[0], ptCt2Line[1], "CT2Line"));
                gnBbGrp.AppendChild(CreateCtNameNode(ptCt2Name, "CT2Name"));
            }

            //if ISO1 is there
            if (gBbGrpCfg.stBbGrpCompList[i32BbGrpTypeIndex].boIso1Present)
            {
                // The "QZ1Name" and "QZ2Name" names are matched by prefix in
                // UpdateLocalizationForBbGrpTB.
                gnBbGrp.AppendChild(CreateIsoSwtNode(ptIso1Swt, "QZ1Switch"));
                gnBbGrp.AppendChild(CreateIsoLineNode(ptIso1Line[0], ptIso1Line[1], "QZ1Line"));
                gnBbGrp.AppendChild(CreateIsoNameNode(ptIso1Name, "QZ1Name"));
            }
            //if ISO2 is there
            if (gBbGrpCfg.stBbGrpCompList[i32BbGrpTypeIndex].boIso2Present)
            {
                gnBbGrp.AppendChild(CreateIsoSwtNode(ptIso2Swt, "QZ2Switch"));
                gnBbGrp.AppendChild(CreateIsoLineNode(ptIso2Line[0], ptIso2Line[1], "QZ2Line"));
                gnBbGrp.AppendChild(CreateIsoNameNode(ptIso2Name, "QZ2Name"));
            }
            //Tie Group Name
            gnBbGrp.AppendChild(CreateTieGrpNameNode(ptTieGrpName));

            //Set the common properties for the busbar group
            gnBbGrp.EditStyle.AllowChangeHeight = false;
            // Width and height are both locked, so the shape keeps the footprint its border sets.
            gnBbGrp.EditStyle.AllowChangeWidth = false;
            gnBbGrp.EditStyle.AllowRotate = false;
            gnBbGrp.EditStyle.HidePinPoint = true;
            gnBbGrp.EditStyle.HideRotationHandle = true;
            // With no central port and a connection limit of 0, nothing can connect to the group
            // as a whole.
            gnBbGrp.EnableCentralPort = false;
            gnBbGrp.CentralPort.ConnectionsLimit = 0;
            // Users cannot ungroup the shape, so the child names the language refresh depends on
            // stay inside it.
            gnBbGrp.CanUngroup = false;

            //Set the child properties for the group.
            for (int i = 0; i < gnBbGrp.ChildCount; i++)
            {
                // This loop runs after every child has been appended. Any child added later would
                // stay movable and selectable.
                Node node = gnBbGrp.GetChild(i);
                node.EditStyle.AllowChangeHeight = false;
                node.EditStyle.AllowChangeWidth = false;
                node.EditStyle.AllowMoveX = false;
                node.EditStyle.AllowMoveY = false;

                node.EditStyle.AllowRotate = false;
                node.EditStyle.AllowSelect = false;
                node.EditStyle.AllowDelete = false;
                node.EnableCentralPort = false;
                node.CentralPort.ConnectionsLimit = 0;

                node.EditStyle.HidePinPoint = true;
                node.EditStyle.HideRotationHandle = true;

                if (node is TextNode)
                {
                    // Text labels are also disabled for editing, so operators cannot overwrite the
                    // localized text.
                    node.EditStyle.Enabled = false;
                }
            }
        }


        private Rectangle CreateBorder(SizeF size)
        {
            // The height of 120 covers the symbols at Y_OFFSET and the tie group label below them.
            Rectangle rect = new Rectangle(0, 0, size.Width, size.Height);
            rect.Name = "Border";

            // The border is fully transparent. It is only there to give the group a fixed
            // footprint and is never seen.
            rect.FillStyle.Color = Color.Transparent;
            rect.FillStyle.ForeColor = Color.Transparent;
            rect.LineStyle.LineColor = Color.Transparent;
            return rect;
        }

        /// <summary>
        /// function is used to create the rectangle node representing the CB
        /// </summary>
        /// <param name="ptLoc">the location of the node</param>
        /// <returns></returns>
        /// <remarks></remarks>
        private Rectangle CreateCbNode(PointF ptLoc)
        {
            // The CB is a 20x20 outlined box with a transparent fill, so the CB line drawn through
            // it shows.
            Rectangle rect = new Rectangle(ptLoc.X, ptLoc.Y, 20, 20);
            rect.Name = "CB.";

            rect.FillStyle.Color = Color.Transparent;
            rect.FillStyle.ForeColor = Color.Transparent;
            rect.LineStyle.LineWidth = 2;


            return rect;
        }

        /// <summary>
        /// function is used to create the CB line node
        /// </summary>
        /// <param name="ptStart">the start point of the line node</param>
        /// <param name="ptEnd">the end point of the line node</param>
        /// <returns></returns>
        /// <remarks></remarks>
        private Line CreateCbLineNode(PointF ptStart, PointF ptEnd)
        {
            Line line = new Line(ptStart, ptEnd);
            line.Name = "CBLine";
            line.LineStyle.LineWidth = 2;

            return line;
        }
        /// <summary>
        /// function is used to create the CB name text node
        /// </summary>
        /// <param name="ptLoc">the location of the node</param>
        /// <returns></returns>
        /// <remarks></remarks>
        private TextNode CreateCbNameNode(PointF ptLoc)
        {
            RectangleF bounds = new RectangleF(ptLoc, TB_CONSTS.SIZE_CB_NAME_NODE);
            // The text is read from global::MelbeZo.Globals.PREFIX when the node is built, and ChangeLanguage sets
            // it again later.
            TextNode text = new TextNode(global::MelbeZo.Globals.PREFIX.CB_NODE_TEXT, bounds);
            text.Name = "CBName";
            text.LineStyle.LineColor = Color.Transparent;
            text.VerticalAlignment = StringAlignment.Center;
            text.HorizontalAlignment = StringAlignment.Center;
            text.FontStyle.Bold = true;
            text.FontStyle.Family = "Arial";
            text.FontStyle.Size = 7;

            return text;
        }

        /// <summary>
        /// function is used to create the CT1 ellipse node
        /// </summary>
        /// <param name="ptLoc">the location of the node</param>
        /// <param name="strCtName">the name to be set to the node</param>
        /// <returns></returns>
        /// <remarks></remarks>
        private Ellipse CreateCtNode(PointF ptLoc, string strCtName)
        {
            // The ellipse is 19x19, one less than the 20-wide CT line under it.
            Ellipse ellipse = new Ellipse(ptLoc.X, ptLoc.Y, 19, 19);
            ellipse.Name = strCtName;

            ellipse.FillStyle.ForeColor = Color.Transparent;
            ellipse.FillStyle.Color = Color.Transparent;
            ellipse.LineStyle.LineColor = Color.Black;
            ellipse.LineStyle.LineWidth = 2;
            return ellipse;
        }
        /// <summary>
        /// function is used to create the CT line node
        /// </summary>
        /// <param name="ptStart">the start point of the line</param>
        /// <param name="ptEnd">the end point of the line</param>
        /// <returns></returns>
        /// <remarks></remarks>
        private Line CreateCtLineNode(PointF ptStart, PointF ptEnd, string strCtLine)
        {
            Line line = new Line(ptStart, ptEnd);
            line.Name = strCtLine;
            line.LineStyle.LineWidth = 2;

            return line;
        }

        /// <summary>
        /// function is used to create the CT name text node
        /// </summary>
        /// <param name="ptLoc">the location of the node</param>
        /// <returns></returns>
        /// <remarks></remarks>
        private TextNode CreateCtNameNode(PointF ptLoc, string strCtName)
        {
            RectangleF bounds = new RectangleF(ptLoc, TB_CONSTS.SIZE_CT_NAME_NODE);
            TextNode text = new TextNode(global::MelbeZo.Globals.PREFIX.CT_NODE_TEXT, bounds);
            text.Name = strCtName;
            text.LineStyle.LineColor = Color.Transparent;
            text.VerticalAlignment = StringAlignment.Center;
            text.HorizontalAlignment = StringAlignment.Center;
            text.FontStyle.Bold = true;
            text.FontStyle.Family = "Arial";
            text.FontStyle.Size = 7;

            return text;
        }

        /// <summary>
        /// function is used to create the isolator rectangle node set to image
        /// </summary>
        /// <param name="ptLoc">the location of the node</param>
        /// <param name="strIsoName">the name to be set to the node</param>
        /// <returns></returns>
        /// <remarks></remarks>
        private Rectangle CreateIsoSwtNode(PointF ptLoc, string strIsoName)
        {
            Rectangle rect = new Rectangle(ptLoc.X, ptLoc.Y, 20, 20);
            rect.Name = strIsoName;
            // The switch is drawn from the open-isolator bitmap. The Clamp wrap draws the image
            // once inside the 20x20 box instead of tiling it.
            rect.FillStyle.Type = FillStyleType.Image;
            rect.FillStyle.TextureWrapMode = WrapMode.Clamp;
            rect.FillStyle.Texture = global::MelbeZo.Globals.BMP.BG_Q_OPEN;
            rect.LineStyle.LineColor = System.Drawing.Color.Transparent;
            return rect;
        }
        /// <summary>
        /// function is used to create the line node representing the isolator
        /// </summary>
        /// <param name="ptStart">the start point of the line node</param>
        /// <param name="ptEnd">the end point of the line node</param>
        /// <param name="strIsoName">the name of the node</param>
        /// <returns></returns>
        /// <remarks></remarks>
        private Line CreateIsoLineNode(PointF ptStart, PointF ptEnd, string strIsoName)
        {
            // Each isolator line runs from the outer border edge to its switch. For ISO2 the
            // points are given outer end first.
            Line line = new Line(ptStart, ptEnd);
            line.LineStyle.LineWidth = 2;
            line.Name = strIsoName;
            return line;
        }
        /// <summary>
        /// function is used to create the line node connecting the isolators and the circuit breaker
        /// </summary>
        /// <param name="ptStart">the start point of the line node</param>
        /// <param name="ptEnd">the end point of the line node</param>
        /// <returns></returns>
        /// <remarks></remarks>
        private Line CreateIsoConnectorNode(PointF ptStart, PointF ptEnd)
        {
            // The connector is always drawn, whatever the config flags say. Other symbols sit on
            // top of it.
            Line line = new Line(ptStart, ptEnd);
            line.LineStyle.LineWidth = 2;
            line.Name = "QConnector";
            return line;
        }

        /// <summary>
        /// function is used to create the isolator name text node
        /// </summary>
        /// <param name="ptLoc">the location of the node</param>
        /// <param name="strIsoName">the name to be set to the node</param>
        /// <returns></returns>
        /// <remarks></remarks>
        private TextNode CreateIsoNameNode(PointF ptLoc, string strIsoName)
        {
            RectangleF bounds = new RectangleF(ptLoc, TB_CONSTS.SIZE_ISOLATOR_NAME_NODE);
            TextNode text = new TextNode(global::MelbeZo.Globals.PREFIX.ISOLATOR_NODE_TEXT, bounds);
            text.Name = strIsoName;
            text.LineStyle.LineColor = Color.Transparent;
            text.VerticalAlignment = StringAlignment.Near;
            text.HorizontalAlignment = StringAlignment.Center;
            text.FontStyle.Bold = true;
            text.FontStyle.Family = "Arial";
            text.FontStyle.Size = 7;
            return text;
        }
        /// <summary>
        /// function is used to create the text node representing the tie group identifier
        /// </summary>
        /// <param name="ptLoc"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        private TextNode CreateTieGrpNameNode(PointF ptLoc)
        {
            RectangleF bounds = new RectangleF(ptLoc, TB_CONSTS.SIZE_TIE_GRP_NAME_NODE);
            // The label starts empty, and the language refresh does not touch it.
            TextNode text = new TextNode("", bounds);
            text.Name = "TieGrpName";
            text.LineStyle.LineColor = Color.Transparent;
            text.VerticalAlignment = StringAlignment.Center;
            text.HorizontalAlignment = StringAlignment.Center;
            text.FontStyle.Bold = true;
            text.FontStyle.Family = "Arial";
            text.FontStyle.Size = 7;
            return text;
        }


        /// <summary>
        /// Every slot is visited, and unbuilt slots are skipped by the null check. The refresh only
        /// reaches the palette shapes stored in gBbGrpList.
        /// </summary>
        public void ChangeLanguage()
        {
            for (int i = 0; i < MAX_NO_OF_BB_GRP_TYPES; i++)
                UpdateLocalizationForBbGrpTB(gBbGrpList[i]);
        }

        private void UpdateLocalizationForBbGrpTB(Group gnBbGrp)
        {

            // A null slot means CreateBusbarGrpToolBox has not run yet.
            if (gnBbGrp == null || gnBbGrp.ChildCount == 0)
            {
                return;
            }

            for (int i = 0; i < gnBbGrp.ChildCount; i++)
            {
                Node node = gnBbGrp.GetChild(i);
                if (node is TextNode)
                {
                    // Labels are matched by name prefix, not by position. Only the isolator, CB
                    // and CT labels are refreshed; "TieGrpName" keeps its text.
                    TextNode tn = (TextNode)node as TextNode;
                    if (tn.Name.StartsWith("QZ1Name")) tn.Text = global::MelbeZo.Globals.PREFIX.ISOLATOR_NODE_TEXT;
                    if (tn.Name.StartsWith("QZ2Name")) tn.Text = global::MelbeZo.Globals.PREFIX.ISOLATOR_NODE_TEXT;
                    if (tn.Name.StartsWith("CBName")) tn.Text = global::MelbeZo.Globals.PREFIX.CB_NODE_TEXT;
                    if (tn.Name.StartsWith("CT1Name")) tn.Text = global::MelbeZo.Globals.PREFIX.CT_NODE_TEXT;
                    if (tn.Name.StartsWith("CT2Name")) tn.Text = global::MelbeZo.Globals.PREFIX.CT_NODE_TEXT;
                }
            }
        }


    }

}
