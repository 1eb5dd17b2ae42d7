namespace MelbeZo.Globals
{
    /// <summary>
    /// The parts of the sixteen feeder group symbols and where each part stands among the group's
    /// children: border (0), feeder image, feeder line, feeder name, the CB trio, the CT trio, then
    /// the isolator trios that are present (and the isolator connector after two isolators).
    /// Symbols 1-8 are normal feeders, 9-16 the inverted ones, each set as two without isolator, two
    /// with one and four with two isolators.
    /// </summary>
    public class classFdrGrpCfg
    {
        public struct tstFdrGrpComp
        {
            public bool boIsIso1Present;
            public bool boIsIso2Present;

            public tstFdrGrpComp(int i32NoOfIsolators)
            {
                boIsIso1Present = i32NoOfIsolators >= 1;
                boIsIso2Present = i32NoOfIsolators >= 2;
            }
        }

        public struct tstFdrGrpCompIndex
        {
            public byte bFeederNameIndex;
            public byte bCbIndex, bCbLineIndex, bCbNameIndex;
            public byte bCtIndex, bCtLineIndex, bCtNameIndex;
            public byte bIso1SwitchIndex, bIso1NameIndex;
            public byte bIso2SwitchIndex, bIso2NameIndex;
        }

        public tstFdrGrpComp[] stFdrGrpCompList =
        {
            new tstFdrGrpComp(0), new tstFdrGrpComp(0), new tstFdrGrpComp(1), new tstFdrGrpComp(1),
            new tstFdrGrpComp(2), new tstFdrGrpComp(2), new tstFdrGrpComp(2), new tstFdrGrpComp(2),
            new tstFdrGrpComp(0), new tstFdrGrpComp(0), new tstFdrGrpComp(1), new tstFdrGrpComp(1),
            new tstFdrGrpComp(2), new tstFdrGrpComp(2), new tstFdrGrpComp(2), new tstFdrGrpComp(2)
        };

        public tstFdrGrpCompIndex[] stFdrGrpCompIndexCfgTable;

        public classFdrGrpCfg()
        {
            stFdrGrpCompIndexCfgTable = new tstFdrGrpCompIndex[stFdrGrpCompList.Length];
            for (int i = 0; i < stFdrGrpCompList.Length; i++)
            {
                tstFdrGrpCompIndex st = new tstFdrGrpCompIndex();
                st.bFeederNameIndex = 3;
                st.bCbIndex = 4; st.bCbLineIndex = 5; st.bCbNameIndex = 6;
                st.bCtIndex = 7; st.bCtLineIndex = 8; st.bCtNameIndex = 9;
                if (stFdrGrpCompList[i].boIsIso1Present)
                {
                    st.bIso1SwitchIndex = 10; st.bIso1NameIndex = 12;
                }
                if (stFdrGrpCompList[i].boIsIso2Present)
                {
                    st.bIso2SwitchIndex = 13; st.bIso2NameIndex = 15;
                }
                stFdrGrpCompIndexCfgTable[i] = st;
            }
        }
    }
}
