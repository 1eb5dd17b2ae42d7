/*
 * Extracts device identification values from a semicolon-separated text file. Each data line holds
 * five fields: a hash, a description, two coordinates and a value. Lines are read through the
 * inherited ReadFile, which skips the first line. The getters for type, major and minor version,
 * language and F number share cached fields: when the requested field is empty, they call
 * analyseDevIDFile, which reads the whole file once and fills every field whose description prefix
 * it recognises. The constructor and setFileName store the path and empty the cache, so the next
 * getter reads the new file. getDeviceFeature reads the file again on every call to look up one
 * value, and changDevTypeToHdrFormat rewrites a type string into the "LL DDD" header form.
 */
using System;
using System.Linq;

namespace SyvaLin.GeneralUtilities
{
    public class CDeviceIDFile : CcsvFile
    {
        /// <summary>
        /// This is the path of the file. When it is null or empty, both parsing methods return at
        /// once, so every getter and getDeviceFeature returns "".
        /// </summary>
        private string m_strDevFileName;

        /// <summary>
        /// These descriptions are matched as prefixes of the description field, with case- and
        /// culture-sensitive String.Compare. Any text in the file after the constant is ignored.
        /// </summary>
        private const string m_sstrDevType = "Device type";
        private const string m_sstrDevVersion = "Software version";
        private const string m_sstrDevMajorVersion = "Software version 6XX";
        private const string m_sstrDevMinorVersion = "Software version 7XX";
        private const string m_sstrDev2ndLng = "Language version";
        private const string m_sstrDevFNumber = "F number";

        /// <summary>
        /// These are cached results. An empty string means "not yet found", and it makes the
        /// matching getter parse the file.
        /// </summary>
        private string m_strDevTypeNr;
        private string m_strDevType;
        private string m_strDevVersionMajor;
        private string m_strDevVersionMinor;
        private string m_strDev2ndLng;
        private string m_strDevFNumber;

        // constructor
        public CDeviceIDFile(string strFileName)
        {
            m_strDevFileName = strFileName;

            // Clearing here puts "" rather than null in every cached field, so the first getter
            // call triggers a parse.
            clearMemberVariables();
        }

        public void setFileName(string strFileName)
        {
            m_strDevFileName = strFileName;

            // Clearing after the path changes discards values read from the previous file; without
            // it, the getters would keep returning those old values.
            clearMemberVariables();
        }

        public string getDeviceType()
        {
            // Only an empty cache triggers a parse. If the file has no "Device type" row, the
            // field stays empty and every later call reads the file again.
            if (String.IsNullOrEmpty(m_strDevType))
            {
                analyseDevIDFile();
            }

            return m_strDevType;
        }

        public string changDevTypeToHdrFormat(string strDevType)
        {
            // Returns "" for null, empty, or any input that fits none of the three patterns. The
            // three checks run in sequence on the same variable. After the five-character case
            // inserts a space, the string has six characters, so the later four-character check
            // cannot also fire.
            string strDevTypeHdrFormat = "";

            if (string.IsNullOrEmpty(strDevType))
            {
                return strDevTypeHdrFormat;
            }

            // Six characters already in "LL DDD" form pass through unchanged, for example "PX
            // 432".
            if ((strDevType.Length == 6) && Char.IsLetter(strDevType[0]) && Char.IsLetter(strDevType[1]) && (strDevType[2] == ' ') 
                && Char.IsDigit(strDevType[3]) && Char.IsDigit(strDevType[4]) && Char.IsDigit(strDevType[5]))
            {
                // valid format with  ' ' already present
                strDevTypeHdrFormat = strDevType;
            }

            // Only the two leading letters are checked here, not the digits; for example, "PX432"
            // becomes "PX 432".
            if ((strDevType.Length == 5) && Char.IsLetter(strDevType[0]) && Char.IsLetter(strDevType[1]))
            {
                // invalid format without ' ' leading digits (if present)
                strDevType = strDevType.Insert(2, " ");
                strDevTypeHdrFormat = strDevType;
            }

            // This is a single letter followed by a digit, the form getDeviceType produces. For
            // example, "P432" splits into "P" and "432", which are looked up in
            // FormatDeviceTypeDescriptor's table.
            if ((strDevType.Length == 4) && Char.IsLetter(strDevType[0]) 
                        && Char.IsDigit(strDevType[1]))
            {
                // invalid format without leading ' ' and without leading digit and  ' ' 
                string strTypeLetter = strDevType.Substring(0, 1);
                string strTypeDigits = strDevType.Substring(1, 3);

                strDevType = FormatDeviceTypeDescriptor(strTypeLetter, strTypeDigits);
                strDevTypeHdrFormat = strDevType;
            }
            return strDevTypeHdrFormat;
        }

        public string getDeviceVersionMajor()
        {
            // The stored value carries a leading '-' added by analyseDevIDFile, for example
            // "-605". As with the type, an empty cache sends every call back to the file.
            if (String.IsNullOrEmpty(m_strDevVersionMajor))
            {
                analyseDevIDFile();
            }

            return m_strDevVersionMajor;
        }

        public string getDeviceVersionMinor()
        {
            // This has the same caching as the major version. The value also carries a leading
            // '-', for example "-705".
            if (String.IsNullOrEmpty(m_strDevVersionMinor))
            {
                analyseDevIDFile();
            }

            return m_strDevVersionMinor;
        }

        // get secondary language version (for device)

        public string getDevice2ndLng()
        {
            // The cached value is only the part of the language row's value before its first '.'.
            if (String.IsNullOrEmpty(m_strDev2ndLng))
            {
                analyseDevIDFile();
            }

            return m_strDev2ndLng;
        }

        // get F number (for device)
        public string getDeviceFNumber()
        {
            if (String.IsNullOrEmpty(m_strDevFNumber))
            {
                analyseDevIDFile();
            }

            return m_strDevFNumber;
        }

        // get device features towards ix (column) and iy (row), start with ix = 0 and iy = 0
        public string getDeviceFeature(int ix, int iy)
        {
            // Passing null as the description selects the coordinate lookup. A negative ix or iy
            // never matches, so the result is "".
            return getDeviceFeature(ix, iy, null);
        }

        // get device features towards specified description
        public string getDeviceFeature(string strSearchDescription)
        {
            // Both coordinates are -1, so a null or empty description matches nothing and returns
            // "".
            return getDeviceFeature(-1, -1, strSearchDescription);
        }

        /// <summary>
        /// clear the "persistent" member variables (which are returned by functions) 
        /// </summary>
        private void clearMemberVariables()
        {
            // These are empty strings rather than null, so each getter's IsNullOrEmpty test sends
            // the next call to analyseDevIDFile.
            m_strDevType = "";
            m_strDevTypeNr = "";

            m_strDevVersionMajor = "";
            m_strDevVersionMinor = "";
            m_strDev2ndLng = "";

            m_strDevFNumber = "";
        }
        /// <summary>
        /// Private function to get a device feature towards its column and row (ix, iy)
        /// </summary>
        /// <param name="ix">column</param>
        /// <param name="iy">row</param>
        /// <returns>string (value of a specified field) </returns>
        /// <param name="strSrchDescription">specifies an alternatice description, which  takes priority over columns and rows if specified</param>
        private string getDeviceFeature(int ix, int iy, string strSrchDescription)
        {
            string strValue = "";

            if (String.IsNullOrEmpty(m_strDevFileName))
            {
                return strValue;
            }

            // anonymous type needed if joined query is not applied
            var fields = from line in ReadFile(m_strDevFileName)
                          select new
                          {
                              // The query runs lazily as the foreach enumerates it. Each line must
                              // split into at least five ';' parts; a shorter line throws
                              // IndexOutOfRangeException when the loop reaches it.
                              fields = line.Split(';')
                          } into a
                          select new
                          {
                              strHash = a.fields[0],
                              strDescription = a.fields[1],
                              strX = a.fields[2],
                              strY = a.fields[3],
                              strValue = a.fields[4]
                          };

            foreach (var a in fields)
            {
                // A non-empty description takes priority: the coordinates are then ignored, and
                // the row's description must equal it exactly.
                if (!String.IsNullOrEmpty(strSrchDescription))
                {
                    if (String.Compare(a.strDescription, strSrchDescription) == 0)
                    {
                        strValue = a.strValue.Trim();
                    }
                }
                else
                {
                    if ((ix >= 0) && (iy >= 0))  // return -1 or -2 to get "no match"
                    {
                        // The third field is compared with ix and the fourth with iy. An empty
                        // coordinate field counts as 0, so a row with both fields blank matches
                        // (0, 0). A non-numeric field makes Convert.ToInt32 throw FormatException.
                        Int32 iRow = !string.IsNullOrEmpty(a.strX) ? Convert.ToInt32(a.strX) : 0;
                        Int32 iCol = !string.IsNullOrEmpty(a.strY) ? Convert.ToInt32(a.strY) : 0;
                        if ((ix == iRow) && (iy == iCol))
                        {
                            strValue = a.strValue.Trim();
                        }
                    }
                }
                // The loop stops at the first matching row whose trimmed value is non-empty. A
                // match with a blank value does not stop it, so a later matching row can supply
                // the result.
                if (!String.IsNullOrEmpty(strValue))
                {
                    break;   // match found 
                }
            }

            return strValue;

        }

        /// <summary>
        /// analyse the device ID file section with the device type and other important member variables for the device check
        /// </summary>
        /// <returns></returns>
        private Int32 analyseDevIDFile()
        {
            // Returns -1 only when no path is set; otherwise it returns 0, whether or not any row
            // matched. The getters ignore this result.
            Int32 iret = 0;
            if (String.IsNullOrEmpty(m_strDevFileName))
            {
                return -1;
            }

            var fields = from line in ReadFile(m_strDevFileName)
                         select new
                         {
                             fields = line.Split(';')
                         } into a
                         select new
                         {
                             strHash = a.fields[0],
                             strDescription = a.fields[1],
                             strX = a.fields[2],
                             strY = a.fields[3],
                             strValue = a.fields[4]
                         };

            // Each row is tested against the prefixes in order, and continue skips the remaining
            // tests once one matches. A later row with the same prefix overwrites the earlier
            // value.
            foreach (var a in fields)
            {
                if (String.Compare(a.strDescription, 0, m_sstrDevType, 0, m_sstrDevType.Length) == 0)
                {
                    m_strDevTypeNr = a.strValue.Trim();
                    // For example, the value " 432 " is trimmed to "432" and the type is stored as
                    // "P432".
                    m_strDevType = addClassifyingLetter(m_strDevTypeNr);
                    continue;
                }

                // This test must come before the generic "Software version" test, because
                // "Software version 6XX" also starts with that shorter prefix. In reversed order,
                // these rows would fall into the fallback branch instead.
                if (String.Compare(a.strDescription, 0, m_sstrDevMajorVersion, 0, m_sstrDevMajorVersion.Length) == 0)
                {
                    string strTmp = a.strValue.Trim();
                    // The leading '-' is part of the stored value, for example "605" becomes
                    // "-605". CP30BinaryFiles.createBinFileHeaderDevDataBasic removes it again.
                    m_strDevVersionMajor = '-' + strTmp;
                    continue;
                }

                if (String.Compare(a.strDescription, 0, m_sstrDevMinorVersion, 0, m_sstrDevMinorVersion.Length) == 0)
                {
                    string strTmp = a.strValue.Trim();
                    m_strDevVersionMinor = '-' + strTmp;
                    continue;
                }

                if (String.Compare(a.strDescription, 0, m_sstrDevVersion, 0, m_sstrDevVersion.Length) == 0)
                {
                    // use the version string for backup only if not already available (with older devices)  
                    if (String.IsNullOrEmpty(m_strDevVersionMajor) && String.IsNullOrEmpty(m_strDevVersionMinor))
                    {
                        string strTmp = a.strValue.Trim();
                        string[] strFirstThenSecondNumber = strTmp.Split('.');
                        m_strDevVersionMajor = '-' + strFirstThenSecondNumber[0];
                        m_strDevVersionMinor = "-7" + strFirstThenSecondNumber[1];
                    }
                    continue;
                }

                if (String.Compare(a.strDescription, 0, m_sstrDev2ndLng, 0, m_sstrDev2ndLng.Length) == 0)
                {
                    m_strDev2ndLng = a.strValue.Trim();

                    // clean up remainin characters like "_U3"
                    string[] strSzrSplit = m_strDev2ndLng.Split('.');
                    // For example, "123.U3" keeps "123", and a value without '.' is kept whole.
                    m_strDev2ndLng = strSzrSplit[0];    // remove the rest

                    continue;
                }

                if (String.Compare(a.strDescription, 0, m_sstrDevFNumber, 0, m_sstrDevFNumber.Length) == 0)
                {
                    m_strDevFNumber = a.strValue.Trim();

                    continue;
                }
            }
            return iret;
        }

        /// <summary>
        /// add P in front of the numeric part of the P device type despriotor only
        /// the C is fixed for ePACs 
        /// </summary>
        /// <param name="strDevTypeNr"></param>
        /// <returns></returns>
        private string addClassifyingLetter(string strDevTypeNr)
        {
            string strType = "";

            // Only 202, 232, 242 and 434, compared exactly, get "C"; everything else gets "P". For
            // example, "202" gives "C202", "0202" gives "P0202", and "" gives "P". That result is
            // non-empty, so it does not trigger another parse.
            if ((String.Compare(strDevTypeNr, "202") == 0) || (String.Compare(strDevTypeNr, "242") == 0)
                || (String.Compare(strDevTypeNr, "232") == 0) || (String.Compare(strDevTypeNr, "434") == 0))
            {
                strType = "C" + strDevTypeNr;
            }
            else
            {
                strType = "P" + strDevTypeNr;
            }

            return strType;
        }

        /// <summary>
        /// format the device type (two parts, letter and 3 digit number)
        /// </summary>
        /// <param name="strDevLetter"></param>
        /// <param name="strDevNumber"></param>
        /// <returns></returns>
        private string FormatDeviceTypeDescriptor(string strDevLetter, string strDevNumber)
        {
            string strDesriptor = "";

            // Returns "" unless the letter has exactly one character and the number exactly three.
            if ((strDevLetter.Length != 1) || (strDevNumber.Length != 3))
            {
                return strDesriptor;
            }

            // For listed numbers, the two-letter prefix comes from this table and the passed
            // letter is ignored; for example, ("C", "432") gives "PX 432". The four numbers that
            // addClassifyingLetter marks with "C" map to CF or CX prefixes here.
            switch (strDevNumber)
            {
                case "122" :
                    {
                        strDesriptor = "PX 122";
                        break;
                    }
                case "130":
                    {
                        strDesriptor = "PX 130";
                        break;
                    }
                case "132":
                    {
                        strDesriptor = "PX 132";
                        break;
                    }
                case "138":
                    {
                        strDesriptor = "PX 138";
                        break;
                    }
                case "139":
                    {
                        strDesriptor = "PX 139";
                        break;
                    }
                case "202":
                    {
                        strDesriptor = "CF 202";
                        break;
                    }
                case "232":
                    {
                        strDesriptor = "CX 232";
                        break;
                    }
                case "242":
                    {
                        strDesriptor = "CF 242";
                        break;
                    }
                case "321":
                    {
                        strDesriptor = "PU 321";
                        break;
                    }
                case "341":
                    {
                        strDesriptor = "PK 341";
                        break;
                    }
                case "352":
                    {
                        strDesriptor = "PF 352";
                        break;
                    }
                case "421":
                    {
                        strDesriptor = "PS 421";
                        break;
                    }
                case "430":
                    {
                        strDesriptor = "PX 430";
                        break;
                    }
                case "431":
                    {
                        strDesriptor = "PS 431";
                        break;
                    }
                case "432":
                    {
                        strDesriptor = "PX 432";
                        break;
                    }
                case "433":
                    {
                        strDesriptor = "PX 433";
                        break;
                    }
                case "434":
                    {
                        strDesriptor = "CX 434";
                        break;
                    }
                case "435":
                    {
                        strDesriptor = "PX 435";
                        break;
                    }
                case "436":
                    {
                        strDesriptor = "PX 436";
                        break;
                    }
                case "437":
                    {
                        strDesriptor = "PX 437";
                        break;
                    }
                case "438":
                    {
                        strDesriptor = "PX 438";
                        break;
                    }
                case "439":
                    {
                        strDesriptor = "PX 439";
                        break;
                    }
                case "441":
                    {
                        strDesriptor = "PS 441";
                        break;
                    }
                case "451":
                    {
                        strDesriptor = "PS 451";
                        break;
                    }
                case "462":
                    {
                        strDesriptor = "PS 462";
                        break;
                    }
                case "481":
                    {
                        strDesriptor = "PM 481";
                        break;
                    }
                case "482":
                    {
                        strDesriptor = "PS 482";
                        break;
                    }
                case "492":
                    {
                        strDesriptor = "PS 492";
                        break;
                    }
                case "521":
                    {
                        strDesriptor = "PD 521";
                        break;
                    }
                case "530":
                    {
                        strDesriptor = "PX 530";
                        break;
                    }
                case "531":
                    {
                        strDesriptor = "PD 531";
                        break;
                    }
                case "532":
                    {
                        strDesriptor = "P? 532";
                        break;
                    }
                case "551":
                    {
                        strDesriptor = "PD 551";
                        break;
                    }
                case "552":
                    {
                        strDesriptor = "PD 552";
                        break;
                    }
                case "571":
                    {
                        strDesriptor = "PD 571";
                        break;
                    }
                case "591":
                    {
                        strDesriptor = "PD 591";
                        break;
                    }
                case "630":
                    {
                        strDesriptor = "PX 630";
                        break;
                    }
                case "631":
                    {
                        strDesriptor = "PX 631";
                        break;
                    }
                case "632":
                    {
                        strDesriptor = "PX 632";
                        break;
                    }
                case "633":
                    {
                        strDesriptor = "PX 633";
                        break;
                    }
                case "634":
                    {
                        strDesriptor = "PX 634";
                        break;
                    }
                case "638":
                    {
                        strDesriptor = "PX 638";
                        break;
                    }
                case "721":
                    {
                        strDesriptor = "PQ 721";
                        break;
                    }
                case "722":
                    {
                        strDesriptor = "PQ 722";
                        break;
                    }
                case "731":
                    {
                        strDesriptor = "PQ 731";
                        break;
                    }
                case "741":
                    {
                        strDesriptor = "PQ 741";
                        break;
                    }
                case "762":
                    {
                        strDesriptor = "PQ 762";
                        break;
                    }
                case "792":
                    {
                        strDesriptor = "PQ 792";
                        break;
                    }
                case "830":
                    {
                        strDesriptor = "MX 830";
                        break;
                    }
                case "932":
                    {
                        strDesriptor = "PD 932";
                        break;
                    }
                case "982":
                    {
                        strDesriptor = "PS 982";
                        break;
                    }
                default :
                    {
                        // An unlisted number keeps the given letter, followed by "_ " and the
                        // number. For example, ("P", "999") gives "P_ 999", which still has six
                        // characters.
                        strDesriptor = strDevLetter + "_ " + strDevNumber;
                        break;
                    }

            }
            return strDesriptor;
        }
    }
}
