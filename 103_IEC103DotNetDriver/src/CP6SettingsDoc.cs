/*
 * Holds one device settings document: a data model (P6DMOD) with its parameter values, a
 * parameter/instruction file (CParamFile), three comment buffers and a change state per MP. Each
 * open or new path names a data-model file and derives a device name from it through
 * makeDModToDeviceName. prepareDataModel then loads the model and builds the state list, the
 * parameters are read into it, and storeOrgValues snapshots the result. saveParamFile rebuilds the
 * device and file comments, writes both files, resets changed states and takes a fresh snapshot.
 * Selections, progress and cancel holders are set by callers and only stored here.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using IEC103DotNetDriver.SR;
using IEC103DotNetDriver.Module;
using System.IO;
using IEC103DotNetDriver.Bridge;

namespace IEC103DotNetDriver
{
    /// <summary>
    /// Document for one device settings file; the open methods or OnNewDocument must succeed before
    /// the model, state and save members are used.
    /// </summary>
    public class CP6SettingsDoc : CDocument
    {
        /// <summary>
        /// Values kept in m_vecMPStates, one per MP; prepareDataModel sets the three non-changed
        /// ones and saveParamFile turns MP_CHANGED back into MP_NOT_CHANGED.
        /// </summary>
        private const short MP_NOT_CHANGED = 0;
        private const short MP_CHANGED = 1;
        private const short MP_READ_ONLY = 2;
        private const short MP_READ_ONLY_FPC = 3;

        /// <summary>
        /// Task codes compared with theApp.m_tempInfo.task in OnNewDocument.
        /// </summary>
        private const int NONE_TASK = 0;
        private const int NEW_DOCUMENT_TASK = 4;

        public CP6App theApp { get; set; }
        private string m_strDModName;
        private string m_strDeviceName;
        /// <summary>
        /// Fixed-size comment buffers that are read with the parameters and rewritten in place by
        /// saveParamFile.
        /// </summary>
        private char[] m_szUserComment= new char[Parameters.TEXTLEN];
        private char[] m_szDeviceComment= new char[Parameters.TEXTLEN];
        private char[] m_szFileComment= new char[Parameters.TEXTLEN];
        private CParamFile m_ParamFile = new CParamFile();
        private P6DMOD m_DMod = new P6DMOD();
        /// <summary>
        /// Snapshot of values, texts and logic tables taken by storeOrgValues after each load or
        /// save; the arrays are created on the first call and reused afterwards.
        /// </summary>
        private TParamWert[] m_pParamWertOrg;
        private TLogikTab[] m_pLogikTabOrg;
        private TTextMPTab[] m_pTextMPTabOrg; // [IEC60870-5-103]
        private string mPathName;
        /// <summary>
        /// Index i holds the state of MP i; filled in prepareDataModel and bounds-checked by
        /// getMPState and setMPState.
        /// </summary>
        private List<short> m_vecMPStates = new List<short>();
        private List<int> m_selectedMPs = new List<int>();
        private List<uint> m_selectedGroups = new List<uint>();
        private ProgressPtr mProgressPtr;
        private CancelPtr mCancelPtr;

        public CP6SettingsDoc(CP6App app)
        {
            theApp = app;
        }

        /// <summary>
        /// Opens a parameter file whose data-model name is read from the file itself with country
        /// code 0; returns false and queues an error message on any failed step.
        /// </summary>
        public virtual bool OnOpenDocument(string lpszPathName)
        {
            int ret;
            char[] szDModName = new char[Parameters.BUFLEN];
            m_strDModName = string.Empty;

            // Reads the name of the data model that the parameter file was made with into
            // szDModName.
            ret = P6DMOD.getBasedDModName(lpszPathName, ref szDModName, 0);
            if (ret != (int)IEC103_Errors.IEC103_OK)
            {
                /* Fehlermeldung anzeigen */
                string msg = Resources.LoadString(Resources.P6MSG_E_PARAM);
                string msgErr;
                // Adds a detail line for the three known codes; any other code gets an empty
                // detail line under the general message.
                switch (ret)
                {
                    case (int)IEC103_Errors.IEC103_ERR_OPEN_FILE:
                        msgErr = string.Format(Resources.LoadString(Resources.P6MSG_E_OPENFILE), lpszPathName);
                        break;
                    case (int)IEC103_Errors.IEC103_ERR_CHECKSUM_ERROR:
                        msgErr = Resources.LoadString(Resources.P6MSG_E_CHECKSUM);
                        break;
                    case (int)IEC103_Errors.IEC103_ERR_NO_MEM_AVAILABLE:
                        msgErr = Resources.LoadString(Resources.P6MSG_E_MEMORY);
                        break;
                    default:
                        msgErr = "";
                        break;
                }
                msg = msg + "\n" + msgErr;
                theApp.AddErrorMsg(msg);

                return false;
            }
            // The fixed-size buffer is trimmed at its end before the name is joined to the
            // configured data-model directory.
            m_strDModName = new string(szDModName).TrimEnd(CBinFile.trimmingTable);
            m_strDModName = Path.Combine(theApp.Config.strDMDir, m_strDModName);

            // The full path is passed, but only the file name part is checked and turned into the
            // device name.
            ret = makeDModToDeviceName(m_strDModName, out szDModName);
            m_strDeviceName = new string(szDModName).TrimEnd(CBinFile.trimmingTable);
            if (ret != (int)IEC103_Errors.IEC103_OK)
            {
                string msg = Resources.LoadString(Resources.P6MSG_E_DMODFILENAME);
                theApp.AddErrorMsg(msg);   
                return false;
            }

            getDModNameLanguage(m_strDModName);

            if(!prepareDataModel())
                return false; 

            // The protocol file path in the log directory and the localized texts are handed to
            // ReadParameter for its messages.
            string defFile  = Path.Combine(theApp.Config.strLogDir, Parameters.szPARPROT);
            string szValue     = Resources.LoadString(Resources.P6MSG_E_VALUE);
            string szMPA       = Resources.LoadString(Resources.P6MSG_E_MPA);
            string szInvalBool = Resources.LoadString(Resources.P6MSG_E_INVALBOOLOPERAND);
            string szOpChgNot  = Resources.LoadString(Resources.P6MSG_E_OPCHANGEDTONOT);
            string szOpChgd    = Resources.LoadString(Resources.P6MSG_E_OPCHANGED);
            string szChkLogEqn = Resources.LoadString(Resources.P6MSG_E_CHECKCORRECTLOGICEQN);

            ret = theApp.ReadParameter(
                ref m_DMod, 
                lpszPathName, 
                m_szUserComment, 
                m_szDeviceComment, 
                m_szFileComment, 
                defFile,
                szValue, szMPA, szInvalBool, szOpChgNot, szOpChgd, szChkLogEqn);
            // A negative result aborts the open; a positive one continues, and the document is
            // then built as for zero.
            if (ret < 0)
                return false;
            if (ret > 0)
            {
                defFile = Path.Combine(theApp.Config.strLogDir, Parameters.szPARPROT);
                string msg = Resources.LoadString(Resources.P6MSG_Q_PARAMDATLESEN);
                string s = string.Format(msg, Parameters.szPARPROT);
            }

            // The instruction file takes the same name as the parameter file and is read after the
            // parameters.
            m_ParamFile.setFileName(lpszPathName);
            m_ParamFile.readFile();
           
            SetPathName(lpszPathName);

            // Taken last so the snapshot matches the loaded values.
            storeOrgValues();

            theApp.ResetLastSendTime();

            return true;
        }

        /// <summary>
        /// Same sequence as OnOpenDocument, but the data-model path is given by the caller and the
        /// parameter file is not asked for it.
        /// </summary>
        public virtual bool OnOpenDocumentForceDM(string lpszPathName, string lpszDatamodelPath)
        {
            int ret;
            char[] szDModName = new char[Parameters.BUFLEN];
            m_strDModName = lpszDatamodelPath;

            ret = makeDModToDeviceName(m_strDModName, out szDModName);
            m_strDeviceName = new string(szDModName).TrimEnd(CBinFile.trimmingTable);
            if (ret != (int)IEC103_Errors.IEC103_OK)
            {
                string msg = Resources.LoadString(Resources.P6MSG_E_DMODFILENAME);
                theApp.AddErrorMsg(msg);
                return false;
            }

            getDModNameLanguage(m_strDModName);

            if (!prepareDataModel())
                return false; 

            string defFile      = Path.Combine(theApp.Config.strLogDir, Parameters.szPARPROT);
            string szValue      = Resources.LoadString(Resources.P6MSG_E_VALUE);
            string szMPA        = Resources.LoadString(Resources.P6MSG_E_MPA);
            string szInvalBool  = Resources.LoadString(Resources.P6MSG_E_INVALBOOLOPERAND);
            string szOpChgdNot  = Resources.LoadString(Resources.P6MSG_E_OPCHANGEDTONOT);
            string szOpChgd     = Resources.LoadString(Resources.P6MSG_E_OPCHANGED);
            string szChkLogEqn  = Resources.LoadString(Resources.P6MSG_E_CHECKCORRECTLOGICEQN);

            ret = theApp.ReadParameter(ref m_DMod, 
                lpszPathName, 
                m_szUserComment, 
                m_szDeviceComment, 
                m_szFileComment, 
                defFile,
                szValue, szMPA, szInvalBool, szOpChgdNot, szOpChgd, szChkLogEqn);
            if (ret < 0)
                return false;
            if (ret > 0)
            {
                defFile = Path.Combine(theApp.Config.strLogDir, Parameters.szPARPROT);
                string msg = Resources.LoadString(Resources.P6MSG_Q_PARAMDATLESEN);
                string s = string.Format(msg, Parameters.szPARPROT);
            }

            m_ParamFile.setFileName(lpszPathName);
            m_ParamFile.readFile();
          
            SetPathName(lpszPathName);

            storeOrgValues();

            theApp.ResetLastSendTime();

            return true;
        }

        /// <summary>
        /// Same sequence as OnOpenDocument, but countryCode is passed to getBasedDModName in place
        /// of 0.
        /// </summary>
        public virtual bool OnOpenDocumentForceLang(string lpszPathName, int countryCode)
        {
            int ret = 0;

            char[] szDModName = new char[Parameters.BUFLEN];

            ret = P6DMOD.getBasedDModName(lpszPathName, ref szDModName, countryCode);
            if (ret != (int)IEC103_Errors.IEC103_OK)
            {
                /* Fehlermeldung anzeigen */
                string msg = Resources.LoadString(Resources.P6MSG_E_PARAM);
                string msgErr = string.Empty;
                // With no default branch, codes other than the three listed leave msgErr empty.
                switch (ret)
                {
                    case (int)IEC103_Errors.IEC103_ERR_OPEN_FILE:
                        msgErr = string.Format("{0}{1}", Resources.LoadString(Resources.P6MSG_E_PARAM), lpszPathName);
                        break;
                    case (int)IEC103_Errors.IEC103_ERR_CHECKSUM_ERROR:
                        msgErr = Resources.LoadString(Resources.P6MSG_E_CHECKSUM);
                        break;
                    case (int)IEC103_Errors.IEC103_ERR_NO_MEM_AVAILABLE:
                        msgErr = Resources.LoadString(Resources.P6MSG_E_MEMORY);
                        break;
                }
                msg = msg + "\n" + msgErr;
                theApp.AddErrorMsg(msg);

                return false;
            }
            m_strDModName = new string(szDModName).TrimEnd(CBinFile.trimmingTable);
            // Joined with a backslash here rather than with Path.Combine.
            m_strDModName = theApp.Config.strDMDir + "\\" + m_strDModName;

            ret = makeDModToDeviceName(m_strDModName, out szDModName);
            m_strDeviceName = new string(szDModName).TrimEnd(CBinFile.trimmingTable);
            if (ret != (int)IEC103_Errors.IEC103_OK)
            {
                string msg = Resources.LoadString(Resources.P6MSG_E_DMODFILENAME);
                theApp.AddErrorMsg(msg);
                
                return false;
            }

            getDModNameLanguage(m_strDModName);

            if (!prepareDataModel())
                return false; 

            string defFile = Path.Combine(theApp.Config.strLogDir, Parameters.szPARPROT);
            string szValue = Resources.LoadString(Resources.P6MSG_E_VALUE);
            string szMPA = Resources.LoadString(Resources.P6MSG_E_MPA);
            string szInvalBool = Resources.LoadString(Resources.P6MSG_E_INVALBOOLOPERAND);
            string szOpChgNot = Resources.LoadString(Resources.P6MSG_E_OPCHANGEDTONOT);
            string szOpChgd = Resources.LoadString(Resources.P6MSG_E_OPCHANGED);
            string szChkLogEqn = Resources.LoadString(Resources.P6MSG_E_CHECKCORRECTLOGICEQN);
            ret = theApp.ReadParameter(
                    ref m_DMod,
                    lpszPathName,
                    m_szUserComment,
                    m_szDeviceComment,
                    m_szFileComment,
                    defFile,
                    szValue, szMPA, szInvalBool, szOpChgNot, szOpChgd, szChkLogEqn);
            if (ret < 0)
                return false;
            if (ret > 0)
            {
                defFile = Path.Combine(theApp.Config.strLogDir, Parameters.szPARPROT);
                string msg = Resources.LoadString(Resources.P6MSG_Q_PARAMDATLESEN);
                string s = string.Format(msg, Parameters.szPARPROT);
            }

            m_ParamFile.setFileName(lpszPathName);
            m_ParamFile.readFile();
           
            SetPathName(lpszPathName);

            storeOrgValues();

            theApp.ResetLastSendTime();

            return true;
        }

        /// <summary>
        /// Neue Defaultparameter belegen
        /// </summary>
        /// <returns></returns>
        private int storeOrgValues()
        {
            // Receives each text entry from getTextMPTab before it is copied into the snapshot.
            char[] szBezeichnung = new char[Parameters.TEXTLEN];
            int i, j;
            int n;
            int LogikTabIndex;

            if (m_pParamWertOrg == null)
            {
                m_pParamWertOrg = new TParamWert[m_DMod.getAnzMP()];
            }
            if (m_pParamWertOrg == null)
            {
                return -1;
            }

            // Undef is stored as a byte: 1 when isValueDef is false for the MP, 0 when it is true.
            for (i = 0; i < m_DMod.getAnzMP(); i++)
            {
                m_pParamWertOrg[i]       = new TParamWert();
                m_pParamWertOrg[i].wert  = m_DMod.getValue(i);
                m_pParamWertOrg[i].undef = Convert.ToByte(!m_DMod.isValueDef(i));
            }

            n = m_DMod.getAnzTextMPTab();
            if (m_pTextMPTabOrg == null)
            {
                m_pTextMPTabOrg = new TTextMPTab[n];
            }
            if (m_pTextMPTabOrg == null)
            {
                return -1;
            }
            for (i = 0; i < n; i++)
            {
                m_pTextMPTabOrg[i] = new TTextMPTab();
                // Copies TEXTMPLEN characters on success; on any other result the entry is
                // TEXTMPLEN spaces instead.
                if (m_DMod.getTextMPTab(i, ref szBezeichnung) == (int)IEC103_Errors.IEC103_OK)
                {
                    System.Array.Copy(szBezeichnung, m_pTextMPTabOrg[i].text, Parameters.TEXTMPLEN);
                }
                else
                {
                    char c = ' ';
                    m_pTextMPTabOrg[i].text = new string(c, Parameters.TEXTMPLEN).ToCharArray();
                }
            }

            if (m_pLogikTabOrg == null)
            {
                m_pLogikTabOrg = new TLogikTab[m_DMod.getAnzLogikTab()];
            }
            if (m_pLogikTabOrg == null)
            {
                return -1;
            }
            // Every table entry starts empty so that tables no MP refers to stay with zero items.
            for (i = 0; i < m_DMod.getAnzLogikTab(); i++)
            {
                m_pLogikTabOrg[i]          = new TLogikTab();
                m_pLogikTabOrg[i].anzItems = 0;
                m_pLogikTabOrg[i].aIndex   = null;
                m_pLogikTabOrg[i].aOp      = null;
            }
            deleteOrgLogikTabs();
            // Each MP with a logic table index other than -1 and a nonzero link count fills that
            // table with its n link indices and operators; e.g. n = 3 gives arrays of length 3
            // filled from getLogikVkn and getLogikOp for j = 0, 1, 2.
            for (i = 0; i < m_DMod.getAnzMP(); i++)
            {
                LogikTabIndex = m_DMod.getLogikTabIndex(i);
                if (LogikTabIndex != -1)
                {
                    n = m_DMod.getAnzLogikVkn(i);
                    if (n != 0)
                    {
                        m_pLogikTabOrg[LogikTabIndex].anzItems = (UInt16)n;
                        m_pLogikTabOrg[LogikTabIndex].aIndex   = new UInt16[n];
                        m_pLogikTabOrg[LogikTabIndex].aOp      = new byte[n];
                        if (m_pLogikTabOrg[LogikTabIndex].aIndex == null ||
                            m_pLogikTabOrg[LogikTabIndex].aOp == null)
                        {
                            deleteOrgLogikTabs();
                            m_pLogikTabOrg = null;
                            return -1;
                        }

                        for (j = 0; j < n; j++)
                        {
                            m_pLogikTabOrg[LogikTabIndex].aIndex[j] = m_DMod.getLogikVkn(i, j);
                            m_pLogikTabOrg[LogikTabIndex].aOp[j]    = m_DMod.getLogikOp(i, j);
                        }
                    }
                }
            }

            return 0;
        }

        /// <summary>
        /// Drops the index and operator arrays of every logic table in the snapshot and sets its
        /// item count to 0; expects m_pLogikTabOrg to hold getAnzLogikTab entries.
        /// </summary>
        private void deleteOrgLogikTabs()
        {
            for (int i = 0; i < m_DMod.getAnzLogikTab(); i++)
            {
                if (m_pLogikTabOrg[i].aIndex != null)
                {
                    m_pLogikTabOrg[i].aIndex = null;
                }
                if (m_pLogikTabOrg[i].aOp != null)
                {
                    m_pLogikTabOrg[i].aOp = null;
                }
                m_pLogikTabOrg[i].anzItems = 0;
            }

        }

        internal void SetPathName(string pathName)
        {
            mPathName = pathName;
        }


        /// <summary>
        /// Loads the data model in the configured language and appends one state per MP; returns
        /// false when ReadDataModel gives a nonzero result.
        /// </summary>
        private bool prepareDataModel()
        {
            // Language settings are set up first because ReadDataModel is given
            // theApp.Config.wDMLanguage.
            theApp.initLanguageSettings();

            int ret = theApp.ReadDataModel(ref m_DMod, m_strDModName, theApp.Config.wDMLanguage);
            // A nonzero read result returns false here, so only a zero result reaches the
            // state list.
            if (ret != 0)
                return false;

            m_vecMPStates.Capacity = m_DMod.getAnzMP();
            for (int i = 0; i < m_DMod.getAnzMP(); i++)
            {
                // Read-only is tested before read-only FPC, so an MP that is both gets
                // MP_READ_ONLY.
                if (m_DMod.isMPReadOnly(i))
                {
                    m_vecMPStates.Add((short)MP_READ_ONLY);
                }
                else if (m_DMod.isMPReadOnlyFPC(i))
                {
                    m_vecMPStates.Add((short)MP_READ_ONLY_FPC);
                }
                else
                {
                    m_vecMPStates.Add((short)MP_NOT_CHANGED); // Default Einstellung
                }
            }

            return true;
        }

        /// <summary>
        /// Takes the file name without extension and converts its seventh character (index 6) with
        /// charToNumber; names of six characters or fewer give 0.
        /// </summary>
        public static int getDModNameLanguage(string szDModName)
        {
            string dmodName = Path.GetFileNameWithoutExtension(szDModName);

            if (dmodName.Length > 6)
            {
                return P6DMOD.charToNumber(dmodName.ToCharArray()[6]);
            }

            return 0; // NONE
        }

        /// <summary>
        /// Checks a data-model file name and builds the device name from it; returns 0 on success
        /// and -1 on any failed check, with szGerName always set to an array as long as the file
        /// name.
        /// </summary>
        public static int makeDModToDeviceName(string szDModName, out char[] szGerName)
        {
            int l;
            char[] szDMod; 
            char[] szTemp = new char[Parameters.SHORTBUFLEN];
            

            // Lower-cased first, so the checks for 'g' and 'x' ignore case; the result is
            // upper-cased at the end.
            szDMod = Path.GetFileName(szDModName).ToLower().ToCharArray();
            szGerName = new char[szDMod.Length];

            /* allgemeine Filenameprüfung */
            if (szDMod.Length != 12) return -1;
            /* Buchstabe G danach */
            if (szDMod[0] != 'g') return -1;
            // The character at index 7 must convert to Parameters.DMODREV.
            l = P6DMOD.charToNumber(szDMod[7]);
            if (l != Parameters.DMODREV)
                return -1;
            if (szDMod[8] != '.') return -1;
            szTemp[0] = szDMod[9];
            szTemp[1] = szDMod[10];
            szTemp[2] = szDMod[11];
            szTemp[3] = '\0';
            if (!Char.IsDigit(szTemp[0]) || !Char.IsDigit(szTemp[1]) || !Char.IsDigit(szTemp[2]))
                return -1;
            // The extension must be three digits from 001 to 999; "000" is rejected.
            l = Convert.ToInt32(new string(szTemp, 0, 3));
            if (l < 1 || l > 999)
                return -1;
            // Example: with characters 1 to 5 being a, b, c, d, e and extension 017, the result is
            // "AB CDE - 017"; if character 2 is 'x' it is left out, giving "ACDE - 017" followed
            // by two zero characters.
            if (szDMod[2] != 'x')
            {
                szGerName[0] = szDMod[1];
                szGerName[1] = szDMod[2];
                szGerName[2] = ' ';
                szGerName[3] = szDMod[3];
                szGerName[4] = szDMod[4];
                szGerName[5] = szDMod[5];
                szGerName[6] = ' ';
                szGerName[7] = '-';
                szGerName[8] = ' ';
                szGerName[9] = szDMod[9];
                szGerName[10] = szDMod[10];
                szGerName[11] = szDMod[11];
            }
            else
            {
                szGerName[0] = szDMod[1];
                szGerName[1] = szDMod[3];
                szGerName[2] = szDMod[4];
                szGerName[3] = szDMod[5];
                szGerName[4] = ' ';
                szGerName[5] = '-';
                szGerName[6] = ' ';
                szGerName[7] = szDMod[9];
                szGerName[8] = szDMod[10];
                szGerName[9] = szDMod[11];
            }

            szGerName = new string(szGerName).ToUpper().ToCharArray();

            return 0;
        }

        /// <summary>
        /// Maps the two bytes to an MP index through the data model's getMPIndex.
        /// </summary>
        public int GetSettingIdx(byte x, byte y)
        {
            return m_DMod.getMPIndex(x, y);
        }

        public void PrintSetting(int idx)
        {

        }

        /// <summary>
        /// Local time as year/month/day hours:minutes:seconds.milliseconds in 24-hour form; the "/"
        /// in the format is replaced by the current culture's date separator.
        /// </summary>
        public static string Now()
        {
            return DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss.fff");
        }

        /// <summary>
        /// Hands the file name to the data model's writeMPDescr.
        /// </summary>
        public void DumpSettingsToFile(string fileName)
        {
            m_DMod.writeMPDescr(fileName);
        }

        public void SetValue(int idx, int value)
        {
            m_DMod.setValue(idx, value);
        }

        internal P6DMOD GetDataModel()
        {
            return m_DMod;
        }

        internal void SetCancelPtr(CancelPtr cancelPtr)
        {
            mCancelPtr = cancelPtr;
        }

        internal void SetProgressPtr(ProgressPtr progressPtr)
        {
            mProgressPtr = progressPtr;
        }

        /// <summary>
        /// Does nothing until SetProgressPtr has stored a holder.
        /// </summary>
        internal void SetProgress(int progress)
        {
            if(mProgressPtr != null)
                mProgressPtr.m_iProgress = progress;
        }
       
        internal IEnumerable<int> SelectedMPs
        {
            get { return m_selectedMPs; }
        }

        internal IEnumerable<uint> SelectedGroups
        {
            get { return m_selectedGroups; }
        }

        /// <summary>
        /// Replaces the selection with the single MP given, cast to int.
        /// </summary>
        internal void SetSelectedMP(uint mp)
        {
            ClearSelectedMPs();
            if(mp >= 0)
                m_selectedMPs.Add((int)mp);
        }

        internal void AddSelectedMP(int mp) 
        {
            m_selectedMPs.Add(mp);
        }
           
        internal void AddSelectedGroup(uint grpId)
        {
            m_selectedGroups.Add(grpId);
        }

        internal void ClearSelectedMPs() 
        {
            m_selectedMPs.Clear();
        }

        internal void ClearSelectedGroups() 
        {
            m_selectedGroups.Clear();
        }

        /// <summary>
        /// Returns the state as a character, or '\0' when recNr is outside both the model's MP
        /// count and the state list; '\0' has the same value as MP_NOT_CHANGED.
        /// </summary>
        internal char getMPState(int recNr)
        {
            if(recNr < 0 || recNr >= m_DMod.getAnzMP() || recNr >= m_vecMPStates.Count)
                return '\0';
            return (char)m_vecMPStates[recNr];
        }
    
        /// <summary>
        /// Sets any byte value without checking it against the state constants; returns -1 for an
        /// index out of range and 0 otherwise.
        /// </summary>
        internal int setMPState(int recNr, byte state)
        {
            if(recNr < 0 || recNr >= m_DMod.getAnzMP() || recNr >= m_vecMPStates.Count)
                 return -1;
            m_vecMPStates[recNr] = state;
            return 0;
        }

        /// <summary>
        /// A recNr above int.MaxValue becomes negative when cast and is rejected; the short state
        /// is cut to its low byte, which leaves 0 to 3 unchanged.
        /// </summary>
        internal int setMPState(uint recNr, short state)
        {
            return setMPState((int)recNr, (byte)state);
        }
        
        /// <summary>
        /// Speicherung der parameterdatei
        /// </summary>
        /// <returns></returns>
        internal bool saveParamFile()
        {
            // Saves under the current path name.
            return saveParamFile(string.Empty, string.Empty);
        }

        /// <summary>
        /// Saves the parameter and instruction files under cstrFileSpec, or under the current path
        /// name when it is empty; returns false only when the resulting name is empty.
        /// </summary>
        internal bool saveParamFile(string cstrFileSpec, string cstrUserComment)
        {
            // Reused later to hold the file revision text passed to makeFileComment.
            char[] szSchnittstelle = new char[Parameters.BUFLEN];
            /* Bisher gespeicherter Kommentar */
            char[] szDeviceType            = new char[Parameters.TEXTLEN];
            char[] szFunktIndent           = new char[Parameters.TEXTLEN];
            char[] szTextDatentyp          = new char[Parameters.TEXTLEN];
            char[] szHersteller            = new char[Parameters.TEXTLEN];

            char[] szAnwenderkommentar = new char[Parameters.TEXTLEN];
            char[] szOemKommentar      = new char[Parameters.TEXTLEN];
            int i;
            string cFileName = string.Empty;

            if (cstrFileSpec == "")
            {
                cFileName = GetPathName();
            }
            else
            {
                cFileName = cstrFileSpec;
                m_ParamFile.setFileName(cFileName);
            }

            if (cFileName == "")
            {
                return false;
            }

            // The instruction file is set to the same name as the parameter file, so with a given
            // file spec both go to the new name.
            m_ParamFile.setFileName(cFileName);

            // Herstellung neuen Gerätekommentar
            char[] dummy = null;

            {
                // altes Datum aufsplitten
                m_ParamFile.splitDeviceComment(m_szDeviceComment, ref dummy, ref szDeviceType, ref szFunktIndent,
                                               ref dummy, ref dummy, ref dummy, ref dummy,
                                               ref szTextDatentyp, ref szHersteller, ref dummy);

                // aktuelle Kommentare zusammenbauen
                m_ParamFile.getAdresseGeraet(ref szSchnittstelle);

                // Manufacturer choice: the configured name when it is not empty, else the one from
                // the old comment, else, when that starts with a zero character, the data model's;
                // each chosen one is passed through verifyManufacturerNameDevice.
                int hlen = NativeMethods.strlen(theApp.Config.szManufacturerDevice);
                string s = string.Empty;
                if (hlen > 0)
                {
                    s = theApp.verifyManufacturerNameDevice(theApp.Config.szManufacturerDevice);
                    NativeMethods.strcpy(szHersteller, s);
                }
                else if (szHersteller[0] == 0)
                {
                    s = theApp.verifyManufacturerNameDevice(m_DMod.getHersteller());
                    NativeMethods.strcpy(szHersteller, s);
                }

                // Rebuilds m_szDeviceComment from the split fields, the current interface address
                // and data-model details, with two fields left empty.
                m_ParamFile.makeDeviceComment(m_DMod.getDModVersion(), szDeviceType, szFunktIndent, szSchnittstelle, "", "", m_DMod.getGeraeteTyp(), szTextDatentyp, szHersteller, m_DMod.getDModRev(), ref m_szDeviceComment);
            }

            m_ParamFile.splitFileComment(m_szFileComment, ref dummy, ref szAnwenderkommentar, ref szOemKommentar, ref dummy, ref dummy);
            {
                char[] d;

                // Writes Parameters.PARDATREV_11 as decimal text into szSchnittstelle for the file
                // comment.
                NativeMethods.itoa((byte)Parameters.PARDATREV_11, ref szSchnittstelle, 10);
                d = ((char)0).ToString().ToCharArray(); // default
                m_ParamFile.makeFileComment(szSchnittstelle, szAnwenderkommentar, szOemKommentar, d, m_DMod.getCountryCode(), ref m_szFileComment);
            }

            // The parameters are written before the instruction file, both under cFileName.
            m_DMod.writeParameter(cFileName, m_szUserComment, m_szDeviceComment, m_szFileComment);

            // [IEC60870-5-103]
            m_ParamFile.writeFile(); // neue Anweisungen Datei schreiben

            // Flags für die geänderten Adressen zurücksetzen
            for (i = 0; i < m_vecMPStates.Count; i++)
            {
                // Only changed MPs are reset; read-only states stay as they are.
                if (m_vecMPStates[i] == (short)MP_CHANGED)
                    m_vecMPStates[i] = (short)MP_NOT_CHANGED;
            }

            // Kopie der Inhalt der Variablen in ein temp. Buffer zum Vergleich für Änderungen
            storeOrgValues();

            // Reported only if a progress holder was set.
            SetProgress(100);

            return true;
        }

        private string GetPathName()
        {
            return mPathName;
        }

        /// <summary>
        /// Builds a document from a data model's defaults; the model name comes from
        /// theApp.m_tempInfo when its task is NEW_DOCUMENT_TASK, otherwise from the name already
        /// held.
        /// </summary>
        internal bool OnNewDocument()
        {
            char[] szDModName = new char[Parameters.BUFLEN];

            if (theApp.m_tempInfo.task == NEW_DOCUMENT_TASK)
            {
                m_strDModName = theApp.m_tempInfo.str;
                // The task and its string are cleared so the request is taken only once.
                theApp.m_tempInfo.task = NONE_TASK;
                theApp.m_tempInfo.str = string.Empty;
            }

            int ret = makeDModToDeviceName(m_strDModName, out szDModName);

            // Unlike the open methods, the device name is not trimmed here.
            m_strDeviceName = new string(szDModName);
            if (ret != (int)IEC103_Errors.IEC103_OK)
            {
                string msg = Resources.LoadString(Resources.P6MSG_E_DMODFILENAME);
                theApp.AddErrorMsg(msg);
                return false;
            }

            if (!prepareDataModel())
                return false;

            // Applies the configured language to the loaded model when the app reports a change.
            if (theApp.isLanguageChanged())
                GetDataModel().setLanguage(theApp.Config.wDMLanguage);

            // Defaultwerte für Parameter belegen
            for (int i = 0; i < m_DMod.getAnzMP(); i++)
            {
                // setValueDef is called on every MP before the snapshot is taken.
                m_DMod.setValueDef(i);
            }

            // Link settings start from the last values kept in the app configuration.
            m_ParamFile.setBaudrate(theApp.Config.szLastBaud);
            m_ParamFile.setAdresseStation(theApp.Config.szLastFeldAdr);
            m_ParamFile.setAdresseGeraet(theApp.Config.szLastGeraeteAdr);
            m_ParamFile.setParity(theApp.Config.szLastParity);

            storeOrgValues();
            theApp.ResetLastSendTime();

            return true;
        }

        internal bool SetUserComment(string comment)
        {
            // A comment longer than TEXTLEN is refused and the buffer is left as it was; one of
            // exactly TEXTLEN is accepted.
            if (NativeMethods.strlen(comment) > Parameters.TEXTLEN)
                return false; 

            NativeMethods.strcpy(m_szUserComment, comment);
            return true;
        }

        internal char[] GetUserComment()
        {
            return m_szUserComment;
        }


        // [IEC60870-5-103]
        internal byte[] LoadPSL()
        {
            // Both PSL calls pass straight through to the parameter file object.
            return m_ParamFile.LoadPSL();
        }

        internal bool SavePSL(byte[] arr)
        {
            return m_ParamFile.SavePSL(arr);
        }
    }
}
