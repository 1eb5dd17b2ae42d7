namespace MelbeZo.Globals
{
    /// <summary>
    /// The parts of the six tie (busbar group) symbols and where each part stands among the group's
    /// children. The toolbox appends the border (0) and the isolator connector (1), then the CB,
    /// CT1, CT2, ISO1 and ISO2 trios that are present, then the tie group name; the indexes follow
    /// from that order.
    /// </summary>
    public class classBbGrpCfg
    {
        public struct tstBbGrpComp
        {
            public bool boCbPresent;
            public bool boCt1Present;
            public bool boCt2Present;
            public bool boIso1Present;
            public bool boIso2Present;

            public tstBbGrpComp(bool boCb, bool boCt1, bool boCt2, bool boIso1, bool boIso2)
            {
                boCbPresent = boCb;
                boCt1Present = boCt1;
                boCt2Present = boCt2;
                boIso1Present = boIso1;
                boIso2Present = boIso2;
            }
        }

        public struct tstBbGrpCompIndex
        {
            public byte bCbIndex, bCbLineIndex, bCbNameIndex;
            public byte bCt1Index, bCt1LineIndex, bCt1NameIndex;
            public byte bCt2Index, bCt2LineIndex, bCt2NameIndex;
            public byte bIso1SwitchIndex, bIso1NameIndex;
            public byte bIso2SwitchIndex, bIso2NameIndex;
            public byte bTieGrpNameIndex;
        }

        public tstBbGrpComp[] stBbGrpCompList =
        {
            new tstBbGrpComp(false, false, false, true, false),
            new tstBbGrpComp(true, false, false, false, false),
            new tstBbGrpComp(true, false, false, true, true),
            new tstBbGrpComp(true, true, false, true, true),
            new tstBbGrpComp(true, true, false, true, true),
            new tstBbGrpComp(true, true, true, true, true)
        };

        public tstBbGrpCompIndex[] stBbGrpCompIndex;

        public classBbGrpCfg()
        {
            stBbGrpCompIndex = new tstBbGrpCompIndex[stBbGrpCompList.Length];
            for (int i = 0; i < stBbGrpCompList.Length; i++)
            {
                byte b = 2;
                tstBbGrpCompIndex st = new tstBbGrpCompIndex();
                if (stBbGrpCompList[i].boCbPresent)
                {
                    st.bCbIndex = b++; st.bCbLineIndex = b++; st.bCbNameIndex = b++;
                }
                if (stBbGrpCompList[i].boCt1Present)
                {
                    st.bCt1Index = b++; st.bCt1LineIndex = b++; st.bCt1NameIndex = b++;
                }
                if (stBbGrpCompList[i].boCt2Present)
                {
                    st.bCt2Index = b++; st.bCt2LineIndex = b++; st.bCt2NameIndex = b++;
                }
                if (stBbGrpCompList[i].boIso1Present)
                {
                    st.bIso1SwitchIndex = b++; b++; st.bIso1NameIndex = b++;
                }
                if (stBbGrpCompList[i].boIso2Present)
                {
                    st.bIso2SwitchIndex = b++; b++; st.bIso2NameIndex = b++;
                }
                st.bTieGrpNameIndex = b;
                stBbGrpCompIndex[i] = st;
            }
        }
    }
}
