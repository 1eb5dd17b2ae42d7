/*
 * Adds unbuffered and buffered report control blocks to LN0 of an IED's system logical device.
 * TrgOps and OptFields hold the trigger and optional-field flags, and they are built directly or
 * parsed from strings of '0' and '1'. BuildReportControl formats every requested block from XML
 * templates into one LN0 wrapper string. URCBs are lettered from A, then BRCBs are lettered from A
 * again, and all blocks share one bufTime and one flag set. AddReportControl parses that string
 * and inserts the blocks after the last DataSet of LN0, otherwise after its last Private,
 * otherwise at the start.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace SclMng.Core {
    public class ReportControl_Px34X {
        /// <summary>
        /// Immutable set of the five trigger flags. Because the constructor is private, instances
        /// come only from Build or TryParse.
        /// </summary>
        public class TrgOps {
            private bool _Dchg;
            private bool _Qchg;
            private bool _Dupd;
            private bool _Gi;
            private bool _Period;
            private TrgOps(bool dchg, bool qchg, bool dupd, bool period, bool gi) {
                _Dchg = dchg;
                _Qchg = qchg;
                _Dupd = dupd;
                _Period = period;
                _Gi = gi;
            }

            /// <summary>
            /// Argument order is dchg, qchg, dupd, period, gi. This is the order in which TryParse
            /// reads characters and the templates list the TrgOps attributes.
            /// </summary>
            public static TrgOps Build(bool dchg, bool qchg, bool dupd, bool period, bool gi) {
                return new TrgOps(dchg, qchg, dupd, period, gi);
            }

            /// <summary>
            /// Accepts only a string of exactly five characters, each '0' or '1', read left to
            /// right as dchg, qchg, dupd, period, gi. For example, "10011" sets dchg, period and gi
            /// to true. Null, empty, a wrong length or any other character returns false with
            /// trpOps left null.
            /// </summary>
            public static bool TryParse(string strTrgOps, out TrgOps trpOps) {
                bool bParsed = false;
                trpOps = null;
                if (!string.IsNullOrEmpty(strTrgOps) && strTrgOps.Length == 5) {
                    foreach (char c in strTrgOps) {
                        // Returns at the first bad character, before any TrgOps is built, so
                        // trpOps stays null.
                        if (c != '0' && c != '1') {
                            return bParsed;
                        }
                    }
                    char[] chars = strTrgOps.ToCharArray();
                    trpOps = TrgOps.Build(chars[0] == '1',
                        chars[1] == '1',
                        chars[2] == '1',
                        chars[3] == '1',
                        chars[4] == '1');
                    bParsed = true;
                }
                return bParsed;
            }

            public bool Dchg {
                get { return _Dchg; }
            }
            public bool Qchg {
                get { return _Qchg; }
            }
            public bool Dupd {
                get { return _Dupd; }
            }
            public bool Gi {
                get { return _Gi; }
            }
            public bool Period {
                get { return _Period; }
            }
        }

        /// <summary>
        /// Immutable set of eight optional-field flags, created only through Build or TryParse in
        /// the same way as TrgOps.
        /// </summary>
        public class OptFields {
            private bool _SeqNum;
            private bool _TimeStamp;
            private bool _DataSet;
            private bool _ReasonCode;
            private bool _DataRef;
            private bool _EntryID;
            private bool _ConfigRef;
            private bool _BufOvfl;
            private OptFields(bool seqNum, bool timeStamp, bool dataSet, bool reasonCode, bool dataRef, bool entryID, bool configRef, bool bufOvfl
                ) {
                _SeqNum = seqNum;
                _TimeStamp = timeStamp;
                _DataSet = dataSet;
                _ReasonCode = reasonCode;
                _DataRef = dataRef;
                _EntryID = entryID;
                _ConfigRef = configRef;
                _BufOvfl = bufOvfl;
            }

            public static OptFields Build(bool seqNum, bool timeStamp, bool dataSet, bool reasonCode, bool dataRef, bool entryID, bool configRef, bool bufOvfl
                ) {
                return new OptFields(seqNum, timeStamp, dataSet, reasonCode, dataRef, entryID, configRef, bufOvfl);
            }

            /// <summary>
            /// Same rules as TrgOps.TryParse but with exactly eight '0' or '1' characters, in the
            /// order seqNum, timeStamp, dataSet, reasonCode, dataRef, entryID, configRef, bufOvfl.
            /// For example, "11100010" sets seqNum, timeStamp, dataSet and configRef. The out
            /// parameter is null whenever false is returned.
            /// </summary>
            public static bool TryParse(string strOptFields, out OptFields trpOps) {
                bool bParsed = false;
                trpOps = null;
                if (!string.IsNullOrEmpty(strOptFields) && strOptFields.Length == 8) {
                    foreach (char c in strOptFields) {
                        if (c != '0' && c != '1') {
                            return bParsed;
                        }
                    }
                    char[] chars = strOptFields.ToCharArray();
                    trpOps = OptFields.Build(chars[0] == '1',
                        chars[1] == '1',
                        chars[2] == '1',
                        chars[3] == '1',
                        chars[4] == '1',
                        chars[5] == '1',
                        chars[6] == '1',
                        chars[7] == '1');
                    bParsed = true;
                }
                return bParsed;
            }

            public bool SeqNum {
                get { return _SeqNum; }
            }
            public bool TimeStamp {
                get { return _TimeStamp; }
            }
            public bool DataSet {
                get { return _DataSet; }
            }
            public bool ReasonCode {
                get { return _ReasonCode; }
            }
            public bool DataRef {
                get { return _DataRef; }
            }
            public bool EntryID {
                get { return _EntryID; }
            }
            public bool ConfigRef {
                get { return _ConfigRef; }
            }
            public bool BufOvfl {
                get { return _BufOvfl; }
            }
        }

        /// <summary>
        /// Unbuffered block template. {0} is the block letter and {1} is the IED name, which also
        /// prefixes rptID and names the reserved client. {2} is the access point name, {3} the
        /// logical device instance, {4} to {8} the TrgOps flags, {9} to {16} the OptFields flags
        /// and {17} bufTime. With letter B the block is urcbB, its rptID ends System/LLN0$RP$urcbB
        /// and the client desc reads URCBB01.
        /// </summary>
        private static string xmlUrcbReport = @"
        	<ReportControl name=""urcb{0}"" rptID=""{1}System/LLN0$RP$urcb{0}"" confRev=""0"" buffered=""false"" desc=""System Logical Device Report Control Block URCB{0}"" bufTime=""{17}"" indexed=""true"">
							<Private type=""oriName"">urcb{0}</Private>						
							<Private type=""oriRptID"">System/LLN0$RP$urcb{0}</Private>						
							<TrgOps dchg=""{4}"" qchg=""{5}"" dupd=""{6}"" period=""{7}"" gi=""{8}""/>							
							<OptFields seqNum=""{9}"" timeStamp=""{10}"" dataSet=""{11}"" reasonCode=""{12}"" dataRef=""{13}"" entryID=""{14}"" configRef=""{15}"" bufOvfl=""{16}""/>						
							<RptEnabled max=""4"">
								<Private type=""IP of Reserved Client"">0.0.0.0</Private>								
								<Private type=""IP-SUBNET of Reserved Client"">0.0.0.0</Private>								
								<Private type=""IP-GATEWAY of Reserved Client"">0.0.0.0</Private>								
								<ClientLN iedName=""{1}"" apRef=""{2}"" ldInst=""{3}"" prefix="""" lnClass=""LLN0"" lnInst="""" desc=""The reserved URCB{0}01 for Client""/>
							</RptEnabled>
						</ReportControl>
            ";

        /// <summary>
        /// Same as xmlUrcbReport with an additional Private element carrying an OriginalPN record.
        /// The placeholder numbering is identical, so both templates take the same argument list.
        /// </summary>
        private static string xmlUrcbReportWithFpn = @"
        	<ReportControl name=""urcb{0}"" rptID=""{1}System/LLN0$RP$urcb{0}"" confRev=""0"" buffered=""false"" desc=""System Logical Device Report Control Block URCB{0}"" bufTime=""{17}"" indexed=""true"">
								<Private type=""JaldeMex-FennoZa-OriginalPN"">
				<FennoZa:OriginalPN xmlns:FennoZa=""http://www.jaldemex.com/FennoZa/XMLSchema"" oriName=""urcb{0}"" oriPath=""System/LLN0""/>
							</Private>
							<Private type=""oriName"">urcb{0}</Private>						
							<Private type=""oriRptID"">System/LLN0$RP$urcb{0}</Private>						
							<TrgOps dchg=""{4}"" qchg=""{5}"" dupd=""{6}"" period=""{7}"" gi=""{8}""/>							
							<OptFields seqNum=""{9}"" timeStamp=""{10}"" dataSet=""{11}"" reasonCode=""{12}"" dataRef=""{13}"" entryID=""{14}"" configRef=""{15}"" bufOvfl=""{16}""/>						
							<RptEnabled max=""4"">
								<Private type=""IP of Reserved Client"">0.0.0.0</Private>								
								<Private type=""IP-SUBNET of Reserved Client"">0.0.0.0</Private>								
								<Private type=""IP-GATEWAY of Reserved Client"">0.0.0.0</Private>								
								<ClientLN iedName=""{1}"" apRef=""{2}"" ldInst=""{3}"" prefix="""" lnClass=""LLN0"" lnInst="""" desc=""The reserved URCB{0}01 for Client""/>
							</RptEnabled>
						</ReportControl>
            ";
        /// <summary>
        /// Buffered counterpart of xmlUrcbReport with the same placeholders, but buffered is true,
        /// names use brcb and rptID uses $BR$ instead of $RP$.
        /// </summary>
        private static string xmlBrcbReport = @"
        				<ReportControl name=""brcb{0}"" rptID=""{1}System/LLN0$BR$brcb{0}"" confRev=""0"" buffered=""true"" desc=""System Logical Device Report Control Block BRCB{0}"" bufTime=""{17}"" indexed=""true"">
							<Private type=""oriName"">brcb{0}</Private>						
							<Private type=""oriRptID"">System/LLN0$BR$brcb{0}</Private>						
							<TrgOps dchg=""{4}"" qchg=""{5}"" dupd=""{6}"" period=""{7}"" gi=""{8}""/>						
							<OptFields seqNum=""{9}"" timeStamp=""{10}"" dataSet=""{11}"" reasonCode=""{12}"" dataRef=""{13}"" entryID=""{14}"" configRef=""{15}"" bufOvfl=""{16}""/>						
							<RptEnabled max=""4"">
								<Private type=""IP of Reserved Client"">0.0.0.0</Private>								
								<Private type=""IP-SUBNET of Reserved Client"">0.0.0.0</Private>								
								<Private type=""IP-GATEWAY of Reserved Client"">0.0.0.0</Private>								
								<ClientLN iedName=""{1}"" apRef=""{2}"" ldInst=""{3}"" prefix="""" lnClass=""LLN0"" lnInst="""" desc=""The reserved BRCB{0}01 for Client""/>
							</RptEnabled>
						</ReportControl>
          ";
        /// <summary>
        /// BRCB template with the extra OriginalPN Private element, chosen when IsFpnSupported
        /// returns true.
        /// </summary>
        private static string xmlBrcbReportWithFpn = @"
        				<ReportControl name=""brcb{0}"" rptID=""{1}System/LLN0$BR$brcb{0}"" confRev=""0"" buffered=""true"" desc=""System Logical Device Report Control Block BRCB{0}"" bufTime=""{17}"" indexed=""true"">
								<Private type=""JaldeMex-FennoZa-OriginalPN"">
				<FennoZa:OriginalPN xmlns:FennoZa=""http://www.jaldemex.com/FennoZa/XMLSchema"" oriName=""brcb{0}"" oriPath=""System/LLN0""/>
							</Private>
							<Private type=""oriName"">brcb{0}</Private>						
							<Private type=""oriRptID"">System/LLN0$BR$brcb{0}</Private>						
							<TrgOps dchg=""{4}"" qchg=""{5}"" dupd=""{6}"" period=""{7}"" gi=""{8}""/>						
							<OptFields seqNum=""{9}"" timeStamp=""{10}"" dataSet=""{11}"" reasonCode=""{12}"" dataRef=""{13}"" entryID=""{14}"" configRef=""{15}"" bufOvfl=""{16}""/>						
							<RptEnabled max=""4"">
								<Private type=""IP of Reserved Client"">0.0.0.0</Private>								
								<Private type=""IP-SUBNET of Reserved Client"">0.0.0.0</Private>								
								<Private type=""IP-GATEWAY of Reserved Client"">0.0.0.0</Private>								
								<ClientLN iedName=""{1}"" apRef=""{2}"" ldInst=""{3}"" prefix="""" lnClass=""LLN0"" lnInst="""" desc=""The reserved BRCB{0}01 for Client""/>
							</RptEnabled>
						</ReportControl>
          ";

        /// <summary>
        /// Ied is the base IED taken from Ied_Px34x in the constructor, and it supplies the IED
        /// name for every template.
        /// </summary>
        private IED Ied;
        private IED_Px34x Ied_Px34x;

        /// <summary>
        /// Appends one unbuffered block for letter c. The argument order must match template
        /// placeholders {0} to {17}. Since bool.ToString gives True or False, each flag is
        /// lowercased to the XML form true or false.
        /// </summary>
        private void FormatReportControlURCB(StringBuilder sb, LDevice ld, uint bufTime, TrgOps trgOps, OptFields optFields, char c) {
            string sXml = xmlUrcbReport;
            string fpn = null;
            // The template is chosen again for each block, and only the boolean result of
            // IsFpnSupported matters here.
            if (Ied_Px34x.IsFpnSupported(out fpn)) {
                sXml = xmlUrcbReportWithFpn;
            }

            sb.Append(
                    string.Format(sXml,
                        c,
                        Ied.SclAname,
                        ld.GetServer().GetAccessPoint().SclAname,
                        ld.SclAinst,
                        trgOps.Dchg.ToString().ToLowerInvariant(),     // Triggering option: dchg
                        trgOps.Qchg.ToString().ToLowerInvariant(),     // Triggering option: qchg
                        trgOps.Dupd.ToString().ToLowerInvariant(),     // Triggering option: dupd
                        trgOps.Period.ToString().ToLowerInvariant(),   // Triggering option: Integrity
                        trgOps.Gi.ToString().ToLowerInvariant(),       // Triggering option: General interrogation
                        optFields.SeqNum.ToString().ToLowerInvariant(),                // Report option
                        optFields.TimeStamp.ToString().ToLowerInvariant(),             // Report option
                        optFields.DataSet.ToString().ToLowerInvariant(),               // Report option
                        optFields.ReasonCode.ToString().ToLowerInvariant(),            // Report option
                        optFields.DataRef.ToString().ToLowerInvariant(),               // Report option
                        optFields.EntryID.ToString().ToLowerInvariant(),            // Report option
                        optFields.ConfigRef.ToString().ToLowerInvariant(),               // Report option
                        optFields.BufOvfl.ToString().ToLowerInvariant(),               // Report option
                        bufTime));
        }

        /// <summary>
        /// Uses the same argument list as FormatReportControlURCB, applied to the buffered
        /// templates.
        /// </summary>
        private void FormatReportControlBRCB(StringBuilder sb, LDevice ld, uint bufTime, TrgOps trgOps, OptFields optFields, char c) {
            string sXml = xmlBrcbReport;
            string fpn = null;
            if (Ied_Px34x.IsFpnSupported(out fpn)) {
                sXml = xmlBrcbReportWithFpn;
            }
            sb.Append(
                    string.Format(sXml,
                        c,
                        Ied.SclAname,
                        ld.GetServer().GetAccessPoint().SclAname,
                        ld.SclAinst,
                        trgOps.Dchg.ToString().ToLowerInvariant(),     // Triggering option: dchg
                        trgOps.Qchg.ToString().ToLowerInvariant(),     // Triggering option: qchg
                        trgOps.Dupd.ToString().ToLowerInvariant(),     // Triggering option: dupd
                        trgOps.Period.ToString().ToLowerInvariant(),   // Triggering option: Integrity
                        trgOps.Gi.ToString().ToLowerInvariant(),       // Triggering option: General interrogation
                        optFields.SeqNum.ToString().ToLowerInvariant(),                // Report option
                        optFields.TimeStamp.ToString().ToLowerInvariant(),             // Report option
                        optFields.DataSet.ToString().ToLowerInvariant(),               // Report option
                        optFields.ReasonCode.ToString().ToLowerInvariant(),            // Report option
                        optFields.DataRef.ToString().ToLowerInvariant(),               // Report option
                        optFields.EntryID.ToString().ToLowerInvariant(),            // Report option
                        optFields.ConfigRef.ToString().ToLowerInvariant(),               // Report option
                        optFields.BufOvfl.ToString().ToLowerInvariant(),               // Report option
                        bufTime));
        }

        public ReportControl_Px34X(IED_Px34x ied) {
            Ied_Px34x = ied;
            Ied = Ied_Px34x.GetIed();
        }

        /// <summary>
        /// Builds one LN0 wrapper string holding all blocks, with URCBs first and then BRCBs. The
        /// wrapper carries the SCL default namespace, which the namespace-less templates inherit
        /// when parsed.
        /// </summary>
        private string FormatReportControl(LDevice ld, uint nbUrcb, uint nbBrcb, uint bufTime, TrgOps trgOps, OptFields optFields) {
            StringBuilder sb = new StringBuilder();

            sb.Append(" <LN0 xmlns=\"http://www.iec.ch/61850/2003/SCL\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">");

            // Letters come from incrementing a char, so nbUrcb = 3 gives urcbA, urcbB and urcbC.
            // When nbUrcb is 0 the loop is skipped.
            char c = 'A';
            for (int i = 0; i < nbUrcb; i++) {
                FormatReportControlURCB(sb, ld, bufTime, trgOps, optFields, c);
                c++;
            }

            // The letter restarts at 'A', so buffered blocks are lettered independently: nbBrcb =
            // 2 gives brcbA and brcbB alongside urcbA.
            c = 'A';
            for (int i = 0; i < nbBrcb; i++) {
                FormatReportControlBRCB(sb, ld, bufTime, trgOps, optFields, c);
                c++;
            }

            sb.Append("</LN0>");

            return sb.ToString();
        }

        private void AddReportControl(LN0 ln0, string ln0xml) {
            // Each ReportControl child of the parsed wrapper becomes one object in listRptControl,
            // in generated order.
            List<SclElement> listRptControl = ReportControl.LoadAndCreateList(XDocument.Parse(ln0xml).Root, ln0);
            // Here first holds the last Private of LN0 and last holds its last DataSet. Each is
            // null when LN0 has no such element.
            SclElement first = ln0.GetPrivates().LastOrDefault();
            SclElement last = ln0.GetDataSets().LastOrDefault();
            // Every block is inserted at the same anchor, so reversing first keeps the generated
            // order when each insert lands next to that anchor. For example, [urcbA, urcbB, brcbA]
            // is inserted as brcbA, urcbB, urcbA, which leaves urcbA, urcbB, brcbA after the
            // anchor.
            listRptControl.Reverse();
            foreach (ReportControl rpt in listRptControl) {
                // Anchor choice: after the last DataSet if one exists, else after the last
                // Private, else at the beginning of LN0 with no anchor.
                if (last != null) {
                    ln0.AddReportControl(rpt.GetXElement(), null, SclElement.SclPosition.After, last);
                }
                else if (first != null) {
                    ln0.AddReportControl(rpt.GetXElement(), null, SclElement.SclPosition.After, first);
                }
                else {
                    ln0.AddReportControl(rpt.GetXElement(), null, SclElement.SclPosition.BeforeOrFirst, null);
                }
            }
        }

        /// <summary>
        /// Takes the counts, the shared bufTime and the flag sets, formats the blocks and inserts
        /// them into LN0 of the system logical device. trgOps and optFields are read for every
        /// block, so they must be non-null whenever either count is above zero. Returns true on
        /// every path that reaches the end.
        /// </summary>
        internal bool BuildReportControl(uint nbUrcb, uint nbBrcb, uint bufTime, TrgOps trgOps, OptFields optFields) {
            LDevice ld = Ied_Px34x.GetSystemLDevice();

            // Report control
            string ln0xml = FormatReportControl(Ied_Px34x.GetSystemLDevice(), nbUrcb, nbBrcb, bufTime, trgOps, optFields);
            AddReportControl(ld.GetLN0(), ln0xml);

            return true;
        }
    }
}
