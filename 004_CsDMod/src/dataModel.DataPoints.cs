/*
 * Gives indexed access to one table of data-point descriptors (m_MPDescrTab) and to the current
 * values kept alongside it in m_ParamWert; the same record number selects one data point in both.
 * Most accessors first check that number against m_iAnzMPDescr and return a neutral value (false,
 * -1, 0 or an empty string) when it is out of range, instead of throwing. Attribute bits in
 * AttribReadWrite and KF1HiWord are read and changed in place. Visibility is built from those
 * bits, special numbers, the service-info flag and a controlling data point whose current value
 * points into the selection table m_AuswahlTab. getDPTyp sorts a record by address type, table
 * bounds and variable type, and getIndex, isGrpAktiv and getMasterVob build on that result to turn
 * a current value into a table entry.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;

namespace CsDMod
{
    public partial class dataModel : dataModelInterface
    {
        #region Public
        #region from KSC_DataModel

        /// <summary>
        /// Returns the record count that bounds every index check in this class; valid record
        /// numbers run from 0 to this value minus one.
        /// </summary>
        public int getAnzMP()
        {
            return (m_iAnzMPDescr);
        }

        public int getAnzMPControl()
        {
            return m_iAnzMPControl;
        }

        /// <summary>
        /// Only raises m_bApplyFilter; nothing in this class clears it again.
        /// </summary>
        public void useFilter()
        {
            m_bApplyFilter = true;
        }

        /// <summary>
        /// Convenience overload that starts the coordinate search at record 0, so the first
        /// matching record in table order wins.
        /// </summary>
        public int getMPIndex(int vobX, int vobY)
        {
            return getMPIndex(vobX, vobY, 0);
        }

        /// <summary>
        /// Finds the record whose VobX/VobY pair matches, searching circularly from lastMPIndex to
        /// the end and then from 0 up to just before lastMPIndex. With 10 records and lastMPIndex
        /// 7, the order is 7, 8, 9, 0 … 6. If several records share a coordinate pair, the result
        /// depends on the start index. Returns -1 when no record matches. getMPAText formats the
        /// same pair as text.
        /// </summary>
        public int getMPIndex(int vobX, int vobY, int lastMPIndex)
        {

            // An out-of-range start index falls back to 0, so the first loop covers the whole
            // table and the second loop does nothing.
            if (lastMPIndex < 0 || lastMPIndex >= m_iAnzMPDescr)
            {
                lastMPIndex = 0;
            }

            for (int iRecNr = lastMPIndex; iRecNr < m_iAnzMPDescr; iRecNr++)
            {
                if (m_MPDescrTab[iRecNr].VobX == vobX && m_MPDescrTab[iRecNr].VobY == vobY)
                {
                    return iRecNr;
                }
            }
            // The wrap-around pass covers only the records skipped by the first loop, so each
            // record is compared at most once.
            for (int iRecNr = 0; iRecNr < lastMPIndex; iRecNr++)
            {
                if (m_MPDescrTab[iRecNr].VobX == vobX && m_MPDescrTab[iRecNr].VobY == vobY)
                {
                    return iRecNr;
                }
            }

            return -1;
        }

        /// <summary>
        /// Looks for the first record whose English group text starts with "DEV01". It answers true
        /// only if such a record exists and isMPHidden does not hide it. An empty table yields
        /// false straight away.
        /// </summary>
        public bool hasDeviceControl()
        {
            if (m_iAnzMPDescr <= 0)
            {
                return false;
            }

            bool bRet = false;
            int iRecNr = 0;
            bool bDev01Found = false;
            // The loop condition stops further passes once a match is flagged. By then the
            // for-increment has already run after the match, so the matching record sits at iRecNr
            // - 1.
            for (iRecNr = 0; (iRecNr < m_iAnzMPDescr) && (!bDev01Found); iRecNr++)
            {
                if (m_MPDescrTab[iRecNr].GrpTextEN.StartsWith("DEV01"))
                {
                    bDev01Found = true;
                }
            }
            // Example: if DEV01 is at record 3, the body flags it while iRecNr is 3, the increment
            // makes it 4, the loop ends, and isMPHidden is asked about record 3.
            if (bDev01Found)
            {
                // nur wenn DEV01 nicht versteckt zurueckliefern
                bRet = !isMPHidden(iRecNr - 1);
            }

            return bRet;
        }

        /// <summary>
        /// interne Funktion, prüft ob Index gültig
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns></returns>
        private bool isRecNrValid(int recNr)
        {
            // A record number is valid only in the half-open range 0 up to m_iAnzMPDescr. Most
            // public getters and setters use this gate to return neutral values instead of
            // indexing outside the table.
            if (recNr < 0)
            {
                return (false);
            }
            if (recNr >= m_iAnzMPDescr)
            {
                return (false);
            }
            if (recNr < 0 || recNr >= m_iAnzMPDescr)
            {
                return (false);
            }
            return (true);
        }

        /// <summary>
        /// MP readonly setzen (Konfigurationsabhängig vom Masterparameter)
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns></returns>
        public bool isMPReadOnly(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }

            // The readonly flag is a single bit in AttribReadWrite; other bits in the same field
            // do not affect the result.
            if ((m_MPDescrTab[recNr].AttribReadWrite & (int)TenOBJFLAG.@readonly) == (int)TenOBJFLAG.@readonly)
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// ORs in the readonly bit without touching the other bits and returns true when the bit
        /// reads back as set. It returns false only for an invalid record.
        /// </summary>
        public bool setMPReadOnly(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }
            m_MPDescrTab[recNr].AttribReadWrite |= (int)TenOBJFLAG.@readonly;
            return ((m_MPDescrTab[recNr].AttribReadWrite & (int)TenOBJFLAG.@readonly) == (int)TenOBJFLAG.@readonly);
        }
        /// <summary>
        /// Clears only the readonly bit. Because the return value tests whether the bit is still
        /// set, a successful clear returns false, just as an invalid record does.
        /// </summary>
        public bool resetMPReadOnly(int recNr)
        {

            if (!isRecNrValid(recNr))
            { return false; }

            // The complement of the flag has every bit set except the readonly one, so the AND
            // below keeps all other attribute bits as they were.
            int invBits = ~(int)TenOBJFLAG.@readonly;
            m_MPDescrTab[recNr].AttribReadWrite &= invBits;
            return ((m_MPDescrTab[recNr].AttribReadWrite & (int)TenOBJFLAG.@readonly) == (int)TenOBJFLAG.@readonly);
        }


        #region MPReadOnlyFPC

        /// <summary>
        /// MP ReadonlyFPC setzen (unabhängig von Konfiguration, reines MP-Attribut, Reset bei jeder Neuladung der Datenbasis des MP)
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns></returns>
        public bool isMPReadOnlyFPC(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }

            // readonlyFPC is a separate bit of the same AttribReadWrite field, so it can be set or
            // cleared independently of the readonly bit handled above.
            if ((m_MPDescrTab[recNr].AttribReadWrite & (int)TenOBJFLAG.readonlyFPC) == (int)TenOBJFLAG.readonlyFPC)
            {
                return true;
            }
            return false;
        }
        public bool setMPReadOnlyFPC(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }

            // Same pattern as setMPReadOnly: OR in the bit, then report whether it reads back as
            // set.
            m_MPDescrTab[recNr].AttribReadWrite |= (int)TenOBJFLAG.readonlyFPC;
            return ((m_MPDescrTab[recNr].AttribReadWrite & (int)TenOBJFLAG.readonlyFPC) == (int)TenOBJFLAG.readonlyFPC);
        }
        public bool resetMPReadOnlyFPC(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }

            // As in resetMPReadOnly, the return value after a successful clear is false.
            int invBits = ~(int)TenOBJFLAG.readonlyFPC;
            m_MPDescrTab[recNr].AttribReadWrite &= invBits;
            return ((m_MPDescrTab[recNr].AttribReadWrite & (int)TenOBJFLAG.readonlyFPC) == (int)TenOBJFLAG.readonlyFPC);
        }
        #endregion


        #region MPInvisible

        /// <summary>
        /// prueft invisible und "statisch-nicht-ueberschreibbar"
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns>true wenn gesetzt</returns>
        public bool IsMPstaticInvisible(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }
            // MP_StaticInvisible and MP_StandardInvisible are different bits of KF1HiWord. This
            // test looks only at the static one, which is also the bit that isMPHidden and the
            // invisible setters use.
            uint test = (uint)KF1HiWord_Flags.MP_StaticInvisible;
            return ((m_MPDescrTab[recNr].KF1HiWord & (int)test) == test);
        }

        /// <summary>
        /// prueft "Standard-Invisible"
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns></returns>
        public bool IsMPStandardInvisible(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }
            // Tests only the standard-invisible bit. No method in this class sets or clears that
            // bit; setMPInvisible and resetMPInvisible change only the static bit.
            uint test = (uint)KF1HiWord_Flags.MP_StandardInvisible;
            return ((m_MPDescrTab[recNr].KF1HiWord & (int)test) == test);
        }

        /// <summary>
        /// Setzt invisible
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns>true wenn wirklich gesetzt</returns>
        public bool setMPInvisible(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }
            // Marks the record hidden by setting the static-invisible bit; isMPHidden and
            // isMPToDisplay react to this bit.
            uint test = (uint)KF1HiWord_Flags.MP_StaticInvisible;
            m_MPDescrTab[recNr].KF1HiWord |= (int)test;
            return ((m_MPDescrTab[recNr].KF1HiWord & (int)test) == test);
        }
        /// <summary>
        /// Simply delegates, so it shares resetMPInvisible's return value, which is false after a
        /// successful clear.
        /// </summary>
        public bool setMPVisible(int recNr)
        {
            return (resetMPInvisible(recNr));
        }

        /// <summary>
        /// LĂ¶scht invisible
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns></returns>
        public bool resetMPInvisible(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }
            uint test = (uint)KF1HiWord_Flags.MP_StaticInvisible;
            // The complement is wrapped in unchecked so the cast to int cannot raise an overflow
            // error if the flag sits in the sign bit. It keeps every KF1HiWord bit except the
            // static-invisible one.
            int tempKF1HiWord = unchecked((int)(~(int)test));
            m_MPDescrTab[recNr].KF1HiWord &= tempKF1HiWord;
            return ((m_MPDescrTab[recNr].KF1HiWord & (int)test) == test);
        }

        /// <summary>
        /// Combines every visibility rule: the record's group must be active, the record must not
        /// be hidden by its own bits or its controlling record, and it must not carry one of three
        /// excluded special numbers. The checks run in order and stop at the first one that fails.
        /// </summary>
        public bool isMPToDisplay(int iRecNr)
        {
            if (!isRecNrValid(iRecNr))
            { return false; }

            if ((iRecNr < 0) || (iRecNr >= (int)m_iAnzMPDescr))
            { return false; }
            // isGrpAktiv decides, from the record's controlling record and the selection table,
            // whether the record's settings group is switched on.
            if (!isGrpAktiv(iRecNr))
            { return false; }
            if (isMPHidden(iRecNr))
            { return false; }
            if (isMPHiddenByMaster(iRecNr))
            { return false; }
            // Special numbers 701, SOND_IPADR_3 and SOND_IPADR_4 are never shown, even when every
            // other check passes.
            if (getSondNr(iRecNr) == 701)
            { return false; }
            if (getSondNr(iRecNr) == SOND_IPADR_3)
            { return false; }
            if (getSondNr(iRecNr) == SOND_IPADR_4)
            { return false; }
            return true;
        }

        /// <summary>
        /// A record is hidden by its inverse master when that master's current value equals the
        /// master's TabStart, which is the first entry of its selection range.
        /// </summary>
        public bool isMPHiddenByMaster(int iRecNr)
        {
            if (!isRecNrValid(iRecNr))
            { return false; }

            if ((iRecNr < 0) || (iRecNr >= (int)m_iAnzMPDescr))
            { return false; }

            // getMasterInvIndex returns the MasterMPinv field, or MPA_BLOCKED for an out-of-range
            // record.
            int inv = this.getMasterInvIndex(iRecNr);
            // Only the upper bound is checked here before m_ParamWert and m_MPDescrTab are indexed
            // with the inverse master number.
            if ((inv < (int)m_iAnzMPDescr) && (m_ParamWert[inv].wert == (long)m_MPDescrTab[inv].TabStart))
            { return true; }

            return false;
        }

        /// <summary>
        /// True only when the record's special number is 199; no other field is consulted.
        /// </summary>
        public bool isMPMasterInv(int iRecNr)
        {
            if (!isRecNrValid(iRecNr))
            { return false; }

            if ((iRecNr < 0) || (iRecNr >= (int)m_iAnzMPDescr))
            { return false; }

            if (this.m_MPDescrTab[iRecNr].SondNr == 199)
            { return true; }
            return false;
        }

        #endregion //MPInvisible

        #region Konvertierung
        /// <summary>
        /// Byte order is big-endian: element 0 is the high byte. For {0x12, 0x34} this gives 0x12
        /// (18) and LOBYTE gives 0x34 (52). Arrays of any length other than 2 return -1.
        /// </summary>
        public int HIBYTE(byte[] BArr)
        {
            if (BArr.Length != 2)
            { return -1; }
            return (int)BArr[0];
        }

        /// <summary>
        /// Masks the top eight bits and shifts them down, so 0x1234 gives 0x12 (18).
        /// </summary>
        public static int HIBYTE(UInt16 ui16)
        {
            return (int)(ui16 & 0xFF00) >> 8;
        }

        public int LOBYTE(byte[] BArr)
        {
            if (BArr.Length != 2)
            { return -1; }
            return (int)BArr[1];
        }
        public static int LOBYTE(UInt16 ui16)
        {
            // Keeps only the low eight bits, so 0x1234 gives 0x34 (52).
            return (int)ui16 & 0xFF;
        }

        /// <summary>
        /// The mask and the shift are applied on the uint, and the result is cast to Int32
        /// afterwards. Example: 0x80010000 gives 0x8001.
        /// </summary>
        public static int HIWORD(UInt32 ui32)
        {
            return (Int32)((ui32 & 0xFFFF0000) >> 16);
        }
        public static int LOWORD(UInt32 ui32)
        {
            return (Int32)ui32 & MPA_BLOCKED;
        }

        #endregion

        /// <summary>
        /// MasterMP must lie strictly between 0 and the record count, so a value of 0 never counts
        /// as a master reference.
        /// </summary>
        public bool isMasterMP(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }
            return ((m_MPDescrTab[recNr].MasterMP > 0) && (m_MPDescrTab[recNr].MasterMP < m_iAnzMPDescr));
        }
        public bool isMPControl(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }

            // True when every bit of the fbsa value is present in the Control field.
            if ((m_MPDescrTab[recNr].Control & (int)TenMPAControl.fbsa) == (int)TenMPAControl.fbsa)
            {
                return true;
            }
            return false;

        }

        /// <summary>
        /// A record counts as hidden when any of these holds: its own static-invisible bit is set,
        /// its special number is 23 or 24, it is service info while m_bHideServiceMP is on, or the
        /// record named by its SWKonfigMP field has the static-invisible bit.
        /// </summary>
        public bool isMPHidden(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }

            if ((m_MPDescrTab[recNr].KF1HiWord & (int)KF1HiWord_Flags.MP_StaticInvisible) != 0) { return true; }

            // Sonderfall SI-Nr: nicht anzeigen wenn nicht zutreffend
            if (getSondNr(recNr) == 23) { return true; }
            if (getSondNr(recNr) == 24) { return true; }

            // Service-info records are hidden only while m_bHideServiceMP is set; isMPServiceInfo
            // reads the ServiceInfo flag.
            if ((m_bHideServiceMP) && (isMPServiceInfo(recNr))) { return true; }

            // Sonderfall: hide private Messages! 
            int swkMP = m_MPDescrTab[recNr].SWKonfigMP;
            // SWKonfigMP is used as a record number. Only the upper bound is tested before it
            // indexes the descriptor table.
            if (swkMP < (int)m_iAnzMPDescr)
            {
                if ((m_MPDescrTab[swkMP].KF1HiWord & (int)KF1HiWord_Flags.MP_StaticInvisible) != 0)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Applies the same rules as isMPHidden except the record's own static-invisible bit. This
        /// separates hiding caused by conditions from hiding set directly on the record.
        /// </summary>
        public bool isMPDynamicHidden(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }

            // Sonderfall SI-Nr: nicht anzeigen wenn nicht zutreffend
            if (getSondNr(recNr) == 23) { return true; }
            if (getSondNr(recNr) == 24) { return true; }
            if ((m_bHideServiceMP) && (isMPServiceInfo(recNr))) { return true; }

            // Sonderfall: hide private Messages! 
            int swkMP = m_MPDescrTab[recNr].SWKonfigMP;
            if (swkMP < (int)m_iAnzMPDescr)
            {
                if ((m_MPDescrTab[swkMP].KF1HiWord & (int)KF1HiWord_Flags.MP_StaticInvisible) != 0)
                {
                    return true;
                }
            }
            return false;
        }

        public bool isMPDate(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }

            // Any overlap with the GOM_datum bits of KF1LoWord marks the record as a date.
            if ((m_MPDescrTab[recNr].KF1LoWord & (int)TenMP_KF1LoWord.GOM_datum) != 0)
            {
                return true;
            }
            return false;
        }
        public bool isMPTime(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }

            // A time record is recognised only by its special number Zeitformel_Zeit, not by
            // VarTyp TIME.
            if (m_MPDescrTab[recNr].SondNr == (int)TenSondernummernFuncs.Zeitformel_Zeit)
            {
                return true;
            }
            return false;
        }


        //IEC 60870-101 8.6 Tabelle 11
        public bool isAllowedMPBlocked(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }
            // Reads the ZBkf flag in Flags; the following checks read their permission bits from
            // KF1HiWord instead.
            if ((m_MPDescrTab[recNr].Flags & (int)TenMPAFlags.ZBkf) != 0)
            {
                return true;
            }
            return false;
        }
        public bool isAllowedMPOverflow(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }
            if ((m_MPDescrTab[recNr].KF1HiWord & (int)KF1HiWord_Flags.ZNerlaubteOverflow) != 0)    // 0x200
            {
                return true;
            }
            return false;
        }

        public bool isAllowedMPNotMeasured(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }
            // Permission to show the not-measured state comes from the ZNerlaubteUnendschrittzeit
            // bit.
            if ((m_MPDescrTab[recNr].KF1HiWord & (int)KF1HiWord_Flags.ZNerlaubteUnendschrittzeit) != 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Decides whether a record's settings group is switched on by looking at the record named
        /// in SWKonfigMP. That controlling record's current value, obtained through getIndex,
        /// selects an entry in m_AuswahlTab.
        /// </summary>
        public bool isGrpAktiv(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }
            // SWkonfig == 0 == PRA: m_MPDescrTab[recNr].SWKonfigMP Index auf die Auswahl Tabelle
            int iIndexSWK = m_MPDescrTab[recNr].SWKonfigMP;

            // MPA_BLOCKED in SWKonfigMP means no controlling record, so the group is always
            // active.
            if (iIndexSWK == MPA_BLOCKED)
            {
                // true wenn gesteuert durch PRA:== 
                return true;
            }
            // getIndex returns -1 or -2 when the controller has no table or its value is outside
            // TabStart–TabEnd. Such values, and any index past the table size, make the group
            // inactive.
            int iIndex = getIndex(iIndexSWK);
            // Gueltige Indice zulaessig indice in AuswahlTab)
            if ((iIndex < 0)
             || (iIndex >= m_iAnzAuswahlTab))
            {
                return false;
            }

            // in Z800 WS keine Unterstuetzung der "Einstellung deaktiviert"
            // dort reicht TlgrSend allein!!
            if ((m_iProductRange == 1) || (m_iProductRange == 2))
            {
                // For product ranges 1 and 2, the group is off when the controller's value equals
                // its TabStart, that is, when the first entry of its range is selected.
                if (m_MPDescrTab[m_MPDescrTab[recNr].SWKonfigMP].TabStart == iIndex)
                {
                    return false;
                }
            }
            else
            {
                // For every other product range, the group is off when the selected table entry
                // has TlgrSend equal to 1.
                if (getAuswahlTabTlgrSend(iIndex) == 1)
                {
                    return false;
                }
            }
            return true;

        }

        public unsafe int isGrpUsed(char* szGrp)
        {
            return -1;

        }
        /// <summary>
        /// Returns -1 for an invalid record. Several visibility checks compare this result with
        /// fixed special numbers.
        /// </summary>
        public int getSondNr(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return m_MPDescrTab[recNr].SondNr;
        }
        public bool isMPServiceInfo(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }

            // True only when every bit of the ServiceInfo value is set in Flags.
            if ((m_MPDescrTab[recNr].Flags & (int)TenMPAFlags.ServiceInfo) == (int)TenMPAFlags.ServiceInfo)
            {
                return true;
            }
            return false;
        }
        public bool isSingleQuittMP(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }

            // getDPTyp yields SPQUIT for the GDZ, GDZ_QUIT and GDZ_SAMMEL address types, so only
            // those records count as single-acknowledge.
            if (getDPTyp(recNr) == (int)TenDPTyp.SPQUIT)
            { return true; }
            return false;
        }
        public bool isMPSoftKonfig(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return false; }

            if (m_MPDescrTab[recNr].SondNr == (int)TenSondernummernFuncs.Konfigurationsadresse)
            { return true; }

            return false;
        }

        /// <summary>
        /// The default value comes from two different fields depending on the address type; an
        /// invalid record gives 0.
        /// </summary>
        public int getDefaultValue(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return 0; }

            int iAdrTyp = m_MPDescrTab[recNr].AdrTyp;
            // The range test relies on the numeric order of TenAddressTypes. Every address type
            // whose value lies from MAD_DIZ to MAD_LIZ inclusive takes TabStart as its default;
            // all others take GrundWert.
            if ((iAdrTyp >= (int)TenAddressTypes.MAD_DIZ) && (iAdrTyp <= (int)TenAddressTypes.MAD_LIZ))
            {
                return m_MPDescrTab[recNr].TabStart;
            }
            else
            {
                return m_MPDescrTab[recNr].GrundWert;
            }
        }

        public long getValue(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return 0; }
            // Gives the current value from m_ParamWert, not the default from the descriptor; an
            // invalid record gives 0.
            return m_ParamWert[recNr].wert;
        }

        /// <summary>
        /// Repeats the range check inline. Every known VarTyp value maps to itself; an out-of-range
        /// record or unknown VarTyp gives 0.
        /// </summary>
        public int getMPATyp(int recNr)
        {
            if ((recNr < 0) || (recNr >= m_iAnzMPDescr))
            {
                return 0;
            }
            switch (m_MPDescrTab[recNr].VarTyp)
            {
                case (int)TenMPAType.DIGITAL: return (int)TenMPAType.DIGITAL;
                case (int)TenMPAType.INTEGER: return (int)TenMPAType.INTEGER;
                case (int)TenMPAType.UINT16: return (int)TenMPAType.UINT16;
                case (int)TenMPAType.ALPHA: return (int)TenMPAType.ALPHA;
                case (int)TenMPAType.BASIC_F: return (int)TenMPAType.BASIC_F;
                case (int)TenMPAType.REAL: return (int)TenMPAType.REAL;
                case (int)TenMPAType.IPADR: return (int)TenMPAType.IPADR;
                case (int)TenMPAType.TIME: return (int)TenMPAType.TIME;
                default: return 0;
            }
        }

        /// <summary>
        /// Sorts a record into a TenDPTyp, mainly by its address type. The record's table bounds,
        /// RecvDT and VarTyp decide only the special cases. An out-of-range record gives 0.
        /// </summary>
        public int getDPTyp(int recNr)
        {
            if ((recNr < 0) || (recNr >= (int)m_iAnzMPDescr))
            {
                return 0;
            }

            #region Zustand DP (ENS) nach IEC 60870-101 7.2.6
            int iAdrTyp = (int)m_MPDescrTab[recNr].AdrTyp; // zugriff auf deklarierten adresstyp
            switch (iAdrTyp)
            {
                case (int)TenAddressTypes.QUIT:
                case (int)TenAddressTypes.ZVIS_AUS:
                case (int)TenAddressTypes.REG_BIT:
                    return (int)TenDPTyp.BINARY;

                // All the MAD_* address types together with AUSWAHLE are selection-based and
                // classify as ENS.
                case (int)TenAddressTypes.MAD_DIZ:
                case (int)TenAddressTypes.MAD_MIN:
                case (int)TenAddressTypes.MAD_MAX:
                case (int)TenAddressTypes.MAD_PRA:
                case (int)TenAddressTypes.MAD_ZZB:
                case (int)TenAddressTypes.MAD_ZWB:
                case (int)TenAddressTypes.MAD_WSK:
                case (int)TenAddressTypes.MAD_REGTITEL:
                case (int)TenAddressTypes.AUSWAHLE:
                case (int)TenAddressTypes.MAD_LIZ:
                    return (int)TenDPTyp.ENS;

                // REG_INT has no return of its own and falls through to the ZVIS_RUECK case, so
                // both classify as HITOLO.
                case (int)TenAddressTypes.REG_INT:

                case (int)TenAddressTypes.ZVIS_RUECK: return (int)TenDPTyp.HITOLO;


                case (int)TenAddressTypes.USTAND_BITE: return (int)TenDPTyp.USTAND;


                case (int)TenAddressTypes.QUALITAET: return (int)TenDPTyp.QUALITAET;

                case (int)TenAddressTypes.MP_AUS:
                case (int)TenAddressTypes.MP_AUS_ZEIT:
                    // A switch-off record whose TabStart and TabEnd both equal MPA_BLOCKED has no
                    // selection table and is treated as a timestamp (CP56Time2a); otherwise it is
                    // MP_aus.
                    if ((getTabStart(recNr) == MPA_BLOCKED) && (getTabEnd(recNr) == MPA_BLOCKED))
                    { return (int)TenDPTyp.CP56Time2a; }
                    return (int)TenDPTyp.MP_aus;

                case (int)TenAddressTypes.GDZ:
                case (int)TenAddressTypes.GDZ_QUIT:
                case (int)TenAddressTypes.GDZ_SAMMEL: return (int)TenDPTyp.SPQUIT;
                case (int)TenAddressTypes.AND_GEN_ANZ: return (int)TenDPTyp.WKS;

                case (int)TenAddressTypes.DCP_CMD: return (int)TenDPTyp.LL;



                default:
                    {    // ESPRESO: sieht doch nach Sonderfall aus? REG_BIT + RecvDT == 4 (ASDU 30?)
                        //IEC 60870-101 7.2.6:
                        //      - Einfachmeldung: 0 AUS, 1 EIN
                        //      - Doppelmeldung: 0 undefiniert(unbestimmt), 1 AUS, 2 EIN, 3 undefiniert.
                        //IEC 60870-101 7.1:
                        //     - Zustand ist "undefiniert" wenn aus einer Ueberwachungsfunktion festgestellt wird, dass das Objekt nicht verfuegbar ist
                        //       z.B. Einzelhinweis ist undefiniert, wenn die Sammelrueckmeldung nicht erlangbar ist.
                        // Fuer uns erben die Metermeldungen den undefinierten Zustand von der Einzelhinweisen
                        // `-> in Statusbarcolor wird dann ein Anzeigen dieser Qualitaetsbits erfolgen (Achtung ist im Label-Hintergrund als zweite Projektion versteckt ...)

                        if (m_MPDescrTab[recNr].RecvDT == 4)
                        {
                            {
                                // Address types not listed above with RecvDT 4 get the same
                                // timestamp-or-MP_aus decision as the MP_AUS types.
                                if ((getTabStart(recNr) == MPA_BLOCKED) && (getTabEnd(recNr) == MPA_BLOCKED))
                                { return (int)TenDPTyp.CP56Time2a; }
                                else { return (int)TenDPTyp.MP_aus; }

                            }
                        }
                        else
                        {
                            // Other unlisted address types with no table at all, both bounds
                            // MPA_BLOCKED, are binary regardless of VarTyp.
                            if (m_MPDescrTab[recNr].TabStart == MPA_BLOCKED && m_MPDescrTab[recNr].TabEnd == MPA_BLOCKED)
                            {
                                return (int)TenDPTyp.BINARY;
                            }

                            // Otherwise VarTyp decides. DIGITAL and INTEGER share INTWERT. TIME,
                            // UINT16 and any unknown VarTyp end up as UNDEF.
                            switch (m_MPDescrTab[recNr].VarTyp)
                            {
                                case (int)TenMPAType.DIGITAL:
                                case (int)TenMPAType.INTEGER: return (int)TenDPTyp.INTWERT;
                                case (int)TenMPAType.ALPHA: return (int)TenDPTyp.ALPHAWERT;
                                case (int)TenMPAType.BASIC_F: return (int)TenDPTyp.BASICFWERT;
                                case (int)TenMPAType.REAL: return (int)TenDPTyp.REALWERT;
                                case (int)TenMPAType.IPADR: return (int)TenDPTyp.IPADRWERT;

                                case (int)TenMPAType.TIME:
                                default: return (int)TenDPTyp.UNDEF;
                            }
                        }
                    }
            }
            #endregion

        }

        /// <summary>
        /// Casts the integer result, so an invalid record gives the TenDPTyp member whose value is
        /// 0.
        /// </summary>
        public TenDPTyp getDPTypAsEnum(int iRecNr)
        {
            return (TenDPTyp)(getDPTyp(iRecNr));
        }

        /// <summary>
        /// Check if Messages has a visible Table with Alternatives (e.g. PRA,RTE,SIO not visible)
        /// </summary>
        /// <param name="iRecNr"></param>
        /// <returns></returns>
        public bool hasMPTable(int iRecNr)
        {
            if (!isRecNrValid(iRecNr))
            { return false; }
            if ((m_MPDescrTab[iRecNr].TabStart != MPA_BLOCKED) && (m_MPDescrTab[iRecNr].TabEnd != MPA_BLOCKED))
                return true;
            return false;
        }

        /// <summary>
        /// Returns -1 for an invalid record. getIndex compares the current value against the range
        /// TabStart–TabEnd, and getDPTyp and hasMPTable test these bounds for MPA_BLOCKED.
        /// </summary>
        public int getTabEnd(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return m_MPDescrTab[recNr].TabEnd;
        }
        public int getTabStart(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return m_MPDescrTab[recNr].TabStart;
        }


        /* Texte der Auswahl-Tabelle immer mit Blanks auf 20 Stellen aufgefuellt */
        /*  abgerundet auf volle 20 Zeichen, padding bis 20 Zeichen mit space, falls weniger zeichen                                      	*/
        /**********************************************************/
        /* actual language German */
        public String getAuswahlTabText(int index) // for compatibility with KSC_DataModel
        {
            return getAuswahlTabText(index, -1);
        }

        public String getAuswahlTabText(int index, int iSprache)
        {
            // Only the upper bound of the table index is checked; an index at or past
            // getAnzAuswahlTab gives an empty string.
            if (index >= getAnzAuswahlTab())
            { return ""; }
            // A negative language selects the current language m_iSprache. The same fallback is
            // used in getDescrText, getFktGrpText, getEinheit and getMPAGrpText.
            if (iSprache < 0)
                iSprache = m_iSprache;

            if (iSprache == ((int)TenLanguage.ENGLISHinDAMM))
            {
                return m_AuswahlTab[index].TextDE;
            }
            return m_AuswahlTab[index].TextEN;
        }

        /// <summary>
        /// Returns -1 when the index is past the table and 0 after storing. The text is always
        /// stored as exactly 20 characters.
        /// </summary>
        public int setAuswahlTabTextReg(int index, string strNewText)
        {
            int iRC = -1;
            if (index >= getAnzAuswahlTab())
            { return iRC; }
            iRC = 0;

            // Longer input is cut and shorter input is padded with spaces on the right. "Auto"
            // therefore becomes "Auto" followed by 16 spaces.
            if (strNewText.Length > 20)
            {
                strNewText = strNewText.Substring(0, 20);
            }
            if (strNewText.Length < 20)
            {
                strNewText = strNewText.PadRight(20, ' ');
            }

            // setzt REG Text nur in Deutsch, da EN nicht ExportDB geschrieben wird
            m_AuswahlTab[index].TextDE = strNewText;

            return (iRC);
        }

        /// <summary>
        /// Reads Max as signed only for INTEGER records. For every other VarTyp the value is
        /// reinterpreted as unsigned 16-bit, so a stored -1 comes back as 65535.
        /// </summary>
        public int getMax(int recNr)
        {

            if (!isRecNrValid(recNr))
            { return -1; }

            int MPAType = getMPATyp(recNr);

            switch (MPAType)
            {
                case (int)TenMPAType.INTEGER: return m_MPDescrTab[recNr].Max;

                // The UInt16 cast keeps the low 16 bits, so the result is always in the range 0 to
                // 65535.
                default: return (UInt16)m_MPDescrTab[recNr].Max;
            }
        }

        /// <summary>
        /// Same signed versus unsigned 16-bit rule as getMax, applied to Min.
        /// </summary>
        public int getMin(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }

            int MPAType = getMPATyp(recNr);
            switch (MPAType)
            {
                case (int)TenMPAType.INTEGER: return m_MPDescrTab[recNr].Min;

                default: return (UInt16)m_MPDescrTab[recNr].Min;
            }
        }
        /// <summary>
        /// Step size is 10 to the power of minus Nachkomma, divided by the master factor. With
        /// Nachkomma 2 and factor 1 it is 0.01; with factor 0.5 it is 0.02. The record number is
        /// used without a range check.
        /// </summary>
        public double getInkrement(int recNr)
        {
            return (Math.Pow(10.0, -(double)m_MPDescrTab[recNr].Nachkomma) / getMasterVob(recNr));

        }

        /// <summary>
        /// berechnet den Verhaeltnisfaktors des aktuellen Messpunktes gegeniber 
        /// seinem Masterparameter MasterMP
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns></returns>
        public double getMasterVob(int recNr)
        {

            // 1.0 is kept whenever the record has no master or the master's current value does not
            // point into the selection table.
            double dFaktor;
            dFaktor = 1.0; // defaultwert falls kein valider Masterwert

            int masterIndex = getMasterIndex(recNr);
            if (masterIndex != MPA_BLOCKED)
            {
                // The master's own current value, checked against its TabStart–TabEnd range, is
                // used as the index into m_AuswahlTab.
                int Index = getIndex(masterIndex);

                if ((Index >= 0) && (Index < m_iAnzAuswahlTab))
                {
                    // Factor = IntSend of the selected entry × master VobMult / SKAL_FAKTOR +
                    // master VobOff. For example, IntSend 3 and VobMult 2 give 6 / SKAL_FAKTOR,
                    // and VobOff is then added.
                    dFaktor = (double)(getAuswahlTabIntSend(Index) * m_MPDescrTab[masterIndex].VobMult) / SKAL_FAKTOR;
                    dFaktor += m_MPDescrTab[masterIndex].VobOff;
                }
            }
            return dFaktor;
        }

        /// <summary>
        /// Returns the MasterMP field, or MPA_BLOCKED for an out-of-range record. getMasterVob and
        /// getNachkomma treat MPA_BLOCKED as "no master".
        /// </summary>
        public int getMasterIndex(int recNr)
        {
            if ((recNr < 0) || (recNr >= (int)m_iAnzMPDescr))
            { return MPA_BLOCKED; }

            return m_MPDescrTab[recNr].MasterMP;
        }

        /// <summary>
        /// Same rule as getMasterIndex, but it reads MasterMPinv, which isMPHiddenByMaster uses.
        /// </summary>
        public int getMasterInvIndex(int recNr)
        {
            if ((recNr < 0) || (recNr >= (int)m_iAnzMPDescr))
            { return MPA_BLOCKED; }

            return m_MPDescrTab[recNr].MasterMPinv;
        }

        #region getIndex howTo set if not inside

        /// <summary>
        /// liefert den aktuellen Parameterwert als Index in die Auswahltabelle,
        /// -1 wenn der Datenpunkttyp keine Tabelle hat, -2 wenn der Wert ausserhalb der Tabelle liegt
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns></returns>
        public int getIndex(int recNr)
        {
            int iNotLegalRangeIndex = -1; // return

            // Types without a selection table (undefined, binary, status, quality, IP address,
            // timestamp, single-acknowledge and LL) return -1 before m_ParamWert is read.
            int dptyp = this.getDPTyp(recNr);
            if (dptyp == (int)TenDPTyp.UNDEF
             || dptyp == (int)TenDPTyp.BINARY
             || dptyp == (int)TenDPTyp.USTAND
             || dptyp == (int)TenDPTyp.QUALITAET
             || dptyp == (int)TenDPTyp.IPADRWERT
             || dptyp == (int)TenDPTyp.CP56Time2a
             || dptyp == (int)TenDPTyp.SPQUIT
             || dptyp == (int)TenDPTyp.LL)
            { return (iNotLegalRangeIndex); }

            // The current value is itself the table index; no offset is subtracted.
            int actualParamWert = m_ParamWert[recNr].wert;

            // Important: iNotLegalRange  "-2!!!! BUT also for Measurements value
            if ((actualParamWert < getTabStart(recNr))
             || (actualParamWert > getTabEnd(recNr)))
            {
                // -1 minus 1 gives -2, the out-of-range marker. Example: with TabStart 10 and
                // TabEnd 14, a value of 15 gives -2 and a value of 12 gives 12.
                return (iNotLegalRangeIndex - 1);
            }

            return (actualParamWert);

        }

        #endregion //getIndex


        /// <summary>
        /// Like getAuswahlTabTlgrSend, it checks only the upper bound and returns -1 for an index
        /// at or past the table size.
        /// </summary>
        public int getAuswahlTabIntSend(int index)
        {
            if (index >= getAnzAuswahlTab())
            { return -1; }
            return m_AuswahlTab[index].IntSend;


        }
        public int getAuswahlTabTlgrSend(int index)
        {
            if (index >= getAnzAuswahlTab())
            { return -1; }
            return m_AuswahlTab[index].TlgrSend;
        }


        /// <summary>
        /// Ermittelt aus dem Increment
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns></returns>
        public int getNachkomma(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }

            // Without a master, the stored Nachkomma is returned unchanged. Only records with a
            // master derive the number of decimals from the step size.
            if (getMasterIndex(recNr) == MPA_BLOCKED)
                return m_MPDescrTab[recNr].Nachkomma;

            double inkrement = getInkrement(recNr);

            int tempnachkomma;
            // Takes only the fractional part of the step size, so a step of 1.5 contributes 0.5.
            double nachkommaNanteil = inkrement - (double)((int)inkrement);

            // e.g. inkrement 0,01      `=  2 Nachkommastellen Mantisse im kommazaehler darstellen zu kĞnnen
            // e.g. inkrement 0,000001  `=  6 Nachkommastellen Mantisse im kommazaehler darstellen zu kĞnnen
            if (nachkommaNanteil > 0)
            {
                // The decimal count is the rounded-up absolute base-10 logarithm of the fraction.
                // For 0.025: log10 is about -1.6, which gives 2. For 0.5: about -0.3, which gives
                // 1.
                tempnachkomma = (int)Math.Ceiling(Math.Abs(Math.Log10(nachkommaNanteil)));
            }
            else
            {
                // A whole-number step has no fractional part and needs no decimals.
                tempnachkomma = 0;
            }
            return tempnachkomma;
        }

        public int getMaxMausN(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return m_MPDescrTab[recNr].MaxMausN;
        }

        public int getVobX(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return m_MPDescrTab[recNr].VobX;
        }
        public int getVobY(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return m_MPDescrTab[recNr].VobY;
        }
        /// <summary>
        /// Same result as getSondNr: the special number, or -1 for an invalid record.
        /// </summary>
        public int getSonderNr(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return (int)m_MPDescrTab[recNr].SondNr;

        }


        public int getTlgrTyp(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return m_MPDescrTab[recNr].TlgrTyp;

        }

        /// <summary>
        /// Stores any value without a range check. The new TlgrTyp becomes part of the lookup key
        /// used by getMessageType and isMPinGIList.
        /// </summary>
        public int setTlgrTyp(int recNr, int newValue)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            m_MPDescrTab[recNr].TlgrTyp = newValue;
            return 0;
        }

        /// <summary>
        /// SponTyp is turned into a character, and '-' stands for an invalid record. Together with
        /// TlgrTyp it forms the TKeyTlgrType dictionary key.
        /// </summary>
        public char getSponTypeChar(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return '-'; }
            return (char)m_MPDescrTab[recNr].SponTyp;

        }

        /// <summary>
        /// Returns the character code of '-', which is 45, for an invalid record, so callers see
        /// the same marker as getSponTypeChar.
        /// </summary>
        public int getSponTypeNr(int recNr)
        {

            if (!isRecNrValid(recNr))
            { return (int)('-'); }
            return m_MPDescrTab[recNr].SponTyp;

        }
        public int getAddressType(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return (int)m_MPDescrTab[recNr].AdrTyp;
        }
        public int getQuitIndex(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return (int)m_MPDescrTab[recNr].QuitIndex;
        }
        public String getMPAText(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return ""; }

            // Both coordinates are zero-padded to three digits, so VobX 5 and VobY 12 give
            // "005.012". getMPIndex performs the reverse lookup from such a pair.
            return string.Format("{0:d3}.{1:d3}", getVobX(recNr), getVobY(recNr));
        }

        public String getDescrText(int recNr, int iSprache)
        {
            if (!isRecNrValid(recNr))
            { return ""; }

            if (iSprache < 0)
                iSprache = m_iSprache;

            string tbuf;
            // ENGLISHinDAMM selects GrpTextDE; any other language value selects GrpTextEN. The
            // same choice is made in getFktGrpText, setDescrText and findParamWithDescr.
            if (iSprache == (int)TenLanguage.ENGLISHinDAMM)
            {
                tbuf = m_MPDescrTab[recNr].GrpTextDE;
            }
            else
            { tbuf = m_MPDescrTab[recNr].GrpTextEN; }


            // Drops the five-character function-group prefix that getFktGrpText returns and pads
            // the rest to at least 20 characters. A longer rest is not shortened.
            return tbuf.Substring(5, tbuf.Length - 5).PadRight(20);
        }



        /// <summary>
        /// Returns -1 for an invalid record and 0 otherwise. Only when the language equals
        /// ENGLISHinDAMM is a field written, namely GrpTextDE.
        /// </summary>
        public int setDescrText(int recNr, String szText, int iSprache)
        {
            if (!isRecNrValid(recNr))
            { return -1; }

            if (iSprache < 0)
                iSprache = m_iSprache;

            // The new description is cut or padded to exactly 20 characters, so together with the
            // kept prefix the stored text is 25 characters long.
            if (szText.Length > 20)
            {
                szText = szText.Substring(0, 20);
            }
            szText = szText.PadRight(20, ' ');


            string fktgrptext = "";

            // Masterdaten bleiben unveraendert, deaktiviertes Feld boolean
            {
                if (iSprache == (int)TenLanguage.ENGLISHinDAMM)
                {
                    // The first five characters, the function-group part, are kept, and only the
                    // description after them is replaced.
                    fktgrptext = this.m_MPDescrTab[recNr].GrpTextDE.Substring(0, 5);

                    this.m_MPDescrTab[recNr].GrpTextDE = fktgrptext + szText;
                }
            }
            return 0;

        }


        /// <summary>
        /// returns the FKT GRP TEXT form 5 characters
        /// </summary>
        /// <param name="recNr"></param>
        /// <param name="iSprache"></param>
        /// <returns></returns>
        public String getFktGrpText(int recNr, int iSprache)
        {
            if (!isRecNrValid(recNr))
            { return ""; }

            if (iSprache < 0)
                iSprache = m_iSprache;


            string fkt;
            if (iSprache == (int)TenLanguage.ENGLISHinDAMM)
            {
                fkt = m_MPDescrTab[recNr].GrpTextDE;
            }
            else
            {
                fkt = m_MPDescrTab[recNr].GrpTextEN;
            }
            // The prefix is always the first five characters of the stored group text, which
            // getDescrText skips.
            return fkt.Substring(0, 5);
        }


        /// <summary>
        /// sucht ab _iStartIdx den ersten MP, dessen Beschreibung das Fragment enthaelt (ohne Gross-/Kleinschreibung)
        /// </summary>
        /// <param name="_strMPDescrFragment"></param>
        /// <param name="_iStartIdx"></param>
        /// <param name="_iLanguage"></param>
        /// <returns>Index des MP, -1 wenn nicht gefunden oder keine MPs, -2 bei leerem Fragment, -3 bei ungueltiger Sprache</returns>
        public int findParamWithDescr(string _strMPDescrFragment, int _iStartIdx, int _iLanguage)
        {
            int iFoundIdx = -1;
            // An empty table, or a missing array, gives -1 before the fragment or language is
            // checked.
            if (m_iAnzMPDescr <= 0 || m_MPDescrTab == null || m_MPDescrTab.Length == 0)
            { return -1; }
            if (string.IsNullOrEmpty(_strMPDescrFragment))
            { return -2; }
            // Unlike the other text getters, a language of zero or below is rejected with -3
            // instead of falling back to m_iSprache.
            if (_iLanguage <= 0)
            { return -3; }
            // A start index out of range restarts at 0. The search runs only forward to the end of
            // the table and does not wrap around as getMPIndex does.
            if (_iStartIdx < 0 || _iStartIdx >= m_iAnzMPDescr)
            { _iStartIdx = 0; }

            // Both sides are lower-cased so the match ignores case. The whole group text,
            // including the five-character prefix, is searched.
            string strFragment = _strMPDescrFragment.ToLower();
            for (int iRecNr = _iStartIdx; iRecNr < m_iAnzMPDescr; iRecNr++)
            {
                string strDescr;
                if (_iLanguage == (int)TenLanguage.ENGLISHinDAMM)
                { strDescr = m_MPDescrTab[iRecNr].GrpTextDE; }
                else
                { strDescr = m_MPDescrTab[iRecNr].GrpTextEN; }

                if (strDescr.ToLower().Contains(strFragment))
                {
                    iFoundIdx = iRecNr;
                    break;
                }
            }
            return iFoundIdx;
        }


        public String getMPAGrpText(int recNr, int iSprache)
        {
            if (!isRecNrValid(recNr))
            { return ""; }

            if (iSprache < 0)
                iSprache = m_iSprache;


            // Builds "VVV.YYY", a space, the five-character function group, two spaces and the
            // padded description. Example: "005.012 " + prefix + "  " + text.
            return getMPAText(recNr) + " " + getFktGrpText(recNr, iSprache) + "  " + getDescrText(recNr, iSprache);

        }



        public int getAnzAuswahlTab()
        {
            return m_iAnzAuswahlTab;
        }

        public String getEinheit(int recNr, int iSprache)
        {
            if (!isRecNrValid(recNr))
            { return ""; }

            if (iSprache < 0)
                iSprache = m_iSprache;


            // The unit text follows the same language switch as the group texts.
            if (iSprache == (int)TenLanguage.ENGLISHinDAMM)
            {
                return m_MPDescrTab[recNr].EinheitDE;
            }

            return m_MPDescrTab[recNr].EinheitEN;

        }


        //Spontaninformation aus Message
        /*
        SI, DI, PI, ASDU
        1              AT [TK1]
        2              TK2
        3              TK3
        4              TK4                ASDU
         XX  x        PI                MAD
         x   XX       NEAT             DIZ, MIN, MAX, ?
         X   X           SI#        Z-VIS, Z-PAR, ?
         X              DI#       Z-VIS, Z-PAR, ?

         ALPHA ist out of consideration as original says
        */
        public int getINFin(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return m_MPDescrTab[recNr].INFin;
        }

        public int getINFout(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return m_MPDescrTab[recNr].INFout;
        }

        /// <summary>
        /// getFUNxxx == getTYPxxx 
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns></returns>
        public int getFUNin(int recNr)
        {
            // FUN and TYP name the same stored field, so the getters and setters for each are
            // interchangeable.
            return getTYPin(recNr);
        }

        public int getTYPin(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return m_MPDescrTab[recNr].TYPin;
        }

        public int getFUNout(int recNr)
        {
            return getTYPout(recNr);
        }

        public int getTYPout(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return m_MPDescrTab[recNr].TYPout;
        }

        /// <summary>
        /// setFUNxxx == setTYPxxx 
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns></returns>
        public int setFUNin(int recNr, int _FUNin)
        {
            return setTYPin(recNr, _FUNin);
        }

        public int setTYPin(int recNr, int _FUNin)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            // FUN/TYP and INF values must fit in one byte (0 to 255). Anything else returns -1 and
            // leaves the field unchanged, and an invalid record also returns -1.
            if (_FUNin < 0 || _FUNin > 255)
            {
                return (-1);
            }
            m_MPDescrTab[recNr].TYPin = _FUNin;
            return (0);

        }

        public int setINFin(int recNr, int _INFin)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            if (_INFin < 0 || _INFin > 255)
            {
                return (-1);
            }
            m_MPDescrTab[recNr].INFin = _INFin;
            return (0);
        }

        public int setFUNout(int recNr, int _FUNout)
        {
            return setTYPout(recNr, _FUNout);
        }

        public int setTYPout(int recNr, int _FUNout)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            if (_FUNout < 0 || _FUNout > 255)
            {
                return (-1);
            }
            m_MPDescrTab[recNr].TYPout = _FUNout;
            return (0);

        }

        public int setINFout(int recNr, int _INFout)
        {

            if (!isRecNrValid(recNr))
            { return -1; }
            if (_INFout < 0 || _INFout > 255)
            {
                return (-1);
            }
            m_MPDescrTab[recNr].INFout = _INFout;
            return (0);

        }

        /// <summary>
        /// getMessageType and variants wording:
        ///  - Private Messages  are originated  and   can  be   parameterized  by the user 
        ///  - Compatible Messages are prepared(by parameterization) and   send(as they are) to    other
        ///  - CompatiblePrivat (by Teletyp and IEC-DUI) :
        ///    are only used for Monitor-Direction on TI-Level (maybe better interpreted in SAT/RTU/SUC levels)
        ///    which means one of the upper levels (SUC, USAT) understands these messages, otherwise not compatible (SUC>SAT>RTU)
        /// </summary>
        /// <param name="_recNr"></param>
        /// <returns></returns>
        public TenMsgType getMessageTypeByFUN(int _recNr)
        {
            if (!isRecNrValid(_recNr))
            { return TenMsgType.enUndef; }

            TenMsgType tenMsgType = TenMsgType.enUndef;

            // The incoming ASDU type (RecvDT) and the FUN/INF pair are the only inputs to this
            // classification.
            Int32 tmptest = getRecvDT(_recNr);
            Int32 tmpfun = getFUNin(_recNr);
            Int32 tmpinf = getINFin(_recNr);

            // TI anscheinend falscher ASDU 250 (TeletypB != 2)    
            // im einspeisenden org-Code: ASDU --> AT, TeletypT und TeleypeB wird nicht so durchgesteckt, deshalb RecvDT zur Bestimmung von AT []
            // kleiner workaround, weil ASDU 250 offensichtlich falsche Teletypen-Nummer hat (sollte 255x sein).

            if ((tmpfun == getVobY(_recNr) && tmpinf == getVobX(_recNr)) ||
                (tmptest.IsElementOf<int>(PrivMonitoringDUs)))
            {
                // Private wins first: either FUN and INF equal the record's VobY and VobX
                // coordinates, or the ASDU is in PrivMonitoringDUs. This test runs before any
                // compatibility check.
                tenMsgType = TenMsgType.enPrivate;
            }
            else if (tmpfun.IsElementOf<int>(CompatibleFUN))
            {
                // Otherwise a FUN listed in CompatibleFUN makes the message compatible.
                tenMsgType = TenMsgType.enCompatible;
            }
            else if (tmpfun.IsElementOf<int>(CompatibleFUN) == false 
                  && tmptest.IsElementOf<int>(CompatibleTIMonitoringDir))
            {
                // Otherwise an ASDU listed in CompatibleTIMonitoringDir gives enPrivateCompatTI;
                // all other cases stay enUndef.
                tenMsgType = TenMsgType.enPrivateCompatTI;
            }
            else
            {
                tenMsgType = TenMsgType.enUndef;
            }
            return tenMsgType;
        }


        /// <summary>
        /// analyzing the TlgrTyp element (teletype format) of .ini-files , coming from Z800
        /// </summary>
        /// <param name="_recNr"></param>
        /// <returns></returns>
        public TenMsgType getMessageType(int _recNr)
        {
            // default value = undefined, falls kein Match, oder Funktion nicht aufgerufen wird
            if (!isRecNrValid(_recNr))
            { return TenMsgType.enUndef; }

            TenMsgType enMsgType = TenMsgType.enUndef;

            int iTmpTele = getTlgrTyp(_recNr);
            char szTmpTele = getSponTypeChar(_recNr);

            // The key combines TlgrTyp with the spontaneous-type character. setTlgrTyp therefore
            // changes which m_DictTlgrTypes entry is found.
            TKeyTlgrType tempKey = new TKeyTlgrType(iTmpTele, (Char)szTmpTele); // keiner der Typen hat E im Key
            CRecTlgrTyp structTlgrTyp;
            bool resultFindTlgrCsDMod = this.m_DictTlgrTypes.TryGetValue(tempKey, out structTlgrTyp);


            Int32 tmptst = getRecvDT(_recNr);

            // No dictionary entry means the message type stays undefined.
            if (resultFindTlgrCsDMod == false)
            {
                enMsgType = TenMsgType.enUndef;

            }

            else if (structTlgrTyp.isCompatible() == true)
            {
                // The compatible check is made before the private one, so an entry that reports
                // both is classed as compatible.
                enMsgType = TenMsgType.enCompatible;
            }
            else if (structTlgrTyp.isPrivate() == true)
            {
                // A private entry is refined by the ASDU: types listed in
                // CompatibleTIMonitoringDir become enPrivateCompatTI.
                if (tmptst.IsElementOf(CompatibleTIMonitoringDir))
                {
                    enMsgType = TenMsgType.enPrivateCompatTI;
                }
                else
                {
                    enMsgType = TenMsgType.enPrivate;
                }
            }
            else
            {
                enMsgType = TenMsgType.enUndef;

            }




            return (enMsgType);
        }


        public bool isMPinGIList(int _recNr)
        {
            bool brueck = false;



            // There is no explicit range check here; an invalid record makes the getters supply -1
            // and '-' as the key parts.
            int iTmpTele = getTlgrTyp(_recNr);
            char szTmpTele = getSponTypeChar(_recNr);
            TKeyTlgrType tempKey = new TKeyTlgrType(iTmpTele, szTmpTele);
            CRecTlgrTyp structTlgrTyp;
            if (m_DictTlgrTypes.TryGetValue(tempKey, out structTlgrTyp) == false)
            {
                return brueck;
            }

            // General-interrogation membership is decided entirely by the found CRecTlgrTyp entry;
            // no matching entry gives false.
            brueck = structTlgrTyp.isGIcapable();

            return brueck;
        }

        public int getRecvAT(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return (m_MPDescrTab[recNr].RecvAT);
        }
        public int getRecvDT(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return (m_MPDescrTab[recNr].RecvDT);
        }

        /// <summary>
        /// Changes the ASDU type in memory only. This affects getDPTyp's RecvDT 4 case and both
        /// message-type classifications.
        /// </summary>
        public int setRecvDT(int recNr, int asdu)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            m_MPDescrTab[recNr].RecvDT = asdu;
            return 0;
        }

        public int getSendAT(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return (m_MPDescrTab[recNr].SendAT);
        }
        public int getSendDT(int recNr)
        {
            if (!isRecNrValid(recNr))
            { return -1; }
            return (m_MPDescrTab[recNr].SendDT);
        }

        /// <summary>
        /// Overwrites GrundWert. getDefaultValue returns this field only for address types outside
        /// MAD_DIZ–MAD_LIZ.
        /// </summary>
        public int setDefaultValue(int iRecNr, int lwert)
        {
            if (!isRecNrValid(iRecNr))
            { return -1; }
            m_MPDescrTab[iRecNr].GrundWert = lwert;
            return 0;
        }
        #region MMIText

        /// <summary>
        /// Turns display text back into a number. The input is upper-cased and compared with the
        /// not-measured, blocked and overflow texts in both languages; if none match, it is parsed
        /// as a decimal. A null argument throws at ToUpper.
        /// </summary>
        public decimal getMPValue(string strMPValue)
        {
            decimal dBrueck = 0;
            strMPValue = strMPValue.ToUpper();
            if (strMPValue == this.getMMITextForCheck((int)TenMMIA.NotMeasured, (int)TenLanguage.GERMANinDAMM)
             || strMPValue == this.getMMITextForCheck((int)TenMMIA.NotMeasured, (int)TenLanguage.ENGLISHinDAMM))
            {
                dBrueck = MPA_NOTMEASURED;
            }
            else if (strMPValue == this.getMMITextForCheck((int)TenMMIA.Blocked, (int)TenLanguage.GERMANinDAMM)
             || strMPValue == this.getMMITextForCheck((int)TenMMIA.Blocked, (int)TenLanguage.ENGLISHinDAMM))
            {
                dBrueck = MPA_BLOCKED;
            }
            else if (strMPValue == this.getMMITextForCheck((int)TenMMIA.Overflow, (int)TenLanguage.GERMANinDAMM)
             || strMPValue == this.getMMITextForCheck((int)TenMMIA.Overflow, (int)TenLanguage.ENGLISHinDAMM))
            {
                dBrueck = MPA_OVERFLOW;
            }
            else
            {
                try
                {
                    // Convert.ToDecimal uses the current culture, so the decimal separator it
                    // accepts follows the system settings.
                    dBrueck = System.Convert.ToDecimal(strMPValue);
                }
                catch (Exception)
                {
                    // Any text that cannot be parsed maps to the not-measured marker, so this
                    // method never reports a parse failure to the caller.
                    dBrueck = MPA_NOTMEASURED;
                }
            }

            return dBrueck;
        }
        #endregion
        #region getMPWertText

        // MMITEXT = MessageParameterAnzeigeTEXT wird angezeigt in MessageParameterAnzeige
        // Methoden zur Unterscheidnung ( Ref? Reg? Regel? Anlage?? ) der Text-Datentabelle
        public string getMPWertText(int recNr)
        {
            // The wrapper overloads differ only in the fourth argument (-1 here, 0 for the Ref
            // variants, TenRegterFlag.real for the Reg variants) and in the unit flag. Both text
            // arguments are passed as null.
            return getMPWertText(recNr, null, null, -1, true);
        }
        // wird geschrieben in entweder TblRegte oder TblRegtr !!! (030xxx/031xxx)
        public string getMPWertRefText(int recNr)
        {
            return getMPWertText(recNr, null, null, 0, true);
        }
        /// <summary>
        /// Same as getMPWertRefText(int) but lets the caller choose whether the unit is included.
        /// </summary>
        public string getMPWertRefText(int recNr, bool bWithUnit)
        {
            return getMPWertText(recNr, null, null, 0, bWithUnit);
        }

        /// <summary>
        /// wird geschrieben in  TblRegtr (030xxx)
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns></returns>
        public string getMPWertRegText(int recNr)
        {
            return getMPWertText(recNr, null, null, ((int)TenRegterFlag.real), true); // old = 1
        }

        /// <summary>
        /// wird geschrieben in  TblRegte (031xxx)
        /// </summary>
        /// <param name="recNr"></param>
        /// <returns></returns>
        public string getMPWertRegText(int recNr, bool bWithUnit)
        {
            // Same as the one-argument form but lets the caller choose whether the unit is
            // included.
            return getMPWertText(recNr, null, null, ((int)TenRegterFlag.real), bWithUnit);// old = 1
        }

        #endregion

        #endregion//
        #endregion

    }
}
