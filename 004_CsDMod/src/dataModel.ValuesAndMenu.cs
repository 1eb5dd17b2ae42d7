/*
 * Turns the stored raw values of measurement parameters into display text, checks and stores new
 * raw values together with their undefined flag, and manages the text-parameter table, the
 * data-model text version, a country-code list and a cursor over the menu table. Each parameter is
 * addressed by its running record number, and getDPTyp and getSondNr decide how it is treated. The
 * value and undef flag for that number live in m_ParamWert, which setValue, setValueDef and
 * setValueUndef write and which getMPWertText and the isValue methods read. The menu methods share
 * m_IdxMenuItem: setFirstMenuItem, nextMenuItem or lookupMenuTabIndex position it, and the getMenu
 * accessors read the entry it points to, returning an empty string or MPA_BLOCKED while it is -1.
 */
using System;
using System.Collections.Generic;
using CsDMod.Uti;
using System.Globalization;
using System.Linq;

namespace CsDMod
{
    /// <summary>
    /// Implementierung des DataModels für die Klasse CsDMod.
    /// </summary>
    public partial class dataModel : dataModelInterface
    {
        #region "Öffentliche Methoden des DataModels der Klasse"

        /// <summary>
        ///  Liefert den Displaytext eines MP-Wertes
        /// </summary>
        /// <param name="recNr">Lfd. Index des MensorParameter</param>
        /// <param name="oParamWert">Struktur der aktuelle Wert des MPs als Integer</param>
        /// <param name="oLogik">Struktur eines Logiktab</param>
        /// <param name="iSprache">Index der gewünschten Sprache, wenn -1, dann Sprachmodul verwendet</param>
        /// <param name="bReturnWithUnit">Wenn true, kommt die Einheit mit, sonst nur der reine Value gefolgt von Einheit ohne Blank</param>
        /// <returns>Bei Fehler als string.Empty, sonst Ergebnis des Anzeigetextes</returns>
        public String getMPWertText(int recNr, Object oParamWert, Object oLogik, int iSprache, bool bReturnWithUnit)
        {
            // Stays empty for an invalid record number or an unsupported language, which is how
            // callers detect failure.
            String szWertText = "";

            Int32 iWert;    // Ganzzahlwert
            Int32 hWert;    // Hexwert
            Int32 konfigTabIndex;
            Int32 hilf;
            Int32 index;
            Int32 undef;
            float fWert;
            String szFormat = "0.0";
            Int32 m;
            Double val;
            TLogikTab ptLogikTab;
            // Records only whether a unit is wanted. The date, time, single-value and bitfield
            // branches append a blank plus getEinheit when it differs from eUNichtAnzeigen.
            TeCtrlUnit blankUnit = (bReturnWithUnit ? TeCtrlUnit.eUWTMADDyn : TeCtrlUnit.eUNichtAnzeigen);

            if (!isRecNrValid(recNr))
            {
                return szWertText;
            }

            // A negative language falls back to the model's current m_iSprache. After that only 0
            // and 1 are accepted.
            if (iSprache < 0)
                iSprache = m_iSprache;

            if ((iSprache != 0) &&
                (iSprache != 1))
            {
                return szWertText;
            }

            // SimpleSame
            index = getLogikTabIndex(recNr);

            /* Parameter sind optional, wird der Parameter nicht übergeben,
             * dann wird auf die interne Daten zurückgegriffen */
            if (oParamWert != null)
            {
                // A value passed by the caller overrides the stored one, so a value can be shown
                // before it is written with setValue.
                TParamWert ptvWert = (TParamWert)oParamWert;

                hWert = ptvWert.wert;

                undef = ptvWert.undef;

            }
            else
            {
                // Überprüfung über Anzahl der ParamWert Elemente
                if (m_ParamWert.Count() > 0)
                {
                    hWert = m_ParamWert[recNr].wert;

                    undef = m_ParamWert[recNr].undef;
                }
                else
                {
                    // With neither a caller value nor loaded values, the parameter counts as
                    // undefined and gets MMI text 0 below.
                    hWert = 0;
                    undef = 1;
                }

            }

            if (oLogik != null)
            {
                ptLogikTab = (TLogikTab)oLogik;
            }
            else
            {
                if (index < 0)
                {
                    // An empty logic table, with no items and a null index array, makes the list
                    // cases below fall back to getTextMPA_60_00.
                    ptLogikTab.anzItems = 0;
                    ptLogikTab.aIndex = null;
                    ptLogikTab.aOp = null;
                }
                else
                {
                    ptLogikTab = m_LogikTab[index];
                }
            }
            /*simple_same*/
            if (undef == 1)
            {
                // Checked before any type handling, so an undefined parameter shows MMI text 0
                // whatever its kind. Only undef equal to 1 counts here, while isValueDef treats
                // every value above 0 as undefined.
                szWertText = getMMIText(0, iSprache);
                return szWertText;
            }
            if (isMPDate(recNr))
            {
                if (LOWORD((UInt16)hWert) == MPA_NOTMEASURED)
                    szWertText = getMMIText(2, iSprache);
                else
                {
                    hWert = LOWORD((UInt16)hWert);

                    // Example for hWert 1200: day 1200 % 31 + 1 = 23, month (1200 / 31 = 38) % 12
                    // + 1 = 3, year 1200 / 372 + 97 = 100, which wraps to 0. The result is
                    // "23.03.00".
                    int dd = (hWert % 31) + 1;
                    int mm = ((hWert / 31) % 12) + 1;
                    int yy = (hWert / (12 * 31) + 97);
                    if (yy > 99)
                        yy = yy - 100;
                    DateTime dt = new DateTime(2000 + yy, mm, dd);
                    szWertText = String.Format("{0:dd.MM.yy}", dt);
                    if (blankUnit != TeCtrlUnit.eUNichtAnzeigen)
                        szWertText += " " + getEinheit(recNr, iSprache);
                }
                return szWertText;
            }

            if (isMPTime(recNr))
            {
                if (LOWORD((UInt16)hWert) == MPA_NOTMEASURED)
                    szWertText = getMMIText(2, iSprache);
                else
                {
                    hWert = LOWORD((UInt16)hWert);

                    int mi = hWert % 60;
                    // Example for hWert 615: mi = 15 and hh = 10, shown as "10: 15". The fixed
                    // calendar date only carries the time, and the format puts a blank after the
                    // colon.
                    int hh = hWert / 60;

                    DateTime dt = new DateTime(2013, 9, 1, hh, mi, 0);
                    szWertText = String.Format("{0:HH}: {0:mm}", dt);
                    if (blankUnit != TeCtrlUnit.eUNichtAnzeigen)
                        szWertText += " " + getEinheit(recNr, iSprache);
                }
                return szWertText;
            }

            /* SDF-Nr für Datum */
            if (getSondNr(recNr) == 98)
            {
                // The special-number checks run before the DP-type switch, so these parameters
                // never reach the number formatting. This record supplies iMonth and the next
                // record iDay, but only when that next record carries special number 99. Otherwise
                // both are 0.
                int iMonth = LOWORD((UInt16)hWert);

                int iDay;
                if (getSondNr(recNr + 1) == 99)
                {
                    iDay = LOWORD((UInt16)getValue(recNr + 1));
                }
                else
                {
                    iMonth = 0;
                    iDay = 0;
                }

                // Example with iDay 12345 and iMonth 67: the parts are 12, 345, 6 and 7, giving
                // "12.345006.7". D1 does not truncate, so 12 stays "12".
                szWertText = String.Format("{0:D1}.{1:D3}{2:D3}.{3:D1}", (iDay / 1000),
                    (iDay % 1000), (iMonth / 10), (iMonth % 10));

                return szWertText;
            }

            /* SDF-Nr für Datum */
            if (getSondNr(recNr) == 97)
            {
                int iMin = LOWORD((UInt16)hWert);

                int iHour;
                if (getSondNr(recNr + 1) == 96)
                {
                    iHour = LOWORD((UInt16)getValue(recNr + 1));
                }
                else
                {
                    iMin = 0;
                    iHour = 0;
                }

                // Example with iMin 5 and iHour 12: the result is "00050012". Without the partner
                // record it is "00000000".
                szWertText = String.Format("{0:D4}{1:D4}", iMin, iHour);

                return szWertText;
            }

            /* SDF-Nr für IP-Adresse */
            if (getSondNr(recNr) == 700)
            {
                int hh, mm, ss;

                hh = 0;
                mm = 0;
                ss = 0;

                iWert = LOWORD((UInt16)hWert);

                if (getSondNr(recNr + 1) == 701)
                {
                    hh = LOWORD((UInt16)getValue(recNr + 1));
                }
                if (getSondNr(recNr + 2) == SOND_IPADR_3)
                {
                    mm = LOWORD((UInt16)getValue(recNr + 2));
                }
                if (getSondNr(recNr + 3) == SOND_IPADR_4)
                {
                    ss = LOWORD((UInt16)getValue(recNr + 3));
                }
                szWertText = String.Format("{0:d}.{1:d}.{2:d}.{3:d}", iWert, hh, mm, ss);

                return szWertText;
            }

            /* SDF-Nr für serielle Nummer HW-Version für NP20 */
            if (getSondNr(recNr) == SOND_P20_DEVTYP_1)
            {
                szWertText = "";
                iWert = LOWORD((UInt16)hWert);
                // Each word contributes its low byte and then its high byte in decimal, without
                // padding, so 0x0203 gives "32". The digits of each following record are put in
                // front, so the last record's bytes come first.
                szWertText = String.Format("{0:D}{1:D}", LOBYTE((UInt16)iWert), HIBYTE((UInt16)iWert));

                if (getSondNr(recNr + 1) == SOND_P20_DEVTYP_2)
                {
                    iWert = LOWORD((UInt16)getValue(recNr + 1));
                    szWertText = String.Format("{0:D}{1:D}", LOBYTE((UInt16)iWert), HIBYTE((UInt16)iWert)) + szWertText;
                }
                if (getSondNr(recNr + 2) == SOND_P20_DEVTYP_3)
                {
                    iWert = LOWORD((UInt16)getValue(recNr + 2));
                    szWertText = String.Format("{0:D}{1:D}", LOBYTE((UInt16)iWert), HIBYTE((UInt16)iWert)) + szWertText;
                }

                return szWertText;
            }

            /* SDF-Nr für serielle Nummer FREIG-Version für NP20 */
            if (getSondNr(recNr) == SOND_P20_FREF_1)
            {
                szWertText = "";
                iWert = LOWORD((UInt16)hWert);
                // The same byte-pair scheme as above, over only two records.
                szWertText = String.Format("{0:D}{1:D}", LOBYTE((UInt16)iWert), HIBYTE((UInt16)iWert));

                if (getSondNr(recNr + 1) == SOND_P20_FREF_2)
                {
                    iWert = LOWORD((UInt16)getValue(recNr + 1));
                    szWertText = String.Format("{0:D}{1:D}", LOBYTE((UInt16)iWert), HIBYTE((UInt16)iWert)) + szWertText;
                }

                return szWertText;
            }

            /* SDF-Nr für serielle Nummer SW-Version für NP20 */
            if (getSondNr(recNr) == SOND_P20_SWVERSION)
            {
                szWertText = "";
                iWert = LOWORD((UInt16)hWert);
                // The tens part comes first, then a letter counted from 'A' by the last digit. For
                // example, 123 gives "12.D" because 'A' + 3 is 'D'.
                szWertText = String.Format("{0:D1}.{1}", (iWert / 10), (char)((iWert % 10) + (int)'A'));

                return szWertText;
            }

            // Reset here because the cases below build their own format string.
            hilf = 0;
            szFormat = "0.";
            konfigTabIndex = getDPTyp(recNr);   // Index in TAB_TEXT
            switch (konfigTabIndex)
            {
                case 1: //EINZELWERT
                case 8: // EINZELWERT_SYS
                    iWert = LOWORD((UInt16)hWert);
                    // The three marker values are recognised only when the parameter description
                    // allows them. Otherwise the raw marker is formatted as an ordinary number.
                    if ((iWert == MPA_BLOCKED) && isAllowedMPBlocked(recNr))
                    {
                        szWertText = getMMIText(1, iSprache);
                        return szWertText;
                    }

                    if ((iWert == MPA_OVERFLOW) && isAllowedMPOverflow(recNr))
                    {
                        szWertText = getMMIText(3, iSprache);
                        return szWertText;
                    }

                    if ((iWert == MPA_NOTMEASURED) && isAllowedMPNotMeasured(recNr))
                    {
                        szWertText = getMMIText(2, iSprache);
                        return szWertText;
                    }

                    hilf = getNachkomma(recNr);
                    // internToVob scales and rounds the raw value. The format gets one "0" per
                    // decimal place, so 2 places give "0.00" and 3.14159 becomes "3.14". ToString
                    // uses the current culture, so the decimal separator depends on it.
                    val = internToVob(recNr, hWert);

                    szFormat = "0.";
                    for (m = 0; m < hilf; m++)
                    {
                        szFormat += "0";
                    }
                    szWertText = val.ToString(szFormat);
                    if (blankUnit != TeCtrlUnit.eUNichtAnzeigen)
                        szWertText += " " + getEinheit(recNr, iSprache);
                    break;

                case 2: //Auswahl_Einzel
                case 7: //Auswahl_Einzel_sys
                    iWert = LOWORD((UInt16)hWert);
                    // A value outside TabStart..TabEnd gives MMI text 0. Otherwise the value
                    // itself addresses the selection-table entry.
                    if (iWert < getTabStart(recNr) || iWert > getTabEnd(recNr))
                    {
                        szWertText = getMMIText(0, iSprache);
                        return szWertText;
                    }

                    szWertText = getAuswahlTabText(iWert, iSprache);
                    break;

                case 3: //Auswahl_Execute
                    iWert = LOWORD((UInt16)hWert);

                    if (iWert < getTabStart(recNr) || iWert > getTabEnd(recNr))
                    {
                        szWertText = getMMIText(0, iSprache);
                        return szWertText;
                    }

                    // The selection entry is mapped to a configuration index. The 60_00 and 61_00
                    // entries get fixed texts, and anything else is shown as a 5-character group,
                    // a blank and a 20-character description.
                    konfigTabIndex = getKonfigTabIndex(iWert);

                    if (konfigTabIndex == getIndexMPA_60_00())
                    {
                        szWertText = getTextMPA_60_00(iSprache);
                        return szWertText;
                    }
                    if (konfigTabIndex == getIndexMPA_61_00())
                    {
                        szWertText = getTextMPA_61_00(iSprache);
                        return szWertText;
                    }

                    String fktGrp;
                    String descrText;
                    // Substring requires a group text of at least 5 characters and a description
                    // of at least 20. Shorter texts throw ArgumentOutOfRangeException.
                    fktGrp = getFktGrpText(konfigTabIndex, iSprache).Substring(0, 5).PadLeft(5, ' ');
                    descrText = getDescrText(konfigTabIndex, iSprache).Substring(0, 20).PadRight(20, ' ');
                    szWertText = String.Format("{0} {1}", fktGrp, descrText);
                    break;

                case 4: //Auswahl_Liste
                case 5: // Auswahl_Liste_sys
                case 9: // frei verwendbar, jedoch ohne Kennlinienberechnung als Auswahl_Liste_sys
                    // Only the first logic-table entry is shown, mapped through getKonfigTabIndex
                    // like the execute case. szMORETEXT marks that more entries exist.
                    if (ptLogikTab.anzItems > 0 && ptLogikTab.aIndex != null)
                    {
                        konfigTabIndex = ptLogikTab.aIndex[0];
                        konfigTabIndex = getKonfigTabIndex(konfigTabIndex);
                        fktGrp = getFktGrpText(konfigTabIndex, iSprache).Substring(0, 5).PadLeft(5, ' ');
                        descrText = getDescrText(konfigTabIndex, iSprache).Substring(0, 20).PadRight(20, ' ');
                        szWertText = String.Format("{0} {1}", fktGrp, descrText);
                        if (ptLogikTab.anzItems > 1)
                        {
                            szWertText += szMORETEXT;
                        }
                    }
                    else
                    {
                        szWertText = getTextMPA_60_00(iSprache);
                    }
                    break;

                case 6: //Bitfeld
                    // Unlike the single-value case, only the not-measured marker is recognised
                    // here. The number shown is the whole hWert, not just its low word, and has no
                    // VOB scaling.
                    if ((isAllowedMPNotMeasured(recNr)) && (LOWORD((UInt16)hWert) == MPA_NOTMEASURED))
                    {
                        szWertText = getMMIText(2, iSprache);
                        return szWertText;
                    }

                    fWert = (float)hWert;
                    hilf = getNachkomma(recNr);
                    szFormat = "0.";
                    for (m = 0; m < hilf; m++)
                    {
                        szFormat += "0";
                    }
                    szWertText = fWert.ToString(szFormat);
                    if (blankUnit != TeCtrlUnit.eUNichtAnzeigen)
                        szWertText += " " + getEinheit(recNr, iSprache);
                    break;

                case 10: // AUSWAHL_LISTE_SYS_BIT
                    iWert = LOWORD((UInt16)hWert);
                    szWertText = "";
                    Int32 a, bitMask;
                    // Bit a stands for selection entry TabStart + a, and cnt is the number of
                    // entries. With TabStart 10, TabEnd 13 and iWert 0x4, entry 12 is shown. With
                    // 0x6, entry 11 is shown plus szMORETEXT, and the loop stops at the second set
                    // bit.
                    Int32 cnt = getTabEnd(recNr) - getTabStart(recNr) + 1;
                    for (a = 0; a < cnt; a++)
                    {
                        bitMask = 1 << a;
                        if ((iWert & bitMask) != 0)
                        {
                            if (szWertText.Length == 0)
                            {
                                // wir gehen direkt zum PID
                                szWertText = getAuswahlTabText(a + getTabStart(recNr));
                            }
                            else
                            {
                                szWertText += szMORETEXT;
                                break;
                            }
                        }
                    }
                    // With no bit set, the fixed 60_00 text is shown.
                    if (szWertText.Length == 0)
                    {
                        szWertText = getTextMPA_60_00(iSprache);
                    }
                    break;

                // 20.03.2013: neuer Fall für TextMP
                case 11: // Text_MP
                    szWertText = "";
                    // getTextMPValue pads the text to 20 characters. A negative result means no
                    // valid table index, and MMI text 0 is shown instead.
                    if (getTextMPValue(recNr, ref szWertText) < 0)
                        szWertText = getMMIText(0, iSprache);
                    break;

                default:
                    // DP types without a case show MMI text 0.
                    szWertText = getMMIText(0, iSprache);
                    return szWertText;
            }

            return szWertText;
        }

        /// <summary>
        /// Liefert den Textwert des Textwertparameters 
        /// </summary>
        /// <param name="recNr">FUMSRecordNumber</param>
        /// <param name="szText">
        /// Aktueller Mensorparameterwert als Referenz, wobei bei Nicht-Erfolg
        /// der Wert "" geliefert wird
        /// </param>
        /// <returns>
        /// Gibt 0 zurueck, wenn die Methode erfolgreich war, sonst < 0
        /// </returns>
        public int getTextMPValue(int recNr, ref string szText)
        {
            Int32 textMPIndex;
            Int32 iRet = -1;

            // A null reference is rejected without being changed.
            if (szText == null)
            {
                return iRet;
            }

            // The index comes from the parameter's current stored value, see getTextMPIndex.
            textMPIndex = getTextMPIndex(recNr);

            if (textMPIndex < 0)
            {
                szText = "";
                iRet = -1;
            }
            else
            {
                szText = m_TextMPTab[textMPIndex].text;
                iRet = 0;
            }
            // Padding runs on success and on failure, so a failed lookup leaves 20 blanks in
            // szText and not an empty string.
            szText = szText.PadRight(20);

            return iRet;
        }

        /// <summary>
        /// Liefert den Textwert des Textwertparameters 
        /// </summary>
        /// <param name="recNr">FUMSRecordNumber</param>
        /// <param name="szText">
        /// Aktueller Mensorparameterwert als Referenz, bei Null wird der Wert nicht gesetzt
        /// und der Parameter wird als nicht definiert gesetzt
        /// </param>
        /// <returns>
        /// Gibt 0 zurueck, wenn die Methode erfolgreich war, sonst < 0
        /// </returns>
        public int setTextMPValue(int recNr, ref string szText)
        {
            Int32 textMPIndex;

            // The parameter must already hold a valid table index in its value, because only the
            // table entry is overwritten here.
            textMPIndex = getTextMPIndex(recNr);

            if (textMPIndex < 0)
            {
                return -1;
            }

            if (szText != null)
            {
                // Longer texts are kept whole, since only padding is applied. Through ref, the
                // caller's variable also receives the padded string.
                szText = szText.PadRight(20);
                m_TextMPTab[textMPIndex].text = szText;
                // String wird von MFTool nicht auf 20 Zeichen verlängert, also hier.

                setValueDef(recNr);
                return 0;
            }
            else
            {
                // setValueUndef leaves the value of a TEXT_MP parameter untouched, so the table
                // index survives a null text.
                setValueUndef(recNr);
                return -1;
            }

        }

        /// <summary>
        /// Liefert den Index des TextMPTab-Textes
        /// </summary>
        /// <param name="recNr">Lfd. Index des MensorParameter</param>
        /// <returns>
        /// Gibt -1 zurueck, wenn der Index nicht kein Textwertparameter ist.
        /// Sonst Index des Texteintrages im TextMPTab
        /// </returns>
        public int getTextMPIndex(int recNr)
        {
            Int32 textMPIndex;
            if (!isRecNrValid(recNr))
            {
                return -1;
            }

            if (getDPTyp(recNr) != (int)ETI.TEXT_MP)
            {
                return -1;
            }

            // The low word of the stored value is the index into m_TextMPTab. It counts only when
            // the table is loaded and the index is below m_iAnzTextMPTab.
            textMPIndex = (int)LOWORD((UInt16)m_ParamWert[recNr].wert);
            if (m_TextMPTab != null)
            {
                if (textMPIndex < m_iAnzTextMPTab)
                {
                    return textMPIndex;
                }
            }

            return -1;
        }

        /// <summary>
        /// prüft ob in den geöffneten Tabellen ein Execute-Command Block vorhanden ist
        /// </summary>
        /// <param name="recNr">lfd Index des mp der als TYP 10 abfragt wird.</param>
        /// <returns></returns>
        public bool hasExecuteCommandTable(int recNr)
        {
            // An invalid record number answers false rather than failing.
            if (!isRecNrValid(recNr))
                return false;
            if (getTabEnd(recNr) - getTabStart(recNr) == 1)
                return false; // Execute Commands haben immmer nur einen Tabelleneintrag (doNotExecute, Execute)
            // The 'off' text is the first and the 'on' text the last entry of recNr's selection
            // table (reference texts, language 0).
            string execCmdOff = getAuswahlTabText(getTabStart(recNr), 0);
            string execCmdOn = getAuswahlTabText(getTabEnd(recNr), 0);
            // Both texts are compared against fixed, blank-padded reference strings of language 0
            // by substring, so the padding must match exactly.
            if (execCmdOff.Contains("don't execute       ")
                && execCmdOn.Contains("execute             "))
                return true;
            return false;
        }
        #region getTextMPTab

        /// <summary>
        /// Liefert den Textwert des Textwertparameters 
        /// </summary>
        /// <param name="index">Laufender Index des Eintrags in der Tabelle</param>
        /// <param name="szText">
        /// Aktueller Mensorparameterwert als Referenz, wobei bei Nicht-Erfolg
        /// der Wert "" geliefert wird
        /// </param>
        /// <returns>
        /// Gibt 0 zurueck, wenn die Methode erfolgreich war, sonst < 0
        /// </returns>
        public int getTextMPTab(int index, ref string szText)
        {
            // Returns the stored text unchanged. A text written through setTextMPTab is 256
            // characters long.
            if (index < 0 || (index >= m_iAnzTextMPTab) || szText == null)
            {
                return -1;
            }
            szText = m_TextMPTab[index].text;
            return 0;
        }

        #endregion getTextMPTab


        #region setTextMPTab

        /// <summary>
        /// Setzt den Textwert des Eintrages in den Textwertparameter TextMPTab
        /// </summary>
        /// <param name="index">Laufender Index des Eintrags in der Tabelle</param>
        /// <param name="szText">
        /// Aktueller Mensorparameterwert als Referenz, wobei bei Nicht-Erfolg
        /// der Wert "" geliefert wird
        /// </param>
        /// <returns>
        /// Gibt 0 zurueck, wenn die Methode erfolgreich war, sonst < 0
        /// </returns>
        public int setTextMPTab(int index, ref string szText)
        {
            if (index < 0 || (index >= m_iAnzTextMPTab) || szText == null)
            {
                return -1;
            }
            // The text is cut to 20 characters and then padded to 256. For example, "ABC" is
            // stored as "ABC" followed by 253 blanks. Through ref, the caller's variable also
            // receives the padded string.
            if (szText.Length > 20)
                szText = szText.Substring(0, 20);
            szText = szText.PadRight(256, ' ');
            m_TextMPTab[index].text = szText;

            return 0;
        }


        #endregion setTextMPTab


        #region setDefaultValueExt
        public int setDefaultValueExt(Int32 iRecNr, Byte[] bReadBuf, Int32 iBufSize)
        {
            if (iBufSize > 1024)
            {
                return -1;
            }
            if (iRecNr <= getAnzMP())
            {
            }

            return -1;
        }
        #endregion


        #region isValueBlocked
        public bool isValueBlocked(int iRecNr)
        {
            // True only for a valid record whose description allows the blocked marker and whose
            // current low word equals MPA_BLOCKED.
            if (!isRecNrValid(iRecNr))
            {
                return false;
            }
            long hWert = getValue(iRecNr);
            if (isAllowedMPBlocked(iRecNr) && (UInt16)LOWORD((UInt16)hWert) == MPA_BLOCKED)
            {
                return true;
            }
            return false;
        }
        #endregion


        #region isValueOverflow
        public bool isValueOverflow(int iRecNr)
        {
            // Follows the same scheme as isValueBlocked, with the overflow permission and marker.
            if (!isRecNrValid(iRecNr))
            {
                return false;
            }
            long hWert = getValue(iRecNr);
            if (isAllowedMPOverflow(iRecNr) && (UInt16)LOWORD((UInt16)hWert) == MPA_OVERFLOW)
            {
                return true;
            }
            return false;
        }
        #endregion


        #region isValueNotMeasured
        public bool isValueNotMeasured(int iRecNr)
        {
            // Follows the same scheme as isValueBlocked, with the not-measured permission and
            // marker.
            if (!isRecNrValid(iRecNr))
            {
                return false;
            }
            long hWert = getValue(iRecNr);
            if (isAllowedMPNotMeasured(iRecNr) && LOWORD((UInt16)hWert) == MPA_NOTMEASURED)
            {
                return true;
            }
            return false;
        }
        #endregion


        #region isValueDefined
        /// <summary>
        /// Prüft, ob der aktuelle Wert innerhalb der Valuegrenzen ist.
        /// (In C identisch von isValueDefined auf isValueDef gemappt).
        /// </summary>
        /// <param name="iRecNr">Record des MensorParameter</param>
        /// <returns>
        /// Gibt False zurueck, wenn der Wert außerhalb liegt oder nicht gültig ist.
        /// </returns>
        public bool isValueDefined(int iRecNr)
        {
            // Only forwards to isValueDef, so both give the same answer.
            return isValueDef(iRecNr);
        }
        #endregion


        #region isValueDef
        /// <summary>
        /// Prüft, ob der aktuelle Wert innerhalb der Valuegrenzen ist.
        /// </summary>
        /// <param name="recNr">Record des MensorParameter</param>
        /// <returns>
        /// Gibt False zurueck, wenn der Wert außerhalb liegt oder nicht gültig ist.
        /// </returns>
        public bool isValueDef(int recNr)
        {

            if (!isRecNrValid(recNr))
            {
                return false;
            }
            // An undef of 0 or below counts as defined. setValueDef writes 0 and setValueUndef
            // writes 1.
            return (m_ParamWert[recNr].undef <= 0);
        }
        #endregion


        #region setValue
        /// <summary>
        /// Setzt den aktuellen Wert eines Parameters
        /// </summary>
        /// <param name="recNr">Record des MensorParameter</param>
        /// <param name="lWert">Wert des einzutragenden Parameters</param>
        /// <returns>
        /// Gibt 0 zurueck, wenn die Methode erfolgreich war, sonst < 0
        /// </returns>
        public Int32 setValue(int recNr, long lWert)
        {
            Int32 konfigTabIndex;
            if (!isRecNrValid(recNr))
            {
                return -1;
            }

            // Starts as true, so DP types without a case in the switch are stored without a range
            // check.
            bool inside = true;
            // gültige Wertebereich überprüfen
            konfigTabIndex = getDPTyp(recNr);
            switch (konfigTabIndex)
            {
                case 1:		//EINZELWERT
                case (int)ETI.BITFELD:
                case 8:		//EINZELWERT_SYS frei zugänglich

                    // A marker value passes only when the description allows it. Otherwise the
                    // value goes through the ordinary min/max check below.
                    if (isAllowedMPBlocked(recNr) && (UInt16)LOWORD((UInt16)lWert) == MPA_BLOCKED)
                    {
                        //ok
                    }
                    else
                    if (isAllowedMPOverflow(recNr) && (UInt16)LOWORD((UInt16)lWert) == MPA_OVERFLOW)
                    {
                        //ok
                    }
                    else
                    if (isAllowedMPNotMeasured(recNr) && (UInt16)LOWORD((UInt16)lWert) == MPA_NOTMEASURED)
                    {
                        //ok
                    }
                    else
                    // OBUS Hack 
                    if(konfigTabIndex == (int)ETI.BITFELD || getMPATyp(recNr) == 4) // Wenn OBUS das Statusregister liest kommt da 0x00F0
                    {
                        //ok
                    }
                    else
                    if (lWert < getMin(recNr) || lWert > getMax(recNr))
                    {
                        inside = false;
                    }
                    break;
                case (int)ETI.AUSWAHL_EINZEL:	//Auswahl_Einzel
                case (int)ETI.AUSWAHL_COM:	//Auswahl_Execute, auch mit Tabellen
                case (int)ETI.AUSWAHL_EINZEL_SYS:	//Auswahl_Einzel_SYS
                    // For selection types, the value is an index into the selection table and must
                    // lie within TabStart..TabEnd, both ends included.
                    if (lWert < m_MPDescrTab[recNr].TabStart || lWert > m_MPDescrTab[recNr].TabEnd)
                    {
                        inside = false;
                    }
                    break;
                case (int)ETI.AUSWAHL_LISTE:	//Auswahl_Liste entspricht d_Muss in PC-Variante
                case (int)ETI.AUSWAHL_LISTE_SYS:	//Auswahl_Liste_SYS
                case (int)ETI.ETI9:	// frei verwendbar, jedoch ohne Kennlinienberechnung als Auswahl_Liste_sys
                    // List, bit-list and text types are not range-checked here.
                    inside = true;
                    break;
                case (int)ETI.AUSWAHL_LISTE_SYS_BIT:
                    inside = true;
                    break;
                case (int)ETI.TEXT_MP:
                    inside = true;
                    break;

                default:
                    break;
            }
            if (inside)
            {
                // In C#'s default unchecked context the cast keeps only the low 32 bits of lWert.
                m_ParamWert[recNr].wert = (Int32)lWert;
                setValueDef(recNr);
                return 0;
            }
            else
            {
                // A rejected value resets the parameter to getDefaultValue and marks it undefined.
                // For types other than list and text, setValueUndef then overwrites the value with
                // GrundWert.
                m_ParamWert[recNr].wert = getDefaultValue(recNr);
                setValueUndef(recNr);
                return -1;
            }
        }
        #endregion


        #region setValueDef
        public void setValueDef(int recNr)
        {
            if (!isRecNrValid(recNr))
            {
                return;
            }

            if (m_ParamWert == null)
            {
                return;
            }

            // Only the flag is cleared, and the stored value is left as it is.
            m_ParamWert[recNr].undef = 0;
        }
        #endregion


        #region setValueUndef
        /// <summary>
        /// undef ist TRUE. Wert auf Default setzen.
        /// </summary>
        public void setValueUndef(int recNr)
        {
            Int32 defaultValue;

            if (!isRecNrValid(recNr)
                || m_ParamWert == null)
            {
                return;
            }

            // Marks the parameter undefined first. Display calls then show MMI text 0 until
            // setValue or setValueDef succeeds.
            m_ParamWert[recNr].undef = 1;

            int iDPTyp = getDPTyp(recNr);
            // List and TEXT_MP parameters keep their current value. For TEXT_MP that value is the
            // table index read by getTextMPIndex, and all other types fall back to GrundWert.
            if (iDPTyp != (int)ETI.AUSWAHL_LISTE_SYS && iDPTyp != (int)ETI.AUSWAHL_LISTE
                && iDPTyp != (int)ETI.ETI9 && iDPTyp != (int)ETI.TEXT_MP)
            {
                defaultValue = m_MPDescrTab[recNr].GrundWert;
                m_ParamWert[recNr].wert = defaultValue;
            }
        }
        #endregion


        #region internToVob
        /// <summary>
        ///  Umrechnung Byte -> VOB
        /// </summary>
        /// <param name="recNr">Lfd. Index des MensorParameter</param>
        /// <param name="iRohwert">aktueller Rohwert des Mensor-Parameters</param>
        /// <returns>
        /// Double-Wert des Rohwertes
        /// </returns>
        public double internToVob(int recNr, int iRohwert)
        {
            double result;
            if (!isRecNrValid(recNr))
            {
                // NaN rather than 0, so an invalid record cannot be mistaken for a real value.
                return Double.NaN;
            }

            double masterVob = getMasterVob(recNr);

            // By precedence, VobOff is added to VobMult / SKAL_FAKTOR before the raw value is
            // multiplied, and the product is divided by masterVob twice. With a ratio of 0.5,
            // VobOff 0, masterVob 1 and a raw value of 7, the result is 3.5.
            result = (double)iRohwert * (m_MPDescrTab[recNr].VobMult / (SKAL_FAKTOR) + m_MPDescrTab[recNr].VobOff) / masterVob / masterVob;
            // Math.Round without a MidpointRounding argument rounds midpoints to the even digit at
            // getNachkomma decimal places.
            return Math.Round(result, getNachkomma(recNr));    //rounded

        }
        /// <summary>
        /// Umrechnung Byte -> VOB
        /// </summary>
        /// <param name="iRecNr">Lfd. Index des MensorParameter</param>
        /// <param name="lRohwert">aktueller Rohwert des Mensor-Parameters</param>
        /// <returns>
        /// Double-Wert des Rohwertes
        /// </returns>
        public double internToVob(int iRecNr, long lRohwert)
        {
            // In the default unchecked context the cast keeps the low 32 bits of the long.
            return internToVob(iRecNr, (int)lRohwert);
        }
        #endregion


        #region getTextVersionDMod
        /// <summary>
        /// liefert die Textversion des Datamodels
        /// </summary>
        /// <returns>
        /// Aktuelle Textversionsstring
        /// </returns>
        public String getTextVersionDMod()
        {
            // The version is stored as an ordinary parameter found by its XY_TEXTVERSDM
            // coordinates. "000" pads to three digits, so 7 becomes "007".
            int iMPIndex = getMPIndex(XY_TEXTVERSDM[0], XY_TEXTVERSDM[1]);
            return getValue(iMPIndex).ToString("000");
        }
        #endregion

        #region InkrementTextVersion
        /// <summary>
        /// Computes the next version string from the one given, without storing anything.
        /// </summary>
        public String InkrementTextVersion(String strVersion)
        {
            if (String.IsNullOrEmpty(strVersion))
            {
                return "000";
            }

            // Convert.ToInt32 throws FormatException for text that is not a number.
            int newVersion = Convert.ToInt32(strVersion);

            int iMPIndex = getMPIndex(XY_TEXTVERSDM[0], XY_TEXTVERSDM[1]);
            int iMPMax = getMax(iMPIndex);

            // The count wraps at the parameter's maximum and skips 0. With a maximum of 999, "998"
            // becomes 0 and then 1, giving "001", while "005" gives "006".
            newVersion = (newVersion+1) % iMPMax;

            if (newVersion == 0)
                newVersion = (newVersion+1) % iMPMax;

            return newVersion.ToString("000");
        }

        #endregion

        #region setTextVersionDMod
        /// <summary>
        /// setzt die Textversion des Datamodels
        /// </summary>
        /// <param name="strVersion">
        /// Textversionsstring
        /// </param>
        /// <returns>
        /// 0 = erfolgreich, -1 = Fehler
        /// </returns>
        public Int32 setTextVersionDMod(String strVersion)
        {
            if (String.IsNullOrEmpty(strVersion))
            {
                // An empty or null version is written as "000".
                strVersion = "000";
            }
            int iMPIndex = getMPIndex(XY_TEXTVERSDM[0], XY_TEXTVERSDM[1]);

            long value = Convert.ToInt64(strVersion);

            // setValue applies the parameter's range check. On rejection it has already reset the
            // parameter and marked it undefined, and its -1 is passed on.
            int iRet = setValue(iMPIndex, value);
            if (iRet == 0)
            {
                // Only after the value is accepted are the cached string and the parameter's
                // default value updated, so the cached string and the stored value change
                // together.
                m_strTextVersDMod = strVersion;
                setDefaultValue(iMPIndex, (Int32)value);
            }
            return iRet;
        }
        #endregion


        #region getMPIndexTextversion
        public int getMPIndexTextversion()
        {
            // Resolves the same coordinates that the text-version methods use.
            return getMPIndex(XY_TEXTVERSDM[0], XY_TEXTVERSDM[1]);
        }
        #endregion


        public void assignCountryCodes()
        {
            // Replaces CountryCodes with 24 entries on each call. Each entry holds the integer
            // code searched by getIndexOfLanguage, a key character ('0'–'9', then 'a'–'n'), the
            // .NET region display name, the English culture name, the native region name and a
            // German label. The array order defines the indexes that getIndexOfLanguage returns,
            // and a culture name unknown to .NET makes the constructors throw.
            CountryCodes = new CountryCodeItems[]{
                new CountryCodeItems ( (int)49, '0', (new RegionInfo("de-DE")).DisplayName, (new CultureInfo("de-DE")).EnglishName, (new RegionInfo("de-DE")).NativeName, "Deutsch" ),
                new CountryCodeItems ( (int)22, '1', (new RegionInfo("en-GB")).DisplayName, (new CultureInfo("en-GB")).EnglishName, (new RegionInfo("en-GB")).NativeName, "Englisch" ),
                new CountryCodeItems ( (int)33, '2', (new RegionInfo("fr-FR")).DisplayName, (new CultureInfo("fr-FR")).EnglishName, (new RegionInfo("fr-FR")).NativeName, "Französisch" ),
                new CountryCodeItems ( (int)34, '3', (new RegionInfo("es-ES")).DisplayName, (new CultureInfo("es-ES")).EnglishName, (new RegionInfo("es-ES")).NativeName, "Spanisch" ),
                new CountryCodeItems ( (int)48, '4', (new RegionInfo("pl-PL")).DisplayName, (new CultureInfo("pl-PL")).EnglishName, (new RegionInfo("pl-PL")).NativeName, "Polnisch" ),
                new CountryCodeItems ( (int)7, '5', (new RegionInfo("ru-RU")).DisplayName, (new CultureInfo("ru-RU")).EnglishName, (new RegionInfo("ru-RU")).NativeName, "Russisch" ),
                new CountryCodeItems ( (int)86, '6', (new RegionInfo("zh-CN")).DisplayName, (new CultureInfo("zh-CN")).EnglishName, (new RegionInfo("zh-CN")).NativeName, "Chinesisch" ),
                new CountryCodeItems ( (int)351, '7', (new RegionInfo("pt-PT")).DisplayName, (new CultureInfo("pt-PT")).EnglishName, (new RegionInfo("pt-PT")).NativeName, "Portugiesisch" ),
                new CountryCodeItems ( (int)31, '8', (new RegionInfo("nl-NL")).DisplayName, (new CultureInfo("nl-NL")).EnglishName, (new RegionInfo("nl-NL")).NativeName, "Niederländisch" ),
                new CountryCodeItems ( (int)39, '9', (new RegionInfo("it-IT")).DisplayName, (new CultureInfo("it-IT")).EnglishName, (new RegionInfo("it-IT")).NativeName, "Italienisch" ),
                new CountryCodeItems ( (int)40, 'a', (new RegionInfo("ro-RO")).DisplayName, (new CultureInfo("ro-RO")).EnglishName, (new RegionInfo("ro-RO")).NativeName, "Rumänisch" ),
                new CountryCodeItems ( (int)45, 'b', (new RegionInfo("da-DK")).DisplayName, (new CultureInfo("da-DK")).EnglishName, (new RegionInfo("da-DK")).NativeName, "Dänisch" ),
                new CountryCodeItems ( (int)46, 'c', (new RegionInfo("sv-SE")).DisplayName, (new CultureInfo("sv-SE")).EnglishName, (new RegionInfo("sv-SE")).NativeName, "Schwedisch" ),
                new CountryCodeItems ( (int)47, 'd', (new RegionInfo("nn-NO")).DisplayName, (new CultureInfo("nn-NO")).EnglishName, (new RegionInfo("nn-NO")).NativeName, "Norwegisch" ),
                new CountryCodeItems ( (int)90, 'e', (new RegionInfo("tr-TR")).DisplayName, (new CultureInfo("tr-TR")).EnglishName, (new RegionInfo("tr-TR")).NativeName, "Türkisch" ),
                new CountryCodeItems ( (int)36, 'f', (new RegionInfo("hu-HU")).DisplayName, (new CultureInfo("hu-HU")).EnglishName, (new RegionInfo("hu-HU")).NativeName, "Ungarisch" ),
                new CountryCodeItems ( (int)358, 'g', (new RegionInfo("fi-FI")).DisplayName, (new CultureInfo("fi-FI")).EnglishName, (new RegionInfo("fi-FI")).NativeName, "Finnisch" ),
                new CountryCodeItems ( (int)359, 'h', (new RegionInfo("bg-BG")).DisplayName, (new CultureInfo("bg-BG")).EnglishName, (new RegionInfo("bg-BG")).NativeName, "Bulgarisch" ),
                new CountryCodeItems ( (int)385, 'i', (new RegionInfo("hr-HR")).DisplayName, (new CultureInfo("hr-HR")).EnglishName, (new RegionInfo("hr-HR")).NativeName, "Kroatisch" ),
                new CountryCodeItems ( (int)380, 'j', (new RegionInfo("uk-UA")).DisplayName, (new CultureInfo("uk-UA")).EnglishName, (new RegionInfo("uk-UA")).NativeName, "Ukrainisch" ),
                new CountryCodeItems ( (int)386, 'k', (new RegionInfo("sl-SI")).DisplayName, (new CultureInfo("sl-SI")).EnglishName, (new RegionInfo("sl-SI")).NativeName, "Slowenisch" ),
                new CountryCodeItems ( (int)420, 'l', (new RegionInfo("cs-CZ")).DisplayName, (new CultureInfo("cs-CZ")).EnglishName, (new RegionInfo("cs-CZ")).NativeName, "Tschechisch" ),
                new CountryCodeItems ( (int)32, 'm', (new RegionInfo("fr-BE")).DisplayName, (new CultureInfo("fr-BE")).EnglishName, (new RegionInfo("fr-BE")).NativeName, "Belgisch" ),
                new CountryCodeItems ( (int)30, 'n', (new RegionInfo("el-GR")).DisplayName, (new CultureInfo("el-GR")).EnglishName, (new RegionInfo("el-GR")).NativeName, "Griechisch" )
            };

        }
        /// <summary>
        /// ermittelt den Index des Array einer als string übergebenden intCntryCode.
        /// </summary>
        /// <param name="strCountryCode">
        /// Einen string der intCntryCode, 
        /// z.B. DE = 49, CZ = 420
        /// </param>
        /// <returns></returns>
        public Int32 getIndexOfLanguage(string strCountryCode)
        {
            Int32 intCntryCode = 0;
            if (CountryCodes == null)
                return -1;
            if (CountryCodes.Length == 0)
                return -1;
            // Text that is not an integer, such as "DE", gives -1.
            if (!Int32.TryParse(strCountryCode, out intCntryCode))
                return -1;
            // Linear search that returns the first match. After assignCountryCodes, "420" gives
            // 21.
            for (Int32 index = 0; index < CountryCodes.Length; index++)
            {
                if (CountryCodes[index].IntCntryCode == intCntryCode)
                {
                    return index;
                }
            }
            return -1;
        }


        #region getLogikTabIndex

        public Int32 getLogikTabIndex(Int32 recNr)
        {
            Int32 konfigTabIndex;
            Int32 i;
            Int32 index;

            if (!isRecNrValid(recNr))
            {
                return -1;
            }

            konfigTabIndex = getDPTyp(recNr);
            // Only list types have logic tables, and every other type gives -1.
            if (konfigTabIndex != (int)ETI.AUSWAHL_LISTE_SYS && konfigTabIndex != (int)ETI.AUSWAHL_LISTE && konfigTabIndex != (int)ETI.ETI9)
            {
                return -1;
            }

            index = -1;
            // m_wLogikTabList holds record numbers at the same positions as m_LogikTab, which is
            // how getMPWertText uses the returned index. A record that is not found gives -1.
            for (i = 0; i < m_iAnzMPLogikTab; i++)
            {
                if (m_wLogikTabList[i] == recNr)
                {
                    index = i;
                    break;
                }
            }

            return index;
        }
        #endregion


        #region getGrpText
        /// <summary>
        /// Ermittelt den Fumsparametertext
        /// </summary>
        /// <param name="recNr">Record des MensorParameter</param>
        /// <param name="iSprache">Textglobal oder landesabhaengiger text</param>
        /// <returns>
        /// Gibt den Displaytext zurueck, wenn ungueltig ein Leerstring.
        /// </returns>
        public String getGrpText(Int32 recNr, Int32 iSprache)
        {
            string tmpGroupText;

            if (!isRecNrValid(recNr))
            {
                return "";
            }
            if (iSprache < 0)
                iSprache = m_iSprache;

            // The group text and description are joined by two blanks. An invalid record gives an
            // empty string.
            tmpGroupText = (getFktGrpText(recNr, iSprache)) + "  " + (getDescrText(recNr, iSprache));

            return tmpGroupText;
        }
        #endregion


        #region getAuswahlTabTlgrSendText

        /// <summary>
        /// Sucht in der Auswahltabelle nach dem Indexeintrag im Menge des Telegrammeintrages
        /// und wird der erste gefunden, dann wird dessen Text zurückgegeben.
        /// </summary>
        /// <param name="recNr">lfd Index des Mensorblocks.</param>
        /// <param name="tlgrSend">aktueller Telegrammwert</param>
        /// <returns>Displaytext des Eintrages, sonst Leerstring</returns>
        public String getAuswahlTabTlgrSendText(int recNr, int tlgrSend)
        {
            int i;
            int startIndex = getTabStart(recNr);
            int endIndex = getTabEnd(recNr);
            // Both table ends are included, and the first entry whose telegram value matches wins.
            // Its text comes from the overload of getAuswahlTabText without a language argument.
            for (i = startIndex; i <= endIndex; i++)
            {
                if (getAuswahlTabTlgrSend(i) == tlgrSend)
                {
                    return getAuswahlTabText(i);
                }
            }
            return "";
        }
        #endregion getAuswahlTabTlgrSendText


        #region setFirstMenuItem

        public void setFirstMenuItem()
        {
            // Sets the cursor to 0 without checking that the menu table has any entries.
            m_IdxMenuItem = 0;
        }
        #endregion setFirstMenuItem


        #region nextMenuItem

        public Int32 nextMenuItem()
        {
            // At the last entry the cursor becomes -1, and the next call raises it to 0 again.
            // With 3 entries the calls return 1, 2, -1, 0 in turn. With an empty table the result
            // is always -1.
            if (m_IdxMenuItem >= m_iAnzMenuTab - 1)
            {
                m_IdxMenuItem = -1;
                return m_IdxMenuItem;
            }

            m_IdxMenuItem++;
            return m_IdxMenuItem;
        }
        #endregion nextMenuItem

        #region getMenuIndex

        public Int32 getMenuIndex()
        {
            // Returns the shared cursor, which is -1 when nothing is selected.
            return m_IdxMenuItem;
        }

        #endregion getMenuIndex

        #region lookupMenuTabIndex

        public Int32 lookupMenuTabIndex(int iMPIndex)
        {
            int i;

            // Moves the shared cursor as a side effect, clearing it to -1 when no entry matches.
            // When ranges overlap, the first entry that contains the index wins.
            m_IdxMenuItem = -1;
            for (i = 0; i < m_iAnzMenuTab; i++)
            {
                if (m_MenuTab[i].firstMP <= iMPIndex && m_MenuTab[i].lastMP >= iMPIndex)
                {
                    m_IdxMenuItem = i;
                    break;
                }
            }
            return m_IdxMenuItem;
        }

        #endregion lookupMenuTabIndex


        #region getMenuPathTextOfMP

        public String getMenuPathTextOfMP(int iMPIndex, int iLanguage)
        {
            String text = "";
            // The lookup also moves the shared cursor, so the getMenu accessors afterwards refer
            // to this entry.
            int tabIndx = lookupMenuTabIndex(iMPIndex);

            if ((tabIndx < 0) || (tabIndx > m_iAnzMenuTab))
            {
                return text;
            }

            // Language 1 selects textDE and any other value selects textEN.
            if (iLanguage == 1)
            {
                text = m_MenuTab[tabIndx].textDE;
            }
            else
            {
                text = m_MenuTab[tabIndx].textEN;
            }

            return text;
        }
        #endregion



        /// <summary>
        /// Gives the same text and cursor effect as getMenuPathTextOfMP, with the lookup written
        /// inline.
        /// </summary>
        public String getMenuPathTextOfMP_OLD(int iMPIndex, int iLanguage)        
        {
            String text = "";
            int i;

            m_IdxMenuItem = -1;
            for (i = 0; i < m_iAnzMenuTab; i++)
            {
                if (m_MenuTab[i].firstMP <= iMPIndex && m_MenuTab[i].lastMP >= iMPIndex)
                {
                    m_IdxMenuItem = i;
                    if (iLanguage == 1)
                    {
                        text = m_MenuTab[i].textDE;
                        break;
                    }
                    else
                    {
                        text = m_MenuTab[i].textEN;
                        break;
                    }
                }
            }
            return text;
        }


        #region getMenuDescription

        public String getMenuDescription()
        {
            String text = "";
            if (m_IdxMenuItem < 0)
            {
                return text;
            }

            // Takes Length - 20 characters starting at index 19, so a 60-character text yields
            // characters 19 to 58, trimmed at the end. textEN must be at least 20 characters long.
            text = m_MenuTab[m_IdxMenuItem].textEN.Substring(19, (m_MenuTab[m_IdxMenuItem].textEN.Length - 20));
            text = text.TrimEnd();
            return text;
        }

        #endregion getMenuDescription

        #region getMenuShortCut

        public String getMenuShortCut()
        {
            String text = "";
            if (m_IdxMenuItem < 0)
            {
                return text;
            }
            if (m_MenuTab == null)
            {
                return text;
            }
            // The first 20 characters of textEN, trimmed at the end. Shorter texts throw
            // ArgumentOutOfRangeException.
            text = m_MenuTab[m_IdxMenuItem].textEN.Substring(0, 20);
            text = text.TrimEnd();

            return text;
        }

        #endregion getMenuShortCut

        #region getMenuSectionInfo

        public void getMenuSectionInfo(out Int32 iSectionNr, out Int32 iSectionLevel)
        {
            String strTemp;
            Int32 iMaxP;
            Int32 iMax;
            Int32 i;

            // Both outputs stay 0 when no entry is selected or the chapter number has fewer than 8
            // characters.
            iSectionNr = 0;
            iSectionLevel = 0;
            if (m_IdxMenuItem < 0)
            {
                return;
            }

            strTemp = m_MenuTab[m_IdxMenuItem].kapNr;
            if (strTemp.Length < 8)
            {
                return;
            }

            // kapNr is read as pairs of digits, and a trailing odd character is ignored.
            iMaxP = strTemp.Length / 2;
            String[] saTemp = new String[iMaxP];

            // zerlegen des Strings in einzelne Elemente à 2 Stellen
            for (i = 0; i < iMaxP; i++)
            {
                Int32 iStart;

                iStart = i * 2;

                if (iStart + 1 < strTemp.Length)
                {
                    saTemp[i] = strTemp.Substring(iStart, 2);
                }
                else
                {
                    saTemp[i] = "00";
                }
            }

            iMax = iMaxP - 1;
            // Trailing "00" pairs mark unused levels and are skipped.
            while (iMax >= 0 && String.Equals(saTemp[iMax],"00"))
            {
                iMax--;		// suche letztes Nicht-Null Element
            }
            // Example: "01030000" splits into 01, 03, 00 and 00. The last non-zero pair is at
            // index 1, so the section number is 3 and the level is 2.
            iSectionNr = Convert.ToInt16(saTemp[iMax]);
            iSectionLevel = iMax + 1;
        }

        #endregion getMenuSectionInfo


        #region getMenuSectionNr

        public String getMenuSectionNr()
        {
            if (m_IdxMenuItem < 0)
            {
                return "";
            }

            // Returns the raw chapter string of the selected entry, or an empty string when none
            // is selected.
            return m_MenuTab[m_IdxMenuItem].kapNr;
        }

        #endregion getMenuSectionNr


        #region getMenuFirstMP

        public Int32 getMenuFirstMP()
        {
            if (m_IdxMenuItem < 0)
            {
                // MPA_BLOCKED serves as the "no entry selected" result here, as it does in
                // getMenuLastMP.
                return MPA_BLOCKED;
            }

            return m_MenuTab[m_IdxMenuItem].firstMP;
        }

        #endregion getMenuFirstMP


        #region getMenuLastMP

        public Int32 getMenuLastMP()
        {
            if (m_IdxMenuItem < 0)
            {
                return MPA_BLOCKED;
            }

            return m_MenuTab[m_IdxMenuItem].lastMP;
        }

        #endregion getMenuLastMP


        #region getAnzMenuTab
        /// <summary>
        /// Liefert die Anzahl der MenuTab Einträge im Model
        /// </summary>
        /// <returns>Gibt die Anzahl im Model an</returns>
        public Int32 getAnzMenuTab()
        {
            return m_iAnzMenuTab;
        }
        #endregion getAnzMenuTab


        #region getListOfFctGrp

        public void getListOfFctGrp(String _strKey, Int32 _iFirstMP, Int32 _iLastMP, ref Dictionary<String, MenuTreeItem> _dctFctGrp)
        {
            // Calls the full overload with show-all set to false, so the service-info filter
            // applies.
            getListOfFctGrp(_strKey, _iFirstMP, _iLastMP, ref _dctFctGrp, false);
        }


        /// <summary>
        /// Die Methode liest die Kapitel/Unterkapitel eines Menueintrages aus
        /// </summary>
        /// <param name="_strKey">gesammelter Schlüssel Key aller Ebenen im Anzeigebaum</param>
        /// <param name="_iFirstMP">Index des ersten MP in der Gruppe</param>
        /// <param name="_iLastMP">Index des letzten MP in der Gruppe</param>
        /// <param name="_dctFctGrp">Dictionary der Menuitem</param>
        /// <param name="_bShowAllMP">Wenn TRUE, dann auch ServiceInfo in Liste, FALSE = Filter für niedrige Kundenstufe aktiv</param>
        public void getListOfFctGrp(String _strKey, Int32 _iFirstMP, Int32 _iLastMP, ref Dictionary<String, MenuTreeItem> _dctFctGrp, bool _bShowAllMP)
        {
            int index;
            String backup;
            String fctGrp;
            String strKeyTemp;
            int firstIdx;
            MenuTreeItem menuTreeItem;

            // Returns without changes when the range starts below 0 or ends beyond m_iAnzMPDescr.
            if (_iFirstMP < 0 || _iLastMP > m_iAnzMPDescr)
            {
                return;
            }

            strKeyTemp = _strKey;
            backup = "";
            firstIdx = _iFirstMP;

            bool bAdd = false;
            for (index = _iFirstMP; index <= _iLastMP; index++)
            {
                // Groups are formed from the language-0 function-group texts. Consecutive records
                // with the same text belong to one group.
                fctGrp = getFktGrpText(index, 0);

                // setzt das Flag MPs zu berücksichtigen, wenn der erste gefunden wird oder die Gruppenbezeichnung sich ändert
                if (!bAdd)
                {
                    // der erste oder nach Gruppenwechsel der erste darf auch starten
                    if (fctGrp == backup || index == _iFirstMP)
                    {
                        // Within a group, one passing record is enough to keep the group. Show-all
                        // lets every record pass, and so does a record that is not service info or
                        // is checked while m_bApplyFilter is off.
                        if (_bShowAllMP)
                        {
                            bAdd = true;
                        }
                        else if (m_bApplyFilter && isMPServiceInfo(index))
                        {
                            // Kundenstufe eingestellt und MP ist ServiceInfo
                        }
                        else
                        {
                            bAdd = true;
                        }
                    }
                }

                if (fctGrp != backup)
                {
                    // end the actual FctGrp
                    if (index != _iFirstMP)
                    {
                        // A group is closed when the text changes, covering firstIdx to index - 1.
                        // An existing key is never replaced, so when a group text appears again
                        // later under the same key, its first range is kept.
                        if (!_dctFctGrp.ContainsKey(backup))
                        {
                            // aktuelle Gruppe finalisieren und in Dictionary-Liste aufnehmen speichern (wenn sie auch MPs enthält)
                            if (bAdd)
                            {
                                strKeyTemp = _strKey + "/" + backup;
                                menuTreeItem = new MenuTreeItem(backup, firstIdx, index - 1);
                                if (!_dctFctGrp.ContainsKey(strKeyTemp))
                                {
                                    _dctFctGrp.Add(strKeyTemp, menuTreeItem);
                                }
                            }
                        }
                    }

                    // start collecting for the new FctGrp
                    backup = fctGrp;
                    // The new group starts at the record where the text changed.
                    firstIdx = index;

                    // nach Gruppenwechsel wird der Filterstatus neu bestimmt
                    if (!_bShowAllMP)
                    {
                        // Without show-all, a new group is kept at first only if its first record
                        // is not service info. Later records can still set the flag through the
                        // check above.
                        bAdd = (!isMPServiceInfo(index))?true : false;
                    }
                }
            }

            // last FctGrp ended with _iLastMP -1 in its parent index
            // ohne MPs ist der letzte Menu
            if (bAdd)
            {
                // The last group runs to _iLastMP, because index ends one past it. A key that
                // already exists is not added again.
                strKeyTemp = _strKey + "/" + backup;
                // Example: records 10–14 with groups A, A, B, B, B under key "Root" with show-all
                // give "Root/A" covering 10–11 and "Root/B" covering 12–14.
                menuTreeItem = new MenuTreeItem(backup, firstIdx, (index - 1));
                if (!_dctFctGrp.ContainsKey(strKeyTemp))
                    _dctFctGrp.Add(strKeyTemp, menuTreeItem);
            }
        }
        #endregion getListOfFctGrp

        #region getMenuKapitelNr

        /// <summary>
        /// liefert für einen Menutab-Eintrag der Textmappentabelle den MenuKap String
        /// </summary>
        /// <param name="index">index des Eintrages</param>
        /// <returns>ok gefüllter string, nok leerer string</returns>
        public String getMenuKapitelNr(Int32 index)
        {
            // Any index outside 0..m_iAnzMenuTab - 1 gives an empty string instead of an
            // exception.
            if (index < 0)
            {
                return "";
            }
            if (index >= m_iAnzMenuTab)
            {
                return "";
            }
            return m_MenuTab[index].kapNr;
        }
        #endregion

        #endregion
    }
}
