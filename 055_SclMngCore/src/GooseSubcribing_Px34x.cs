/*
 * Generates a GOOSE-input logical node for a device and adds it to a given LDevice. LoadOrBuild is
 * the entry point. Load returns false, so the first call runs Build, which creates one VI_Px34x
 * per input, numbered from 1 up to a count chosen by the IED's configVersion prefix, each with a
 * DDB ordinal from GetVI_DDB. FormatLN then fills the xmlLn template with Private blocks, Ind and
 * InRef DOIs and ExtRef inputs built from that list, and AddLN parses the text and attaches the
 * LN. LstVI is the shared state: it stays null until Build fills it, and every Format method reads
 * it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class  GooseSubcribing_Px34x
    {
        /// <summary>
        /// Default LN location used by a new Param, and the fixed values that FormatLN always
        /// passes to FormatFpn whatever Param is given.
        /// </summary>
        private static readonly string LNGooseSubprefix = "Gos";
        private static readonly string LNGooseSublnClass = "GGIO";
        private static readonly int LNGooseSubinst = 1;
        private static readonly string LDGooseSub = "System";


        /// <summary>
        /// Location of the generated LN. A new instance starts with the defaults above, and each
        /// setter stores its argument without checks and returns true.
        /// </summary>
        public class Param
        {
            private string _LDeviceInst;
            private string _LNprefix;
            private string _LNclass;
            private int _LNinst;

            public bool IsValid { get; set; } = true;

            public Param()
            {
                IsValid = true;
                _LDeviceInst = LDGooseSub;
                _LNprefix = LNGooseSubprefix;
                _LNclass = LNGooseSublnClass;
                _LNinst = LNGooseSubinst;
            }

            public string LDeviceInst { get { return _LDeviceInst; } }

            public bool SetLDeviceInst(string lDeviceInst)
            {
                _LDeviceInst = lDeviceInst;
                return true;
            }

            public string LNprefix { get { return _LNprefix; } }
            public bool SetLNprefix(string lNprefix)
            {
                _LNprefix = lNprefix;
                return true;
            }

            public string LNclass { get { return _LNclass; } }
            public bool SetLNclass(string lNclass)
            {
                _LNclass = lNclass;
                return true;
            }

            public int LNinst { get { return _LNinst; } }
            public bool SetLNinst(int lNinst)
            {
                _LNinst = lNinst;
                return true;
            }
        }


        private IED_Px34x Ied_Px34x;
        IED Ied;
        /// <summary>
        /// Null until Build fills it. LoadOrBuild treats null as not yet built, and the Format
        /// methods must run only after it is filled.
        /// </summary>
        List<VI_Px34x> LstVI;


        /// <summary>
        /// Caches the IED so that GetMaxVI and GetVI_DDB can read its configVersion.
        /// </summary>
        public GooseSubcribing_Px34x(IED_Px34x ied)
        {
            Ied_Px34x = ied;
            Ied = Ied_Px34x.GetIed();
            LstVI = null;
        }


        private void AddLN(LDevice ld, string lnxml)
        {
            // The text is a whole LDevice element, so its Root is the wrapper and the LN list is
            // read from its children. Parsing throws on malformed text, and First throws if no LN
            // is found.
            var lns = LN.LoadAndCreateList(XDocument.Parse(lnxml).Root, ld);
            // Only the first LN's element is added to the real LDevice; the wrapper is discarded.
            ld.AddLN(lns.First().GetXElement());
        }


        /// <summary>
        /// Appends one Private element of type VIP-name, with one line per VI in LstVI order and
        /// each value followed by a comma. With 64 inputs and the name Configured, it writes 64
        /// lines of "0," by default. A name that matches no branch yields an empty Private element.
        /// </summary>
        private void FormatPrivateVIP(string name, StringBuilder sb )
        {
            string l1 = "\t\t\t\t\t\t\t\t\t";
            sb.AppendLine(string.Format("<Private type=\"VIP-{0}\">", name));
            foreach (var vi in LstVI)
            {
                if (name.Equals("Configured"))
                {
                    // Booleans are written as 1 or 0.
                    sb.AppendLine(l1 + (vi.Configured ? "1" : "0") + ",");
                } else
                if (name.Equals("Name"))
                {
                    sb.AppendLine(l1 + vi.FormatName() + ",");
                }
                else
                if (name.Equals("MAC"))
                {
                    sb.AppendLine(l1 + vi.MAC + ",");
                }
                else
                if (name.Equals("AppID"))
                {
                    sb.AppendLine(l1 + vi.AppID.ToString() + ",");
                }
                else
                if (name.Equals("ConfRev"))
                {
                    sb.AppendLine(l1 + vi.ConfRev.ToString() + ",");
                }
                else
                if (name.Equals("DataIdx"))
                {
                    sb.AppendLine(l1 + vi.DataIdx.ToString() + ",");
                }
                else
                if (name.Equals("ElmntIdx"))
                {
                    sb.AppendLine(l1 + vi.ElmntIdx.ToString() + ",");
                }
                else
                if (name.Equals("DataTyp"))
                {
                    sb.AppendLine(l1 + vi.DataTyp.ToString() + ",");
                }
                else
                if (name.Equals("QtyIdxEnabled"))
                {
                    sb.AppendLine(l1 + (vi.QtyIdxEnabled ? "1" : "0") + ",");
                }
                else
                if (name.Equals("QtyIdx"))
                {
                    sb.AppendLine(l1 + vi.QtyIdx.ToString() + ",");
                }
                else
                if (name.Equals("QElmntIdx"))
                {
                    sb.AppendLine(l1 + vi.QElmntIdx.ToString() + ",");
                }
                else
                if (name.Equals("Exp"))
                {
                    // These four blocks read the shared Param rather than per-VI data, so every VI
                    // prints the same values when Build passes one Param to all of them.
                    sb.AppendLine(l1 + vi.PrivateField.EvalExpType.ToString() + ",");
                }
                else
                if (name.Equals("TargetVal"))
                {
                    sb.AppendLine(l1 + vi.PrivateField.EvalExpVal.ToString() + ",");
                }
                else
                if (name.Equals("QtyBit"))
                {
                    // Binary digits are written without padding: QualBits 5 gives 101, 0 gives 0,
                    // and a negative value gives all 32 bits.
                    string binVal = Convert.ToString(vi.PrivateField.QualBits, 2);
                    sb.AppendLine(l1 + binVal + ",");
                }
                else
                if (name.Equals("DefVal"))
                {
                    sb.AppendLine(l1 + vi.PrivateField.DefVal.ToString() + ",");
                }
            }
            sb.AppendLine(String.Format("\t\t\t\t\t\t</Private>"));
        }

        /// <summary>
        /// Writes the fifteen VIP blocks in this fixed order, which is the order they appear in the
        /// LN.
        /// </summary>
        private String FormatPrivateVIP()
        {
            var sb = new StringBuilder();
            FormatPrivateVIP("Configured", sb);
            FormatPrivateVIP("Name", sb);
            FormatPrivateVIP("MAC", sb);
            FormatPrivateVIP("AppID", sb);
            FormatPrivateVIP("ConfRev", sb);
            FormatPrivateVIP("DataIdx", sb);
            FormatPrivateVIP("ElmntIdx", sb);
            FormatPrivateVIP("DataTyp", sb);
            FormatPrivateVIP("QtyIdxEnabled", sb);
            FormatPrivateVIP("QtyIdx", sb);
            FormatPrivateVIP("QElmntIdx", sb);
            FormatPrivateVIP("Exp", sb);
            FormatPrivateVIP("TargetVal", sb);
            FormatPrivateVIP("QtyBit", sb);
            FormatPrivateVIP("DefVal", sb);
            return sb.ToString();
        }


        private String FormatDOIInd()
        {
            var tmp = new StringBuilder();
            // Sorts a copy, so LstVI keeps its numeric order for the VIP and ExtRef blocks.
            var l = new List<VI_Px34x>(LstVI);
            // Compares the decimal text of No, so with 128 inputs the order begins 1, 10, 100, 101
            // and puts 2 after 19. FormatDOIIndRef sorts the same way, so the Ind and InRef DOIs
            // line up.
            l.Sort((a,b) => a.No.ToString().CompareTo(b.No.ToString()));

            foreach (var vi in l)
            {
                tmp.Append(vi.FormatDOIInd());
            }
            return tmp.ToString();
        }

        private String FormatExtRef()
        {
            var tmp = new StringBuilder();
            // ExtRefs keep LstVI order, 1 to max, inside one Inputs element; with no inputs that
            // element is empty.
            tmp.AppendLine("<Inputs>");
            foreach (var vi in LstVI)
            {
                tmp.Append(vi.FormatExtRef());
            }
            tmp.AppendLine("</Inputs>");
            return tmp.ToString();
        }

        private String FormatDOIIndRef()
        {
            var tmp = new StringBuilder();

            var l = new List<VI_Px34x>(LstVI);
            l.Sort((a, b) => a.No.ToString().CompareTo(b.No.ToString()));

            foreach (var vi in l)
            {
                tmp.Append(vi.FormatDOIInRef());
            }
            return tmp.ToString();
        }

        /// <summary>
        /// Placeholders 0 to 2 take the LN location and 3 the VI count used in lnType (64 gives
        /// GGIO_IND_64_INREF). Placeholder 4 takes the FPN Private built from the class constants,
        /// 5 the VIP blocks, 6 and 7 the Ind and InRef DOIs, and 8 the Inputs.
        /// </summary>
        string FormatLN(LDevice ld, Param paramLNLocation)
        {
            return string.Format(xmlLn,
                paramLNLocation.LNprefix, paramLNLocation.LNclass, paramLNLocation.LNinst,
                LstVI.Count(),
                Fpn_Px34X.FormatFpn(LNGooseSubprefix, LNGooseSublnClass, LNGooseSubinst, LDGooseSub),
                FormatPrivateVIP(),
                FormatDOIInd(), FormatDOIIndRef(), FormatExtRef());
        }

        /// <summary>
        /// Returns false without reading anything, so LoadOrBuild always falls through to Build.
        /// </summary>
        bool Load(LDevice ld, Param paramLNLocation, VI_Px34x.Param paramVIDef)
        {
            return false;
        }

        /// <summary>
        /// Each VI gets its number, the DDB ordinal for that number and the same paramVIDef object,
        /// so later changes to that object reach every VI. If the configVersion matches no known
        /// prefix, max is 0 and the LN is built with no inputs and lnType GGIO_IND_0_INREF.
        /// </summary>
        bool Build(LDevice ld, Param paramLNLocation, VI_Px34x.Param paramVIDef)
        {
            int max = (int)GetMaxVI();

            LstVI = new List<VI_Px34x>(max);
            for (uint i = 1; i <= max; i++)
            {
                var vi = new VI_Px34x(i, GetVI_DDB(i), paramVIDef);
                LstVI.Add(vi);
            }

            // Formatting must follow the loop, because every block is generated from LstVI.
            string sviLn = FormatLN(ld, paramLNLocation);

            AddLN(ld, sviLn);
            return true;
        }

        /// <summary>
        /// Acts only while LstVI is null. After Build the list is set, so later calls return false
        /// and add no second LN.
        /// </summary>
        public bool LoadOrBuild(LDevice ld, Param paramLNLocation, VI_Px34x.Param paramVIDef)
        {
            bool ret = false;
            if (LstVI == null)
            {
                ret = Load(ld, paramLNLocation, paramVIDef);
                if (!ret)
                {
                    ret = Build(ld, paramLNLocation, paramVIDef);
                }
            }
            return ret;
        }


        /// <summary>
        /// The LDevice wrapper declares the SCL default namespace so that the parsed LN lands in
        /// it. The template holds no literal braces, so string.Format sees only placeholders 0 to
        /// 8.
        /// </summary>
        static string xmlLn = "\r\n         <LDevice xmlns=\"http://www.iec.ch/61850/2003/SCL\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">\r\n         <LN prefix=\"{0}\" lnClass=\"{1}\" inst=\"{2}\" lnType=\"GGIO_IND_{3}_INREF\" desc=\"GOOSE Input Singals for edition 2\">\r\n        {4}\r\n        <Private type=\"FennoZa-BindableType\">VI</Private>\r\n        {5}\r\n\t\t<DOI name=\"Beh\">\r\n            <DAI name=\"stVal\" valKind=\"RO\" desc=\"Determines the Behaviour of the Device based on the Test Mode DDB.\"/>\r\n\t\t</DOI>\r\n        <DOI name=\"Health\">\r\n            <DAI name=\"stVal\" valKind=\"RO\"><Val>Ok</Val></DAI>\r\n\t\t</DOI>\r\n        {6}\r\n        {7}\r\n         <DOI name=\"Mod\">\r\n\t\t\t\t<DAI name=\"ctlModel\" valKind=\"RO\">\r\n\t\t\t\t\t<Val>status-only</Val>\r\n\t\t\t\t</DAI>\r\n\t\t\t\t<DAI name=\"stVal\" valKind=\"RO\">\r\n\t\t\t\t\t<Val>on</Val>\r\n\t\t\t\t</DAI>\r\n\t\t</DOI>\r\n\t\t<DOI name=\"NamPlt\">\r\n            <DAI name=\"d\" valKind=\"RO\">\r\n\t\t\t    <Val>GOOSE Input Status</Val>\r\n\t\t    </DAI>\r\n\t\t\t<DAI name=\"swRev\" valKind=\"RO\" desc=\"[00 11] - Software Ref. 1\"/>\r\n\t\t\t<DAI name=\"vendor\" valKind=\"RO\">\r\n\t\t\t\t<Val>FennoZa</Val>\r\n\t\t\t</DAI>\r\n\t\t</DOI>\r\n        {8}\r\n        </LN>\r\n        </LDevice>";


        uint GetMaxVI()
        {
            return GetMaxVI(Ied);
        }
        /// <summary>
        /// Prefixes are tested in order, so P343vB3 matches before the wider P343vB. P343vB3 gives
        /// 64, other P343vB versions 128, P643vB 64, P145vB 128, and anything else 0.
        /// </summary>
        public static uint GetMaxVI(IED ied)
        { 
            uint ret = 0;

            if (ied.SclAconfigVersion.StartsWith("P643vB"))
            {
                ret = 64;
            }
            else
            if (ied.SclAconfigVersion.StartsWith("P343vB3"))
            {
                ret = 64;
            }
            else
            if (ied.SclAconfigVersion.StartsWith("P343vB"))
            {
                ret = 128;
            }
            else
            if (ied.SclAconfigVersion.StartsWith("P145vB"))
            {
                ret = 128;
            }
            return ret;
        }
        /// <summary>
        /// Maps a VI number to a DDB ordinal as a base plus an offset per prefix. Under P643vB
        /// input 1 gives 1856 and input 64 gives 1919; under P343vB4 input 65 gives 448 and input
        /// 128 gives 511; under P145vB input 65 gives 1407. Numbers beyond a prefix's range give 0,
        /// as do unlisted prefixes, including P343vB versions other than B3 and B4.
        /// </summary>
        uint GetVI_DDB(uint no)
        {
            uint ret = 0;

            if (Ied.SclAconfigVersion.StartsWith("P643vB"))
            {
                if (no <= 64)
                {
                    ret = 1856 + no - 1;
                }
            }
            else
            if (Ied.SclAconfigVersion.StartsWith("P343vB3"))
            {
                if (no <= 64)
                {
                    ret = 1408 + no - 1;
                }
            }
            else
            if (Ied.SclAconfigVersion.StartsWith("P343vB4"))
            {
                if (no <= 64)
                {
                    ret = 1408 + no - 1;
                }
                else
                if (no <= 128)
                {
                    ret = 448 + no - 1 - 64;
                }
            }
            else
            if (Ied.SclAconfigVersion.StartsWith("P145vB"))
            {
                if (no <= 64)
                {
                    ret = 832 + no - 1;
                }
                else
               if (no <= 128)
                {
                    ret = 1407 + no - 1 - 64;
                }
            }

            return ret;
        }

        String GetName(uint no)
        {
            // Number 5 gives Ind5.stVal, the same text that VI_Px34x.FormatName builds.
            return string.Format("Ind{0}.stVal", no);
        }
    }
}
