/*
 * Compares the data point tables of two data models and appends one string row per difference to a
 * caller-supplied list. Points are matched by their VobX/VobY pair through getMPIndex, and for
 * matched pairs only a handful of attributes are checked by IsEqual. Each row holds the point
 * address in column 0, the current point's values in the middle columns and the reference point's
 * values in the higher columns, with a marker text where one side has no entry. GetStringArray
 * pre-fills every row with empty strings, and GetGrundwertInfoEng turns GrundWert into either a
 * fixed label or its number.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace CsDMod.Uti
{
    /// -----------------------------------------------------------------------------
    /// 
    /// Class:		CompareDmd
    /// 
    /// -----------------------------------------------------------------------------
    /// <summary>
    /// The class 'CompareDmd' allows to vompare two data models
    /// </summary>
    /// -----------------------------------------------------------------------------
    public class CompareDmd : dataModel
    {
        /// <summary>
        /// Compare reads the tables of these two models, not the table inherited by this instance.
        /// </summary>
        private dataModel currentDMod;
        private dataModel referenceDMod;
        /// <summary>
        /// Column count of a full row: column 0 for the address, 1 to 7 for the current point and 8
        /// to 14 for the reference point.
        /// </summary>
        private const int ArrLength = 15;

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="currentDMod">current datamodel</param>
        /// <param name="referenceDMod">datamodel holding referece data</param>
        public CompareDmd(dataModel currentDMod, dataModel referenceDMod)
        {
            this.currentDMod = currentDMod;
            this.referenceDMod = referenceDMod;
        }

        /// <summary>
        /// Compares the currently loaded data model with the one loaded as reference
        /// </summary>
        /// <param name="differences">list to hold the differences found</param>
        /// <returns>result of datamodel check</returns>
        public bool Compare(List<string[]> differences)
        {
            bool retval = false;
            bool boolCombineMessages = false;

            // If either model or the list is null, nothing is added and the list is left
            // unchanged.
            if (currentDMod != null && referenceDMod != null && differences != null)
            {
                //check all data points from the current dmd against reference dmd 
                foreach (dataModel.CMPDescr MP in currentDMod.m_MPDescrTab)
                {
                    // A negative index from getMPIndex is taken to mean the address is absent from
                    // the reference model.
                    int MPIndex = referenceDMod.getMPIndex(MP.VobX, MP.VobY);

                    if (MPIndex < 0)
                    {
                        // Row for a point present only in the current model: current values in
                        // columns 1 to 7 and a marker in column 8.
                        string[] strRowData = NoReference(MP);
                        if (boolCombineMessages)
                        {
                            strRowData = NoReferenceCombined(MP);
                        }

                        if (strRowData != null)
                        {
                            // Rows are appended after whatever the list already holds; the list is
                            // not cleared, so calling Compare twice with the same list repeats
                            // every row.
                            differences.Add(strRowData);
                        }
                    }
                    else
                    {
                        // The matching reference point is fetched by the index just found and
                        // checked attribute by attribute.
                        dataModel.CMPDescr RefMP = referenceDMod.m_MPDescrTab[MPIndex];
                        if (!IsEqual(MP, RefMP))
                        {
                            // Both sides go into one row, current in 1 to 7 and reference in 8 to
                            // 14, so each mismatched address is reported exactly once, from this
                            // first pass.
                            string[] strRowData = DifferentReference(MP, RefMP);
                            if (boolCombineMessages)
                            {
                                strRowData = NoReferenceCombined(MP);
                            }

                            if (strRowData != null)
                            {
                                differences.Add(strRowData);       //found not equal datapoints
                            }
                        }
                    }
                }

                // The second pass covers the opposite direction: reference points whose address is
                // missing from the current model. Points found in both models produce nothing
                // here, because the first pass already handled them.
                foreach (dataModel.CMPDescr MP in referenceDMod.m_MPDescrTab)
                {
                    int iMPIndex = currentDMod.getMPIndex(MP.VobX, MP.VobY);

                    //DMD items contained different
                    if (iMPIndex < 0)
                    {
                        // Marker in column 1 and reference values in 8 to 14, leaving columns 2 to
                        // 7 as the empty strings set by GetStringArray.
                        string[] strRowData = NoReferenceSrc(MP);
                        if (boolCombineMessages)
                        {
                            strRowData = NoReferenceSrcCombined(MP);
                        }

                        if (strRowData != null)
                        {
                            differences.Add(strRowData);
                        }
                    }
                }
            }

            return retval;
        }

        /* ---Local Functions---------------------------------------------------------------------------------*/

        /// <summary>
        /// checks whether two datapoints match in the compared attributes
        /// </summary>
        /// <param name="MP">current datapoint</param>
        /// <param name="RefMP">referecne datapoint</param>
        /// <returns>true if equal</returns>
        private static bool IsEqual(CMPDescr MP, CMPDescr RefMP)
        {
            // Only GrpTextDE, GrundWert, TYPin, INFin and whether the two masks are fully set are
            // compared; other bits of KF1HiWord and AttribReadWrite and the English text are
            // ignored. For example, two points whose KF1HiWord differ only in bits outside
            // IdcKF1_INVISIBLE count as equal. The string comparison is ordinal and
            // case-sensitive.
            return MP.GrpTextDE == RefMP.GrpTextDE
                && (((MP.KF1HiWord & IdcKF1_INVISIBLE) == IdcKF1_INVISIBLE) == ((RefMP.KF1HiWord & IdcKF1_INVISIBLE) == IdcKF1_INVISIBLE))
                && (((MP.AttribReadWrite & IdcATTRW_READONLYFPC) == IdcATTRW_READONLYFPC) == ((RefMP.AttribReadWrite & IdcATTRW_READONLYFPC) == IdcATTRW_READONLYFPC))
                && MP.GrundWert == RefMP.GrundWert
                && MP.TYPin == RefMP.TYPin
                && MP.INFin == RefMP.INFin;
        }

        /// <summary>
        /// DMD item not contained in reference
        /// </summary>
        /// <param name="MP">current datapoint</param>
        /// <returns>datapoint string[]</returns>
        private string[] NoReference(CMPDescr MP)
        {
            string[] sArr = GetStringArray(ArrLength);
            if (sArr != null)
            {
                // Zero-padded to three digits: VobX 7 and VobY 42 give "007.042"; values above 999
                // print in full.
                sArr[0] = MP.VobX.ToString("000") + '.' + MP.VobY.ToString("000");
                // Inserts a space after the fifth character, so "ABCDEFGH" becomes "ABCDE FGH";
                // text shorter than five characters makes Substring throw
                // ArgumentOutOfRangeException, which Compare does not catch.
                sArr[1] = MP.GrpTextEN.Substring(0, 5) + ' ' + MP.GrpTextEN.Substring(5);
                sArr[2] = MP.GrpTextDE.Substring(0, 5) + ' ' + MP.GrpTextDE.Substring(5);
                // A flag cell shows "X" only when every bit of the mask is set and stays empty
                // otherwise.
                sArr[3] = ((MP.KF1HiWord & IdcKF1_INVISIBLE) == IdcKF1_INVISIBLE) ? "X" : "";
                sArr[4] = ((MP.AttribReadWrite & IdcATTRW_READONLYFPC) == IdcATTRW_READONLYFPC) ? "X" : "";
                sArr[5] = GetGrundwertInfoEng(MP.GrundWert);
                sArr[6] = MP.TYPin.ToString();
                sArr[7] = MP.INFin.ToString();
                // additional reference dmd info
                sArr[8] = "- not found in reference -";
            }
            return sArr;
        }

        /// <summary>
        /// DMD item not contained in reference
        /// </summary>
        /// <param name="MP">current datapoint</param>
        /// <returns>datapoint string[]</returns>
        private string[] NoReferenceSrc(CMPDescr MP)
        {
            string[] sArr = GetStringArray(ArrLength);
            if (sArr != null)
            {
                sArr[0] = MP.VobX.ToString("000") + '.' + MP.VobY.ToString("000");
                sArr[1] = "- not found in current -";
                //fill higher column idx
                sArr[8] = MP.GrpTextEN.Substring(0, 5) + ' ' + MP.GrpTextEN.Substring(5);
                sArr[9] = MP.GrpTextDE.Substring(0, 5) + ' ' + MP.GrpTextDE.Substring(5);
                sArr[10] = ((MP.KF1HiWord & IdcKF1_INVISIBLE) == IdcKF1_INVISIBLE) ? "X" : "";
                sArr[11] = ((MP.AttribReadWrite & IdcATTRW_READONLYFPC) == IdcATTRW_READONLYFPC) ? "X" : "";
                sArr[12] = GetGrundwertInfoEng(MP.GrundWert);
                sArr[13] = MP.TYPin.ToString();
                sArr[14] = MP.INFin.ToString();
            }
            return sArr;
        }

        /// <summary>
        /// DMD item different to reference
        /// </summary>
        /// <param name="MP">current datapoint</param>
        /// <param name="RefMP">referecne datapoint</param>
        /// <returns>datapoint string[]</returns>
        private string[] DifferentReference(CMPDescr MP, CMPDescr RefMP)
        {
            string[] sArr = GetStringArray(ArrLength);
            if (sArr != null)
            {
                sArr[0] = MP.VobX.ToString("000") + '.' + MP.VobY.ToString("000");
                sArr[1] = MP.GrpTextEN.Substring(0, 5) + ' ' + MP.GrpTextEN.Substring(5);
                sArr[2] = MP.GrpTextDE.Substring(0, 5) + ' ' + MP.GrpTextDE.Substring(5);
                // Here a cleared flag shows "-" rather than an empty cell, so both sides of a
                // mismatch row show an explicit value.
                sArr[3] = ((MP.KF1HiWord & IdcKF1_INVISIBLE) == IdcKF1_INVISIBLE) ? "X" : "-";
                sArr[4] = ((MP.AttribReadWrite & IdcATTRW_READONLYFPC) == IdcATTRW_READONLYFPC) ? "X" : "-";
                sArr[5] = GetGrundwertInfoEng(MP.GrundWert);
                sArr[6] = MP.TYPin.ToString();
                sArr[7] = MP.INFin.ToString();
                //fill higher column idx
                sArr[8] = RefMP.GrpTextEN.Substring(0, 5) + ' ' + RefMP.GrpTextEN.Substring(5);
                sArr[9] = RefMP.GrpTextDE.Substring(0, 5) + ' ' + RefMP.GrpTextDE.Substring(5);
                sArr[10] = ((RefMP.KF1HiWord & IdcKF1_INVISIBLE) == IdcKF1_INVISIBLE) ? "X" : "-";
                sArr[11] = ((RefMP.AttribReadWrite & IdcATTRW_READONLYFPC) == IdcATTRW_READONLYFPC) ? "X" : "-";
                sArr[12] = GetGrundwertInfoEng(RefMP.GrundWert);
                sArr[13] = RefMP.TYPin.ToString();
                sArr[14] = RefMP.INFin.ToString();
            }
            return sArr;
        }

        /// <summary>
        /// DMD item not contained in reference
        /// </summary>
        /// <param name="MP">current datapoint</param>
        /// <returns>datapoint string[]</returns>
        private string[] NoReferenceCombined(CMPDescr MP)
        {
            // Combined layout of 13 columns: English and German text share one cell joined by a
            // newline, so every later column moves down by one and the reference part starts at 7
            // instead of 8.
            string[] sArr = GetStringArray(13);
            if (sArr != null)
            {
                sArr[0] = MP.VobX.ToString("000") + '.' + MP.VobY.ToString("000");
                // Each language line gets its own space after the fifth character, so "ABCDEFGH"
                // and "IJKLMNOP" give "ABCDE FGH\nIJKLM NOP".
                sArr[1] = MP.GrpTextEN.Substring(0, 5) + ' ' + MP.GrpTextEN.Substring(5) + '\n' +
                          MP.GrpTextDE.Substring(0, 5) + ' ' + MP.GrpTextDE.Substring(5);
                sArr[2] = ((MP.KF1HiWord & IdcKF1_INVISIBLE) == IdcKF1_INVISIBLE) ? "X" : "";
                sArr[3] = ((MP.AttribReadWrite & IdcATTRW_READONLYFPC) == IdcATTRW_READONLYFPC) ? "X" : "";
                sArr[4] = GetGrundwertInfoEng(MP.GrundWert);
                sArr[5] = MP.TYPin.ToString();
                sArr[6] = MP.INFin.ToString();
                // additional reference dmd info
                sArr[7] = "- not found in reference -";
            }
            return sArr;
        }

        /// <summary>
        /// DMD item not contained in reference
        /// </summary>
        /// <param name="MP">current datapoint</param>
        /// <returns>datapoint string[]</returns>
        private string[] NoReferenceSrcCombined(CMPDescr MP)
        {
            string[] sArr = GetStringArray(13);
            if (sArr != null)
            {
                sArr[0] = MP.VobX.ToString("000") + '.' + MP.VobY.ToString("000");
                // Marker in column 1, with the reference values starting at column 7 in this
                // 13-column layout.
                sArr[1] = "- not found in current -";
                //fill higher column idx
                sArr[7] = MP.GrpTextEN.Substring(0, 5) + ' ' + MP.GrpTextEN.Substring(5) + '\n' +
                          MP.GrpTextDE.Substring(0, 5) + ' ' + MP.GrpTextDE.Substring(5);
                sArr[8] = ((MP.KF1HiWord & IdcKF1_INVISIBLE) == IdcKF1_INVISIBLE) ? "X" : "";
                sArr[9] = ((MP.AttribReadWrite & IdcATTRW_READONLYFPC) == IdcATTRW_READONLYFPC) ? "X" : "";
                sArr[10] = GetGrundwertInfoEng(MP.GrundWert);
                sArr[11] = MP.TYPin.ToString();
                sArr[12] = MP.INFin.ToString();
            }
            return sArr;
        }

        /// <summary>
        /// DMD item different to reference
        /// </summary>
        /// <param name="MP">current datapoint</param>
        /// <param name="RefMP">referecne datapoint</param>
        /// <returns>datapoint string[]</returns>
        private string[] DifferentReferenceCombined(CMPDescr MP, CMPDescr RefMP)
        {
            // Combined counterpart of DifferentReference: current point in columns 1 to 6 and
            // reference point in 7 to 12, flags shown as "X" or "-".
            string[] sArr = GetStringArray(13);
            if (sArr != null)
            {
                sArr[0] = MP.VobX.ToString("000") + '.' + MP.VobY.ToString("000");
                sArr[1] = MP.GrpTextEN.Substring(0, 5) + ' ' + MP.GrpTextEN.Substring(5) + '\n' +
                          MP.GrpTextDE.Substring(0, 5) + ' ' + MP.GrpTextDE.Substring(5);
                sArr[2] = ((MP.KF1HiWord & IdcKF1_INVISIBLE) == IdcKF1_INVISIBLE) ? "X" : "-";
                sArr[3] = ((MP.AttribReadWrite & IdcATTRW_READONLYFPC) == IdcATTRW_READONLYFPC) ? "X" : "-";
                sArr[4] = GetGrundwertInfoEng(MP.GrundWert);
                sArr[5] = MP.TYPin.ToString();
                sArr[6] = MP.INFin.ToString();
                //fill higher column idx
                sArr[7] = RefMP.GrpTextEN.Substring(0, 5) + ' ' + RefMP.GrpTextEN.Substring(5) + '\n' +
                          RefMP.GrpTextDE.Substring(0, 5) + ' ' + RefMP.GrpTextDE.Substring(5);
                sArr[8] = ((RefMP.KF1HiWord & IdcKF1_INVISIBLE) == IdcKF1_INVISIBLE) ? "X" : "-";
                sArr[9] = ((RefMP.AttribReadWrite & IdcATTRW_READONLYFPC) == IdcATTRW_READONLYFPC) ? "X" : "-";
                sArr[10] = GetGrundwertInfoEng(RefMP.GrundWert);
                sArr[11] = RefMP.TYPin.ToString();
                sArr[12] = RefMP.INFin.ToString();
            }
            return sArr;
        }

        /// <summary>
        /// returns a list of string with a expected size
        /// </summary>
        /// <param name="iNr">expected size</param>
        /// <returns>string list</returns>
        private string[] GetStringArray(int iNr)
        {
            // Starts as null so that a failed allocation yields null, which every caller checks
            // before filling cells.
            string[]  sArr = null;
            try
            {
                // A negative iNr makes the allocation throw, so the method returns null instead of
                // an array.
                sArr = new string[iNr];
                for (int i = 0; i < iNr; i++)
                {
                    // Every cell is set to the empty string so that columns a builder leaves
                    // untouched appear blank rather than null.
                    sArr[i] = "";
                }
            }
            catch (Exception)
            {
                sArr = null;
            }
            return sArr;
        }

        /// <summary>
        /// return a explicit info text, based on a defined value
        /// </summary>
        /// <param name="defaltValue">defined value</param>
        /// <returns>info text</returns>
        private string GetGrundwertInfoEng(int defaltValue)
        {
            string retval = "";
            // Math.Abs makes a negated value match the same case, so -16383 gives the same label
            // as 16383; int.MinValue has no positive counterpart and makes Math.Abs throw
            // OverflowException.
            switch (Math.Abs(defaltValue))
            {
                case 16383:
                    retval = "not measured";
                    break;
                case 65535:
                    retval = "blocked";
                    break;
                case 10998: //just to make sure
                case 11029:
                case 13742:
                    retval = "without function"; //without function
                    break;
                default:
                    // Unmatched values keep their sign: -5 prints as "-5", because the original
                    // value, not its absolute value, is formatted.
                    retval = defaltValue.ToString();
                    break;
            }
            return retval;
        }

        /// <summary>
        /// return a explicit info text, based on a defined value
        /// </summary>
        /// <param name="defaltValue">defined value</param>
        /// <returns>info text</returns>
        private string GetGrundwertInfoEngGer(int defaltValue)
        {
            string retval = "";
            // Same mapping as GetGrundwertInfoEng, but each label carries the English and the
            // German text on two lines separated by a newline.
            switch (Math.Abs(defaltValue))
            {
                case 16383:
                    retval = "not measured\nnicht eingemessen";
                    break;
                case 65535:
                    retval = "blocked\nblockiert";
                    break;
                case 10998: //just to make sure
                case 11029:
                case 13742:
                    retval = "without function\nohne Funktion"; //without function
                    break;
                default:
                    // As in the English variant, any other value prints as its signed decimal
                    // number.
                    retval = defaltValue.ToString();
                    break;
            }
            return retval;
        }
    }
}
