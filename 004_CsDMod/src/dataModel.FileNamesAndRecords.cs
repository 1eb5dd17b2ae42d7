/*
 * Parses, builds and rewrites D-Mod file names. A name is a lower-case 'g', a two-letter family
 * ID, three digits, a language character, a type character and a version extension. The language
 * character is an index into CountryCodesArray, encoded by numberToChar and decoded by
 * Convert2LngIndex. Language and country lookups read the shared fields m_strCountryCode,
 * CountryCodeDModIndex and CountryCodes. destroyAllTables and loadBaseDModTable work on the
 * instance's descriptor tables and their m_iAnz counters. The nested records hold rows of those
 * tables and related telegram, menu and country data.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;

namespace CsDMod
{
    /// <summary>
    /// Description of dataModel.
    /// </summary>
    public partial class dataModel : dataModelInterface
    {
        #region members

        /// <summary>
        /// International dialling codes, ordered so that each position is the language index stored
        /// in the seventh character of a D-Mod name: '0' means 49, '1' means 44, and 'a' (index 10)
        /// means 40. The final 0 closes the list, and getCountryCode never returns it.
        /// </summary>
        private static int[] CountryCodesArray =  { 49,  44,  33,  34,  48,   7,  86, 351,  31,  39,  40,  45,  46,  47,   90,  36, 358, 359, 385, 380, 386, 420,  32,  30,   0 };

        /// <summary>
        /// Names of the data point types, looked up by type number. Index 0 is the text for an
        /// invalid type, 1 to 10 follow the numbers in the trailing comments, and a null ends the
        /// array.
        /// </summary>
        private static String[] DPTypes = { "Unzulässiger Typ",
                                            "Analoger Einstellwert",                   //  1
                                            "Auswahltabelle 1 aus n",                  //  2
                                            "Konfigurationstabelle 1 aus n",           //  3
                                            "m aus n",                                 //  4
                                            "Programmierbare Logik",                   //  5
                                            "Ereignismesswert, analog",                //  6
                                            "Ereignismesswert, Tabelle",               //  7
                                            "Einzelrückstellbar",                      //  8
                                            "Programmierbare Logik für DNP",           //  9
                                            "Bitstream",                               // 10
                                            null
                                          };

        #endregion members

        /// <summary>
        /// Immutable pair of X and Y address values whose only behaviour is formatting.
        /// </summary>
        private struct TMP
        {
            private int m_xAdr;
            private int m_yAdr;

            public TMP(int _x, int _y)
            {
                m_xAdr = _x;
                m_yAdr = _y;
            }

            public int x
            {
                get
                {
                    return m_xAdr;
                }
            }

            public int y
            {
                get
                {
                    return m_yAdr;
                }
            }

            /// <summary>
            /// Pads both parts to three digits, so x = 5 and y = 12 gives "005.012".
            /// </summary>
            public override string ToString()
            {
                return string.Format("{0:D3}.{1:D3}", this.m_xAdr, this.m_yAdr);
            }
        }

        #region functions:

        /// <summary>
        /// Empties every table that has been allocated and sets its count back to zero. Array.Clear
        /// resets the elements to null or default but keeps each array's length, so the tables can
        /// be refilled without reallocating. A table that is still null is skipped, and its counter
        /// is left as it was.
        /// </summary>
        private void destroyAllTables()
        {
            int i;

            if ( m_MPDescrTab != null )
            {
                i = m_MPDescrTab.Length;
                Array.Clear(m_MPDescrTab, 0, i);
                m_iAnzMPDescr = 0;
            }

            if ( m_AuswahlTab != null )
            {
                i = m_AuswahlTab.Length;
                Array.Clear(m_AuswahlTab, 0, i);
                m_iAnzAuswahlTab = 0;
            }

            if ( m_KonfigTab != null )
            {
                i = m_KonfigTab.Length;
                Array.Clear(m_KonfigTab, 0, i);
                m_iAnzKonfigTab = 0;
            }

            if ( m_MenuTab != null )
            {
                i = m_MenuTab.Length;
                Array.Clear(m_MenuTab, 0, i);
                m_iAnzMenuTab = 0;
            }

            // The acknowledge table's counter is named m_iAnzQuitTab, not after the table.
            if ( m_AckTab != null )
            {
                i = m_AckTab.Length;
                Array.Clear(m_AckTab, 0, i);
                m_iAnzQuitTab = 0;
            }

            if ( m_MMITextTab != null )
            {
                i = m_MMITextTab.Length;
                Array.Clear(m_MMITextTab, 0, i);
                m_iAnzMMITextTab = 0;
            }

            if ( m_BitListTab != null )
            {
                i = m_BitListTab.Length;
                Array.Clear(m_BitListTab, 0, i);
                m_iAnzBitListTab = 0;
            }
            if ( m_MWListTab != null )
            {
                i = m_MWListTab.Length;
                Array.Clear(m_MWListTab, 0, i);
                m_iAnzMWListTab = 0;
            }
            if ( m_MPIndexTab != null )
            {
                i = m_MPIndexTab.Length;
                Array.Clear(m_MPIndexTab, 0, i);
                m_iAnzMPIdxTab = 0;
            }
            if ( m_LANNERELGaTab != null )
            {
                i = m_LANNERELGaTab.Length;
                Array.Clear(m_LANNERELGaTab, 0, i);
                m_iAnzLANNERELGaTab = 0;
            }
            if ( m_VDEWGaTab != null )
            {
                i = m_VDEWGaTab.Length;
                Array.Clear(m_VDEWGaTab, 0, i);
                m_iAnzVDEWGaTab = 0;
            }
            if ( m_WarnTab != null )
            {
                i = m_WarnTab.Length;
                Array.Clear(m_WarnTab, 0, i);
                m_iAnzWarnTab = 0;
            }
            if ( m_ModbusAddrTab != null )
            {
                i = m_ModbusAddrTab.Length;
                Array.Clear(m_ModbusAddrTab, 0, i);
                m_iAnzModbusAddrTab = 0;
            }

            return;
        }

        /// <summary>
        /// Rebuilds the caller's dictionary from the descriptor table, keyed by each entry's
        /// VobX/VobY pair. If there are no descriptors, the dictionary is returned untouched and is
        /// not cleared.
        /// </summary>
        public void loadBaseDModTable(ref Dictionary<CMPKey, CMPDescr> _DictBaseDMod)
        {
            CMPKey cmpKey;

            if (m_iAnzMPDescr <= 0) { return; }
            if (m_MPDescrTab == null || m_MPDescrTab.Length == 0) { return; }

            // A null dictionary is replaced by a new one, which reaches the caller through ref.
            if (_DictBaseDMod == null)
            {
                _DictBaseDMod = new Dictionary<CMPKey, CMPDescr>();
            }
            // Clearing first means the dictionary reflects only the current table, never entries
            // from an earlier load.
            _DictBaseDMod.Clear();

            // Walks every slot of m_MPDescrTab, not only the first m_iAnzMPDescr entries.
            foreach (CMPDescr entry in m_MPDescrTab)
            {
                cmpKey = new CMPKey(entry.VobX, entry.VobY);
                _DictBaseDMod.Add(cmpKey, entry);
            }
        }

        /// <summary>
        /// Copies the descriptor table into a new set. CMPDescr defines no equality of its own, so
        /// membership is by object reference.
        /// </summary>
        public void loadBaseDModTable(out HashSet<CMPDescr> hsMPTable)
        {
            hsMPTable = new HashSet<CMPDescr>(m_MPDescrTab);

            int iCheckSum = 0;
            foreach(CMPDescr entry in m_MPDescrTab)
            {
                iCheckSum += entry.VobX;
            }
        }

        public int makeDeviceToDModName(string szDeviceName, out string szDModName)
        {
            szDModName = "";
            return -1;
        }


        /// <summary>
        /// Checks a file name against the D-Mod naming pattern. For example, "GPX123A2.110" becomes
        /// "gpx123a2.110": the ID "px" is in the list, "123" is numeric, 'a' is index 10, the type
        /// character is '2' and the version starts with '1', so the result is true.
        /// </summary>
        public bool parseDModFileName(string DModFName)
        {
            var bRet = false;
            // Lower-casing makes the ID list, the 'g' test and the "mtd" test case-insensitive.
            DModFName = DModFName.ToLower();
            string[] sDModName = DModFName.Split('.');
            
            var szDModName = sDModName[0];
            var szDModExt  = sDModName[sDModName.Length-1];

            // A ".mtd" extension is accepted before any other check, whatever the rest of the
            // name.
            if (szDModExt == "mtd" ) // it's an upzip image
            {
                return true;
            }

            // Requires exactly one dot, a base of at least eight characters and an extension of at
            // least three. This makes the fixed Substring positions below valid.
            if (sDModName.Length != 2) { return bRet; }
            if (szDModName.Length < 8) { return bRet; }
            if (szDModExt.Length < 3) { return bRet; }

            var DModNameSingleFile = new System.Collections.Generic.List<string>() { "px", "cx", "cf", "mx", "pd", "pf", "pk", "pm", "pq", "ps", "pu" };

            // Characters 1 and 2 are the family ID, and characters 3 to 5 must parse as an
            // integer.
            var strDModID = szDModName.Substring(1, 2); // XX
            var strBezeichner = szDModName.Substring(3, 3); // xxx

            if (szDModName[0] != 'g') { return bRet; }
            if ( ! DModNameSingleFile.Contains(strDModID)) { return bRet; }
            var iXXX = 0;
            if ( ! int.TryParse(strBezeichner, out iXXX) ) { return bRet; }

            // Character 6 is the language index: a digit gives 0 to 9, and a lower-case letter
            // gives 10 to 35.
            var iLng = Convert2LngIndex(szDModName[6]); // l  language
            bRet = iLng >= 0 && ! (iLng > CountryCodesArray.Length);
            if ( ! bRet ) { return bRet; }

            // Character 7 must be '2'.
            bRet = szDModName.Substring(7, 1) == "2";  //  t file type valid
            if ( ! bRet ) { return bRet; }

            // The first character of the extension must be '1', '5' or '6'.
            bRet = szDModExt.Substring(0, 1) == "1" || szDModExt.Substring(0, 1) == "5" || szDModExt.Substring(0, 1) == "6";  // vv version?
            return bRet;
        }

        /// <summary>
        /// Returns the name with character 6 replaced by the file ID of the instance's current
        /// country code. It returns "" if the name fails parseDModFileName or the country code is
        /// missing or not found. For example, "gpx123a2.110" with a file ID of '3' gives
        /// "gpx12332.110".
        /// </summary>
        public string adjustDModFileName(string strDModName)
        {
            if ( ! parseDModFileName(strDModName)) { return ""; }
            var sDModName = strDModName.ToLower().Split('.');
            // Names with the ".mtd" extension are returned as given, with no language change.
            if (sDModName[sDModName.Length-1] == "mtd") { return strDModName;}

            if (string.IsNullOrEmpty(m_strCountryCode)) { return "";}
            var iLng = this.getIndexOfLanguage(m_strCountryCode);
            if (iLng < 0 || iLng > CountryCodes.Length) { return "";}

            var szLng =  CountryCodes[iLng].CodeFileName.ToString();
            if (szLng.Length != 1) { return "";}

            // Only position 6 changes. The text before and after it is taken from the original
            // string, so its original case is kept.
            return strDModName.Substring(0, 6) + szLng[0] + strDModName.Substring(7, strDModName.Length-7);
        }



        /// <summary>
        /// Returns "" while m_DModFName is empty. Otherwise it returns the loaded file name
        /// rewritten for the current language by adjustDModFileName.
        /// </summary>
        public string getRegularDModName()
        {
            string szRegularDModName = "";
            if (string.IsNullOrEmpty(m_DModFName)) { return szRegularDModName; }
            
            szRegularDModName = this.strDModFNameLoaded;
            szRegularDModName = adjustDModFileName(szRegularDModName);

            return szRegularDModName;
        }
        public string getDModVersion() { return m_szDModVersion; }

        public string getDeviceType() { return m_szGeraeteTyp;  }

        /// <summary>
        /// Each of these regional getters indexes CountryCodes with CountryCodeDModIndex, so that
        /// index must already be set to a valid entry.
        /// </summary>
        public string getRgnlLanguageName()
        {
            return CountryCodes[this.CountryCodeDModIndex].LngName;
        }

        public string getRgnlLanguageCode()
        {
            // Pads to three digits, so 7 gives "007" and 351 gives "351".
            return CountryCodes[this.CountryCodeDModIndex].IntCntryCode.ToString("000");
        }

        public string getRgnlLanguageFileID()
        {
            return CountryCodes[this.CountryCodeDModIndex].CodeFileName.ToString();
        }

        /// <summary>
        /// True only for the entry with country code 7, which the font choice below also treats as
        /// Cyrillic.
        /// </summary>
        public bool isCharSetCyrillic()
        {
            return CountryCodes[this.CountryCodeDModIndex].IntCntryCode == 7;// russian)
        }

        /// <summary>
        /// Starts from the mono font name and switches to the Cyrillic font name only when
        /// m_strCountryCode maps to an entry whose code is 7.
        /// </summary>
        public string getProturaFontName()
        {
            string szRetVal = "Protura Mono";
            
            int index = this.getLanguageCode(m_strCountryCode);
            if ((index > 0) && (index < CountryCodes.Count()))
            {
                var _CC = CountryCodes[index];
                szRetVal  =  (_CC.IntCntryCode == 7) ? "Protura Sans CYR" : "Protura Mono"; // Cyrillic = Russian
            }
            return szRetVal;
        }

        /// <summary>
        /// Converts one language character to an index: '0' to '9' give 0 to 9, and 'a' to 'z' give
        /// 10 to 35. Upper-case letters, other letters and any other character give -1, so callers
        /// must lower-case the name first.
        /// </summary>
        private int Convert2LngIndex(char cIdx)
        {
            int iRetVal = -1;
            if (Char.IsDigit(cIdx))
            {
                // Char.IsDigit also accepts non-ASCII digits. When such a digit does not parse,
                // the result falls back to -1.
                if (!int.TryParse(cIdx.ToString(), out iRetVal))
                {
                    iRetVal = -1;
                }
            }
            else if (Char.IsLetter(cIdx))
            {
                if (cIdx >= 'a' && cIdx <= 'z')
                {
                    iRetVal = cIdx - 'a' + 10;
                }
                else
                {
                    iRetVal = -1;
                }
            }
            else
            {
                iRetVal = -1;
            }
            return iRetVal;
        }



        /// <summary>
        /// Sets the language character at position 6 of the file's name to numberToChar(nCode). For
        /// example, nCode 10 writes 'a'. On success strDModName holds only the file name without
        /// its directory, and the method returns 0.
        /// </summary>
        public int setDModNameLanguage(int nCode, ref string strDModName)
        {
            if (string.IsNullOrEmpty(strDModName))
            {
                return -1;
            }

            FileInfo info = new System.IO.FileInfo(strDModName);
            string path = info.DirectoryName; // or FullName
            string name = info.Name;

            int ichar = this.numberToChar(nCode);

            // Codes outside 0 to 35 have no language character, and the name is left unchanged.
            if (ichar < 0) { return -1;}

            char cLang = (char)ichar;

            name = name.Substring(0, 6) + cLang + name.Substring(7, name.Length - 7);

            if ( ! path.EndsWith("\\")) { path += "\\"; }
            strDModName = name;
            return 0;
        }

        /// <summary>
        /// Maps a numeric country code string to its position in CountryCodesArray. For example,
        /// "44" gives 1 and "351" gives 7. A non-numeric string or an unlisted code gives -1, while
        /// "0" matches the final list entry, 24.
        /// </summary>
        public int getLanguageCode(string strCountryCode)
        {
            int iCode = 0;

            if (! int.TryParse(strCountryCode, out iCode)) { return -1; }

            for (int i = 0; i < CountryCodesArray.Length; i++)
            {
                if (CountryCodesArray[i] == iCode)
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// Inverse of getLanguageCode for indices 0 to 23; for example, 7 gives 351. The closing 0
        /// entry and any index outside that range give -1.
        /// </summary>
        public int getCountryCode(int iIdxLanguageCode)
        {
            if (iIdxLanguageCode >= 0 && iIdxLanguageCode < CountryCodesArray.Length - 1)
            {
                return CountryCodesArray[iIdxLanguageCode];
            }
            else
            {
                return -1;
            }
        }

        /// <summary>
        /// Builds a name from header fields. It takes 'g', then characters 0, 1, 3, 4 and 5 of the
        /// device type, so a separator at position 2 is dropped. It then adds language '0', the
        /// revision character, a dot and the first three version characters, and lower-cases the
        /// result. For example, "PX 632" with revision "2" and version "110" gives "gpx63202.110".
        /// </summary>
        public string makeHeaderInfoToDModName(string szDModVersion, string szGeraeteTyp, string szDModRev, out string szDModName)
        {
            szDModName = "";
            string szRetVal = "";

            szRetVal = "g";
            szRetVal += szGeraeteTyp[0];
            szRetVal += szGeraeteTyp[1];
            szRetVal += szGeraeteTyp[3];
            szRetVal += szGeraeteTyp[4];
            szRetVal += szGeraeteTyp[5];
            szRetVal += "0"; // default Sprache German

            // D-Mod Format
            //     hhhhhLDD
            //     17654321

            // Sprachcode vom Countrycode:
            // Austria      german        49   (0x31)
            // U.K.         english       44   (0x2C)
            // France       french        33   (0x21)
            // Spanien      spanish       34   (0x22)
            // Polen        polish        48   (0x30)
            // Russland     russian        7   (0x07)
            // China        chinese       86   (0x56)
            // Portugal     portuguese   351   (0x15F)
            // Netherlands  dutch,        31   (0x1F)
            // Italy,       italian       39   (0x27)


            int iRev = 0;
            // A non-numeric revision returns "" and leaves szDModName empty.
            if (!int.TryParse(szDModRev, out iRev))
            {
                return szDModName;
            }
            // A revision of 0, or one outside the 0 to 35 range of numberToChar, is replaced by 2.
            if (iRev == 0 || numberToChar(iRev) == -1)
            {
                iRev = 2;
            }
            szRetVal +=  ((char)numberToChar(iRev));


            szRetVal += ".";

            // The version must have at least three characters, and the device type at least six.
            szRetVal += szDModVersion[0];
            szRetVal += szDModVersion[1];
            szRetVal += szDModVersion[2];

            szRetVal = szRetVal.ToLower();

            szDModName = szRetVal;
            return szRetVal;
        }

        /// <summary>
        /// Encodes 0 to 35 as an ASCII code: 0 to 9 become '0' to '9' (0x30 + i), and 10 to 35
        /// become 'a' to 'z', so 12 gives 99, 'c'. Any other value gives -1. This is the reverse of
        /// Convert2LngIndex.
        /// </summary>
        public int numberToChar(int i)
        {
            if (i < 0 || i > 35)
            {
                return -1;
            }

            int num = 0;
            if (i > 9)
            {
                num = (i + 97) - 10;
            }
            else
            {
                num = i + 0x30;
            }
            return num;
        }

        /// <summary>
        /// Zeroes the array in place. Null or empty arrays are left as they are.
        /// </summary>
        private void initByteArray(ref byte[] BArray)
        {
            if (BArray == null) { return; }
            if (BArray.Length == 0) { return; }
            for (int i = 0; i < BArray.Length; i++)
            {
                BArray[i] = 0;
            }
            return;
        }

        /// <summary>
        /// Derives a range number from the device type's letters. If character 1 is 'x' or 'X',
        /// character 4 decides: '2' gives 4 and '3' gives 5. Otherwise character 5 decides: '1'
        /// gives 2 and '2' gives 3. Anything else gives 0, and so does an empty string.
        /// </summary>
        private int getProductRange(string strDeviceType)
        {
            int iRetCode = 0;
            if (string.IsNullOrEmpty(strDeviceType)) { return iRetCode; }
            if (strDeviceType[1] == 'x' || strDeviceType[1] == 'X')
            {
                // PX 6xy
                switch (strDeviceType[4])
                {
                    case '2': // 2  pole, tripping, mech. ind. & LCD disp.
                        {
                            iRetCode = 4;
                            break;
                        }
                    case '3': // 3  pole, tripping, mech. ind. & LCD disp. and IEC 61850
                        {
                            iRetCode = 5;
                            break;
                        }
                    default:
                        {
                            iRetCode = 0;
                            break;
                        }
                }
            }
            else
            {
                // PK2xz
                switch (strDeviceType[5])
                {
                    case '1': // 1 pole, tripping, mech. ind. & LCD disp.
                        {
                            iRetCode = 2;
                            break;
                        }
                    case '2': // 2 pole, tripping, mech. ind. & LCD disp.
                        {
                            iRetCode = 3;
                            break;
                        }
                    default:
                        {
                            iRetCode = 0;
                            break;
                        }
                }
            }
            // Depends on the value already in m_iProductRange, not on the result just computed.
            // While that field is 2, the listed exact device strings return 1 instead. For
            // example, "PK 341" would otherwise give 2.
            if (this.m_iProductRange == 2 )               // PKS200
            {
                if (strDeviceType == "PK 341" || // PK 341 not initialised before CPU V230
                    strDeviceType == "PS 421" || // PS 421 not initialised before CPU V355
                    strDeviceType == "PS 431" || // PS 431 not initialised before CPU V265
                    strDeviceType == "PS 451" || // PS 451 not initialised before CPU V265
                    strDeviceType == "PU 321")   // PU 321 not initialised before CPU V351
                {
                    iRetCode = 1;
                }
            }
            return iRetCode;
        }

        /// <summary>
        /// Converts a revision string into a table ID width after trimming. Revisions up to 5 give
        /// 1, higher revisions give 2 (for example " 6 " gives 2), and non-numeric text gives -1.
        /// </summary>
        private int getTabIDsize(string strDModRev)
        {
            strDModRev = strDModRev.Trim();

            int nRev = 0;
            if (! int.TryParse(strDModRev, out nRev))
            {
                return -1;
            }
            if (nRev<=5)
            {
                return 1; // table size 1.
            }
            else
            {
                return 2; // table size 2.
            }
        }




        private unsafe int loadSettingFile(string szParamFileName, char* szZ1, char* szZ2, char* szZ3, TParamWert pWert, TLogikTab pLogik, string szProtFileName, string szTextErrorValue, string szTextErrorMPA, string szTextLogicError1, string szTextLogicError2, string szTextLogicError3, string szTextLogicError4)
        {
            return 0;
        }

        #endregion functions

        #region records

        /// <summary>
        /// One descriptor row of m_MPDescrTab. VobX and VobY form the address that
        /// loadBaseDModTable uses as the key.
        /// </summary>
        public class CMPDescr
        {
            public int INFin;
            public int TYPin;
            public int INFout;
            public int TYPout;
            public int VobX;
            public int VobY;
            public int KF1HiWord;
            public int KF1LoWord;
            public int Nachkomma;
            public int GrundWert;
            public string GrpTextDE;
            public int Min;
            public int Max;
            public int VobOff;
            public int VobMult;
            public int TlgrOff;
            public int TlgrMult;
            public int RecvAT;
            public int RecvDT;
            public int SendDT;
            public int ReadDT;
            public int VobMultInc;
            public int Control;
            public int ReserveFlags;
            public int VarTyp;
            public int AttribReadWrite;
            public int MaxMausN;
            public int SondNr;
            public int SponTyp;
            public int MldgDT;
            public int MldgAT;
            public int SendAT;
            public int TlgrTyp;
            public int KF2HiWord;
            public int KF2LoWord;
            public string GrpTextEN;
            public string EinheitDE;
            public string EinheitEN;
            public int MarkeTyp;
            public int MarkeInf;
            public int VarPuf;
            public int AdrTyp;
            public int Flags;
            public int TabStart;
            public int TabEnd;
            public int VarIndex;
            public int XFlagIndex;
            public int ParSatzIndex;
            public int QuitIndex;
            public int UrsMP;
            public int MasterMP;
            public int SWKonfigMP;
            public int SonderMP;
            public int MasterMPinv;
        }

        /// <summary>
        /// Holds a VobX/VobY pair, which loadBaseDModTable uses as a dictionary key. The default
        /// constructor starts at 0/0.
        /// </summary>
        public class CMPKey
        {
            public int m_VobX;
            public int m_VobY;

            public CMPKey()
            {
                m_VobX = 0;
                m_VobY = 0;
            }

            public CMPKey(int _VobX, int _VobY)
            {
                m_VobX = _VobX;
                m_VobY = _VobY;
            }
        }

        public class CRecOfTextSelTab
        {
            public int TlgrSend;
            public int TlgrRecv;
            public string MPText;
            public string TextDE;
            public int IntSend;
            public int IntRecv;
            public string TextEN;
        }

        public class CRecConfigMP
        {
            public int TlgrSend;
            public int TlgrRecv;
            public int Index;
        }

        public class CMenuTab
        {
            public string kapNr;
            public string textDE;
            public string textEN;
            public int firstMP;
            public int lastMP;
            public int menuId;
        }

        public class CRecMPIndex
        {
            public int iMPAddr;
            public int iMPIdx;
        }

        public class CRecLANNERELGa
        {
            public int iMPIdx;
        }

        public class CRecVDEWGa
        {
            public int iMPIdx;
        }

        public class CRecAckMP
        {
            public int Adr;
            public int Index;
        }

        public class CRecBitList
        {
            public int Index;
            public int Kennung;
        }

        public class CRecMeasList
        {
            public int Index;
        }

        public class CRecWarn
        {
            public int iMPAddr;
            public int iMPIdx;
        }

        public class CRecMMIText
        {
            public string textDE;
            public string textEN;
        }

        public class CRecModbusAddr
        {
            public int ModbusAddr;
            public int recNr;
        }

        public class CRecCSObject
        {
            private string strObjectName;
            private int iObjID;

            public string ObjectName
            {
                get
                {
                    return strObjectName;
                }
                set
                {
                    strObjectName = value;
                }
            }

            public int ObjID
            {
                get
                {
                    return iObjID;
                }
                set
                {
                    iObjID = value;
                }
            }

            public CRecCSObject()
            {
                strObjectName = "";
                iObjID = 0;
            }

            public CRecCSObject(string _strObjectName, int _iObjID)
            {
                strObjectName = _strObjectName;
                iObjID = _iObjID;
            }
        }

        public class CRecMPAccessObject
        {
            private int iMPindex;
            private int iVOBx;
            private int iVOBy;
            private TenAccessObject enAccessObject;

            public CRecMPAccessObject()
            {
                iMPindex = 0;
                iVOBx = 0;
                iVOBy = 0;
                enAccessObject = TenAccessObject.eeCSO_NotAssigned;
            }

            public CRecMPAccessObject(int _MPindex, int _VOBx, int _VOBy)
            {
                iMPindex = _MPindex;
                iVOBx = _VOBx;
                iVOBy = _VOBy;
                enAccessObject = TenAccessObject.eeCSO_NotAssigned;
            }

            public CRecMPAccessObject(int _MPindex, int _VOBx, int _VOBy, TenAccessObject _enAccessObject)
            {
                iMPindex = _MPindex;
                iVOBx = _VOBx;
                iVOBy = _VOBy;
                enAccessObject = _enAccessObject;
            }

            public int VOBx
            {
                get
                {
                    return iVOBx;
                }
                set
                {
                    iVOBx = value;
                }
            }

            public int VOBy
            {
                get
                {
                    return iVOBy;
                }
                set
                {
                    iVOBy = value;
                }
            }

            public TenAccessObject AccessObject
            {
                get
                {
                    return enAccessObject;
                }
                set
                {
                    enAccessObject = value;
                }
            }
        }

        public class CRecCSOperObject
        {
            private string strFctName;
            private byte bASDU;
            private byte bTlgrByte2;
            private byte bFUN;
            private byte bINF;
            private string strApplActnName;
            private string strCSObject;

            public string FctName
            {
                get
                {
                    return strFctName;
                }
                set
                {
                    strFctName = value;
                }
            }

            public byte ASDU
            {
                get
                {
                    return bASDU;
                }
                set
                {
                    bASDU = value;
                }
            }

            public byte TlgrByte2
            {
                get
                {
                    return bTlgrByte2;
                }
                set
                {
                    bTlgrByte2 = value;
                }
            }

            public byte FUN
            {
                get
                {
                    return bFUN;
                }
                set
                {
                    bFUN = value;
                }
            }

            public byte INF
            {
                get
                {
                    return bINF;
                }
                set
                {
                    bINF = value;
                }
            }

            public string ApplActnName
            {
                get
                {
                    return strApplActnName;
                }
                set
                {
                    strApplActnName = value;
                }
            }

            public string CSObject
            {
                get
                {
                    return strCSObject;
                }
                set
                {
                    strCSObject = value;
                }
            }

            public CRecCSOperObject()
            {
                strFctName = "";
                bASDU = 0;
                bTlgrByte2 = 0;
                bFUN = 0;
                bINF = 0;
                strApplActnName = "";
                strCSObject = "";
            }

            public CRecCSOperObject(string _strFctName, byte _bASDU, byte _bTlgrByte2, byte _bFUN, byte _bINF, string _strApplActnName, string _strCSObject)
            {
                strFctName = _strFctName;
                bASDU = _bASDU;
                bTlgrByte2 = _bTlgrByte2;
                bFUN = _bFUN;
                bINF = _bINF;
                strApplActnName = _strApplActnName;
                strCSObject = _strCSObject;
            }
        }

        public class CRecCSAction
        {
            private string strActionName;
            private byte bASDU;
            private byte bActionID;
            private string strCSAction;

            public string ActionName
            {
                get
                {
                    return strActionName;
                }
                set
                {
                    strActionName = value;
                }
            }

            public byte ASDU
            {
                get
                {
                    return bASDU;
                }
                set
                {
                    bASDU = value;
                }
            }

            public byte ActionID
            {
                get
                {
                    return bActionID;
                }
                set
                {
                    bActionID = value;
                }
            }

            public string CSAction
            {
                get
                {
                    return strCSAction;
                }
                set
                {
                    strCSAction = value;
                }
            }

            public CRecCSAction()
            {
                strActionName = "";
                bASDU = 0;
                bActionID = 0;
                strCSAction = "";
            }

            public CRecCSAction(string _strActionName, byte _bASDU, byte _bActionID, string _strCSAction)
            {
                strActionName = _strActionName;
                bASDU = _bASDU;
                bActionID = _bActionID;
                strCSAction = _strCSAction;
            }
        }

        /// <summary>
        /// A function group with an ID, a description and a semicolon-separated category list.
        /// </summary>
        public class CFctGrp
        {
            private string _strID;
            private string _strDescription;
            private string _strCategoryList;

            public CFctGrp(string strID, string strDescription, string strCategory)
            {
                _strID = strID;
                _strDescription = strDescription;
                _strCategoryList = strCategory;
            }

            public string strID
            {
                get
                {
                    return _strID;
                }
                set
                {
                    _strID = value;
                }
            }

            public string strDescription
            {
                get
                {
                    return _strDescription;
                }
                set
                {
                    _strDescription = value;
                }
            }

            public string strCategoryList
            {
                get
                {
                    return _strCategoryList;
                }
                set
                {
                    // Setting this property adds to the list instead of replacing it. Starting
                    // from "" and then setting "A" and "B" gives "A;B".
                    if (_strCategoryList.Length == 0)
                    {
                        _strCategoryList = value;
                        return;
                    }
                    _strCategoryList = _strCategoryList + ";" + value;
                }
            }

            /// <summary>
            /// Uses substring matching, so "A" is also found in "AB;C".
            /// </summary>
            public bool isInCategory(string strItem)
            {
                return _strCategoryList.Contains(strItem);
            }

            /// <summary>
            /// True only when the whole list equals the item, that is, when it holds one category.
            /// </summary>
            public bool isCategory(string strItem)
            {
                return _strCategoryList == strItem;
            }
        }

        public class TDatenart2
        {
            public byte vobX;
            public byte vobY;
            public ushort wert;
            public byte undef;
        }

        public class TDatenart5
        {
            public byte vobX;
            public byte vobY;
            public int wert;
            public byte undef;
        }

        public class TDatenart100Kopf
        {
            public byte vobX;
            public byte vobY;
            public byte undef;
            public byte anz;
        }

        public class TDatenart100Verkn
        {
            public byte op;
            public ushort wert;
        }

        public class TDatenart200
        {
            public byte vobX;
            public byte vobY;
            public byte undef;
            private string m_text;

            public string text
            {
                get
                {
                    return m_text;
                }
                // Stored text is cut to at most 20 characters, and null is kept as null.
                set
                {
                    m_text = value;
                    if (m_text != null && m_text.Length > 20)
                    {
                        m_text = m_text.Substring(0, 20);
                    }
                }
            }
        }

        /// <summary>
        /// One country entry in CountryCodes. CodeFileName is the single language character used in
        /// file names.
        /// </summary>
        public struct CountryCodeItems
        {
            public int IntCntryCode;
            public char CodeFileName;
            public string CntryName;
            public string LngName;
            public string NativeName;
            public string GermanName;

            public CountryCodeItems(int _IntCntryCode, char _CodeFileName, string _CntryName, string _LngName, string _NativeName, string _GermanName)
            {
                IntCntryCode = _IntCntryCode;
                CodeFileName = _CodeFileName;
                CntryName = _CntryName;
                LngName = _LngName;
                NativeName = _NativeName;
                GermanName = _GermanName;
            }

            /// <summary>
            /// entry of the initial list (country name, code text, font name, font handle); assignCountryCodes replaces it
            /// </summary>
            public CountryCodeItems(string _CntryName, string _CntryCode, string _FontName, IntPtr _hFont)
                : this(0, ' ', _CntryName, "", "", "")
            {
                // Unparsable code text leaves IntCntryCode at 0, because TryParse writes 0 on
                // failure. The font name and handle arguments are not stored.
                int.TryParse(_CntryCode, out IntCntryCode);
            }
        }

        public class Datenart2AltType
        {
            public byte vobX;
            public byte vobY;
            public byte undef;
            public ushort wert;
        }

        /// <summary>
        /// Describes one telegram type. The definition range is compared case-sensitively against
        /// "PRIVATE" and "COMPATIBLE".
        /// </summary>
        public class CRecTlgrTyp
        {
            private int m_iTlgrTyp;
            private char m_cSponTyp;
            private char m_GIcapable;
            private string m_DefinitionRange;
            private string m_Description;

            public CRecTlgrTyp(int _iTlgrTyp, char _cSponTyp, char _GIcapable, string _DefinitionRange, string _Description)
            {
                TlgrTyp = _iTlgrTyp;
                SponTyp = _cSponTyp;
                GIcapable = _GIcapable;
                DefinitionRange = _DefinitionRange;
                Description = _Description;
            }

            public bool isPrivate()
            {
                return DefinitionRange == "PRIVATE";
            }

            public bool isCompatible()
            {
                return DefinitionRange == "COMPATIBLE";
            }

            /// <summary>
            /// Any GI marker other than '-' counts as capable, including a blank or unexpected
            /// character.
            /// </summary>
            public bool isGIcapable()
            {
                return !(GIcapable == '-');
            }

            public int TlgrTyp
            {
                get
                {
                    return m_iTlgrTyp;
                }
                set
                {
                    m_iTlgrTyp = value;
                }
            }

            public char SponTyp
            {
                get
                {
                    return m_cSponTyp;
                }
                set
                {
                    m_cSponTyp = value;
                }
            }

            public char GIcapable
            {
                get
                {
                    return m_GIcapable;
                }
                set
                {
                    m_GIcapable = value;
                }
            }

            public string DefinitionRange
            {
                get
                {
                    return m_DefinitionRange;
                }
                set
                {
                    m_DefinitionRange = value;
                }
            }

            public string Description
            {
                get
                {
                    return m_Description;
                }
                set
                {
                    m_Description = value;
                }
            }
        }

        /// <summary>
        /// Pairs a telegram type number with its spontaneous type character. As a struct, it
        /// compares field by field under default equality.
        /// </summary>
        public struct TKeyTlgrType
        {
            public int TlgrType;
            public char SponType;

            public TKeyTlgrType(int _TlgrType, char _SponType)
            {
                TlgrType = _TlgrType;
                SponType = _SponType;
            }
        }

        #endregion records
    }
}
