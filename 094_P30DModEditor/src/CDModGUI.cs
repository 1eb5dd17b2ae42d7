/*
 * Wraps a CsDMod.dataModel instance for a Windows Forms editor: it resolves input and output file
 * specs from command-line arguments, loads and saves the data model, and fills tree views, grids
 * and list controls from it. On load it snapshots each parameter record and each selection-table
 * text into change lists holding original and user-defined values; the storeUsrDef methods update
 * these lists and the undo and edited queries read them. Per-parameter getters and setters act on
 * the record chosen with setMPAccess and kept in m_MPA, and many return placeholders such as "=/="
 * or Indeterminate while none is chosen. Selection-table editing runs through a separate row list
 * rebuilt by createMPTable4Edit, which EdtSelTab_saveChangedItems writes back into the data model
 * and the change lists. A firmware include file can also be rewritten with the length of a data
 * model file.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using CsDMod.Uti;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Security.Permissions;
using CommandLine.Utility;


namespace P30DModEditor
{
    /// <summary>
    /// Simplify the usage of CDMod data and P30Editor GUI
    /// </summary>
    public class CDModGUI
    {
        #region constants
        /// <summary>
        /// Suffix appended to a whole file spec, extension included, by renameFileToSaveIt to name
        /// the backup copy, so "abc.spc" becomes "abc.spc_ORG".
        /// </summary>
        public const string scSaveFileExtension = "_ORG";
        /// <summary>
        /// Range marker: a menu entry whose first and last record both equal this value has no
        /// parameter range, and createDModTree and IsParameterAvailable test for it.
        /// </summary>
        private const Int32 I_PART = 65535;
        #endregion constants

        #region enumerations
        
        /// <summary>
        /// define the type of a DModRnD action
        /// </summary>
        public enum TOperationMode 
        { 
            /// <summary>
            /// In the code shown only the console mode changes behavior: adaptFirmwareIncludeFile
            /// prints its read/write error text to the console when this mode is set and messages
            /// are enabled.
            /// </summary>
            OPMODE_interactive, 
            OPMODE_console 
        };
        
        /// <summary>
        /// values of an MPA item. Each value may be set in the current implementation.
        /// </summary>
        public enum enChangeItemType 
        { 
            /// <summary>
            /// Each pair of members is handled by one storeUsrDefItem overload: description and
            /// value by the string overload, the two flags by the CheckState overload, FUN and INF
            /// by the int overload; any other combination returns -2 there.
            /// </summary>
            ITP_UsrDefDscrpt, 
            ITP_UsrDefValue, 
            ITP_UsrDefROFlag, 
            ITP_UsrDefInvFlag,
            ITP_UsrDefFUN,
            ITP_UsrDefINF
        };

        /// <summary>
        /// Selects which parameters count in IsParameterAvailable; only enNoSettings adds a check,
        /// the other members apply just the visibility tests.
        /// </summary>
        public enum TenParamTypeSelector
        {
            enNone, enAll, enSettings, enNoSettings
        };

        #endregion enumerations

        #region type definitions
        /// <summary>
        /// One snapshot per parameter record, built by createItemsOnChangeList: each Org field
        /// keeps the value read from the data model and the matching UsrDef field starts equal and
        /// receives the edits, so comparing a pair tells whether the record changed.
        /// </summary>
        public struct SMPItemsOnChange
        {
          /// <summary>
          /// Address text as given by getMPAText, which createItemsOnChangeList uses to check the
          /// list order against the data model.
          /// </summary>
          public string Addr;
          /// <summary>
          /// Position of the record in the data model and in listMPItemsOnChange; the link-update
          /// loops in storeUsrDefItem use it as the list index when writing an item back.
          /// </summary>
          public int    iRecNr;
          public string RefDscrpt;
          public string RegDscrptOrg;
          public string RegDscrptUsrDef;
          public double dDefaultValueOrg;
          public string strDefaultValueOrg;
          public double dDefaultValueUsrDef;
          public string strDefaultValueUsrDef;
          /// <summary>
          /// Reference-language default text; storeUsrDefItem searches it for another record's
          /// reference description to find values that point to that record.
          /// </summary>
          public string strDefaultValueRef;
          public CheckState ROFlagFPCOrg;
          public CheckState ROFlagUsrDef;
          public CheckState InvsblFlagOrg;
          public CheckState InvsblFlagUsrDef;
          public int        FUNOrg;
          public int        FUNUsrDef;
          public int        INFOrg;
          public int        INFUsrDef;
          /// <summary>
          /// Set by the store methods and EdtSelTab_saveChangedItems; cleared by UndoActualMP, by
          /// the CheckState store overload when nothing differs any more, and by rebuilding the
          /// list.
          /// </summary>
          public bool       MPisEdited;
        }

        /// <summary>
        /// One snapshot per selection-table text: RefText is the reference language, RegTextOrg the
        /// regional text as loaded and UsrText the edited regional text.
        /// </summary>
        public struct STabItemsOnChange
        {
            public string RefText;
            public string RegTextOrg;
            public string UsrText;
            /// <summary>
            /// Once true, storeUsrDefTabItem leaves it true; UndoActualMP recomputes it after
            /// restoring the text.
            /// </summary>
            public bool   isEdited;
        }

        
        /// <summary>
        /// Row model for the selection-table grid built by createMPTable4Edit; m_lstTabItems holds
        /// one per displayed row, and the grid row index equals the list index.
        /// </summary>
        private class TEditTabItem
        {
            #region member variables
            private string m_strRefText;
            private string m_strRegText;
            private int    m_iTabIndex;
            private int    m_iMPIndex;
            private bool   m_bEdited;
            private string m_strRefTextOrg;
            private string m_strRegTextOrg;
            /// <summary>
            /// Marks the row chosen by EdtSelTab_markRowAsActive; after that call at most one item
            /// in the list is set.
            /// </summary>
            private bool   m_bActiveItem;
            #endregion member variable

            #region properties
            public string strRefTextOrg { get { return m_strRefTextOrg; } }
            public string strRegTextOrg { get { return m_strRegTextOrg; } }
            public string strRefText    { get { return m_strRefText; } }
            public string strRegText    { get { return m_strRegText; } }
            public int    iTabIndex     { get { return m_iTabIndex; } }
            public int    iMPIndex      { get { return m_iMPIndex; } }
            public bool   bEdited       { get { return m_bEdited; } }
            #endregion //properties
            #region methods
            /// <summary>
            /// Texts are stored as given here; only setRegText cuts or pads them to 20 characters,
            /// and the reference original is copied from the reference text.
            /// </summary>
            public TEditTabItem(string _strRefText, string _strRegText, string _strRegTextOrg, int _iTabIndex, int _iMPIndex, bool _bEdited)
            {
                m_strRefText    = _strRefText;
                m_strRegText    = _strRegText;
                m_strRefTextOrg = _strRefText; // this text shall never be changed
                m_strRegTextOrg = _strRegTextOrg; // this text shall never be changed
                m_iTabIndex     = _iTabIndex;
                m_iMPIndex      = _iMPIndex;
                m_bEdited       = _bEdited;
                m_bActiveItem   = false;
            }

            /// <summary>
            /// mark this row as the active row
            /// </summary>
            public void setActive() { m_bActiveItem = true; }
            /// <summary>
            /// reset the flag, so that all rows may be inactive at the same time.
            /// </summary>
            public void clearActive() { m_bActiveItem = false; }
            /// <summary>
            /// returns the current active state of this table row
            /// </summary>
            public bool isActiveItem() { return m_bActiveItem; }

            /// <summary>
            /// set the regional text. Compare current text with original text to find out whether the value has been edited or not.
            /// </summary>
            /// <param name="_strRegText">new edited regional text</param>
            public void setRegText(string _strRegText) 
            {
                // Normalizes the text to exactly 20 characters: a 25-character text keeps its
                // first 20, "Off" gets 17 trailing spaces.
                if (_strRegText.Length > 20)
                {
                    _strRegText = _strRegText.Substring(0, 20);
                }
                if (_strRegText.Length < 20)
                {
                    _strRegText = _strRegText.PadRight(20);
                }

                m_strRegText = _strRegText;
                // Compared with the regional original given at construction, so storing that exact
                // text again clears the edited flag.
                m_bEdited = (m_strRegText != m_strRegTextOrg);
            }
            #endregion // methods
        }
        
        /// <summary>
        /// Current State for CheckBox, ComboBox, ...
        /// </summary>
        public enum TMultiState 
        { 
            /// <summary>
            /// Return type of getMPTypeGeneral, which yields only Indeterminate, NotSupported,
            /// AnalogType and SelectionType.
            /// </summary>
            False = 0, 
            True = 1, 
            Indeterminate = 2, 
            NotSupported = 3, 
            AnalogType = 4, 
            SelectionType = 5,
            MPTYPE_ANALOG = 6,
            MPTYPE_SELECTIONTAB = 7,
            MPTYPE_CONFIGTAB = 8,
            MPTYPE_MtoN = 9,
            MPTYPE_LOGIC = 10,
            MPTYPE_EMV_ANALOG = 11,
            MPTYPE_EMV_TABLE = 12,
            MPTYPE_RESET = 13,
            MPTYPE_DNP = 14,
            MPTYPE_TEXT = 15,
            MPTYP_BITSTREAM = 16
        };

        /// <summary>
        /// Current parameter selection made by setMPAccess: the two address parts, the record
        /// number used by the accessors, and a language index used for unit and MMI texts.
        /// </summary>
        private class CMPAAccess
        {
            private int m_iMPx;
            private int m_iMPy;
            private int m_iRecNr;
            /// <summary>
            /// Zero when built through the three-argument constructor, the one setMPAccess uses;
            /// setLanguage changes it.
            /// </summary>
            private int m_iLanguage;
            /// <summary>
            /// Set by setMPDefaultValue after it writes a value and exposed through IsValueSet.
            /// </summary>
            private bool m_bValueSet;
            #region properties
            public int iMPx { get { return m_iMPx; } }
            public int iMPy { get { return m_iMPy; } }
            public int iRecNr { get { return m_iRecNr; } }
            public int iLanguage { get { return m_iLanguage; } }
            public bool IsValueSet { get { return m_bValueSet; } }
            #endregion properties
            #region methods
            public CMPAAccess(int _iMPx, int _iMPy, int _iRecNr)
            {
                m_iMPx = _iMPx;
                m_iMPy = _iMPy;
                m_iRecNr = _iRecNr;
                m_iLanguage = 0;
                m_bValueSet = false;
            }
            public CMPAAccess(int _iMPx, int _iMPy, int _iRecNr, int _iLanguage)
            {
                m_iMPx = _iMPx;
                m_iMPy = _iMPy;
                m_iRecNr = _iRecNr;
                m_iLanguage = _iLanguage;
                m_bValueSet = false;
            }
            public void setLanguage(int _iLanguage)
            {
                m_iLanguage = _iLanguage;
            }

            public void ValueWasWritten()
            {
                m_bValueSet = true;
            }
            #endregion methods

        }

        #endregion type definitons

        #region member variables
        /// <summary>
        /// Checked by createParamAddressList: while true, records failing the visibility test are
        /// left out unless all parameters are requested.
        /// </summary>
        private bool                              m_bApplyFilter = true;

        private bool                              m_bShowMessages;
        /// <summary>
        /// The data model every query and edit is delegated to; created with the object and
        /// switched to filtering by Initialize.
        /// </summary>
        private CsDMod.dataModel                  m_DMod = new CsDMod.dataModel();
        private TOperationMode                    m_OpMode;
        private string                            m_strExeFile="";
        private string                            m_strDMod="";
        private string                            m_strOutPath="";
        private string                            m_strOutName="";
        private string                            m_strOutExt="";
        private string                            m_strOutDModSpec="";
        /// <summary>
        /// Holds a spec only when setStndrdDModSpec found the file; otherwise empty.
        /// </summary>
        private string                            m_strStndrdDMod = "";
        private string                            m_strInvalidFileName="";
        private string                            m_strCulture="";
        private bool                              m_bFormIinitialized;
        /// <summary>
        /// Set when a valid outPath or outName arrives from the command line; cleared by
        /// clearExternalRequestForSavingSpec.
        /// </summary>
        private bool                              m_ExternalRequestForSavingSpec;
        private bool                              m_bShowRnDSupport;
        private bool                              m_bShowRnDSupportComplete;
        private bool                              m_bDevelopmentSupport;
        private bool                              m_bDevelopmentSupportComplete;
        private string                            m_strLogSpec = "";
        /// <summary>
        /// Per-record change snapshots indexed by record number; rebuilt by createItemsOnChangeList
        /// and null before the first successful build.
        /// </summary>
        public  List<SMPItemsOnChange>            listMPItemsOnChange;
        /// <summary>
        /// Per-entry snapshots of the selection-table texts indexed by table index; built together
        /// with listMPItemsOnChange.
        /// </summary>
        public  List<STabItemsOnChange>           listTabItemsOnChange;
        /// <summary>
        /// Grid handed to the last createMPTable4Edit call.
        /// </summary>
        private DataGridView                      m_dgvMPTableEdit;
        private bool                              m_bVerbose = true;
        /// <summary>
        /// Row items of the selection table shown in the edit grid, rebuilt on each
        /// createMPTable4Edit call.
        /// </summary>
        private List<TEditTabItem>                m_lstTabItems;
        /// <summary>
        /// Cached symbols, created at first use at the height of the cell they go into and reused
        /// for all later rows.
        /// </summary>
        private Image                             m_ChangeSymbol = null;
        private Image                             m_EmptySymbol = null;
        /// <summary>
        /// Currently selected parameter; null until setMPAccess succeeds or after clearMPAccess,
        /// and many per-parameter methods return a placeholder while it is null.
        /// </summary>
        private CMPAAccess                        m_MPA = null;
        
        #endregion member variables

        #region methods

        /// <summary>
        /// Konstruktor
        /// </summary>
        public CDModGUI()
        {
            // Resets the path and mode fields and enables the data model filter.
            Initialize();
        }

        /// <summary>
        /// assign in interactive mode
        /// </summary>
        /// <param name="_OpMode">operation mode</param>
        public void setMode(TOperationMode _OpMode)
        {
            m_OpMode = _OpMode;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="Args">Command line parameter</param>
        public CDModGUI(string[] Args)
        {
            // Runs the same initialization as the parameterless constructor; arguments reach the
            // fields through checkCommandLine.
            Initialize();
        }

        /// <summary>
        /// switch display of error messages in-/on (true, if message shall be displayed. Otherwise false)
        /// </summary>
        public bool showMessages 
        {
            get { return m_bShowMessages; }
            set { m_bShowMessages = value; }
        }

        /// <summary>
        /// initialize class items
        /// </summary>
        private void Initialize()
        {
            m_strExeFile     = "";
            m_strDMod        = "";
            m_strOutPath     = "";
            m_strOutName     = "";
            m_strOutExt      = "";
            m_strStndrdDMod  = "";
            m_strCulture = "";
            m_bVerbose = true;
            m_bDevelopmentSupport = false;
            // Switches the data model to filtering when the object is built, before any file is
            // read through it.
            m_DMod.useFilter();
        }

        /// <summary>
        /// save state of user interface (form) -> intialized or not
        /// </summary>
        public bool FormInitialized 
        {
            // Write-only; IsFormInitialized reads the same field.
            set { m_bFormIinitialized = value; }
        }

        /// <summary>
        /// returns whether the main form has performed its initialization or not
        /// </summary>
        /// <returns>true, if main form was initialized yet. Otherwise false</returns>
        public bool IsFormInitialized 
        {
            get { return m_bFormIinitialized; }
        }

        /// <summary>
        /// assign DataModel Filename (valid for P30DModRnD!)
        /// </summary>
        /// <param name="strDModFile">full path and name of DMod file</param>
        /// <remarks>
        /// Assign a new DMod file and reset the DMod file related output file name and output file-extension
        /// </remarks>
        public void setDModFile(string strDModFile)
        {
            // The current spec is cleared first, so a missing file leaves no DMod file set and
            // keeps the rejected spec in m_strInvalidFileName.
            m_strDMod = "";
            if (!File.Exists(strDModFile))
            {
                m_strInvalidFileName = strDModFile;
                return;
            }
            m_strDMod = strDModFile;
            // Name and extension are reset so getDModSpec derives them from the new file, while
            // m_strOutPath keeps its value.
            m_strOutName = "";
            m_strOutExt = "";
            m_strInvalidFileName = "";
        }

        /// <summary>
        /// returns the complete DModSpec for output.
        /// </summary>
        /// <returns>DModSpec for output</returns>
        public string getDModSpec()
        {
            string strDModSpec = "";
            string strDModFileName = "";
            string strDModFileExt = "";
            string strFileNameForCheck = "";

            
            // The name falls back in order: explicit output name, name of the assigned DMod file,
            // name of the file the data model reports as loaded; the extension below follows the
            // same order.
            if (!string.IsNullOrEmpty(m_strOutName))
            {
                strDModFileName = m_strOutName;
            }
            else
            {
                if (!string.IsNullOrEmpty(DModName))
                {
                    strDModFileName = DModName;
                }
                else
                {
                    strDModFileName = Path.GetFileNameWithoutExtension(m_DMod.strDModFNameLoaded);
                }
            }
            if (!string.IsNullOrEmpty(m_strOutExt))
            {
                strDModFileExt = m_strOutExt;
            }
            else
            {
                if (!string.IsNullOrEmpty(DModExtension))
                {
                    strDModFileExt = DModExtension;
                }
                else
                {
                    strDModFileExt = Path.GetExtension(m_DMod.strDModFNameLoaded);
                }
            }

            strFileNameForCheck = strDModFileName + strDModFileExt;
            // When the data model accepts the combined name, it may rewrite it, and the base name
            // is taken again from the result; the extension kept is the one chosen before.
            if (m_DMod.parseDModFileName(strFileNameForCheck))
            {
                strFileNameForCheck = m_DMod.adjustDModFileName(strFileNameForCheck);
                strDModFileName = Path.GetFileNameWithoutExtension(strFileNameForCheck);
            }

            // Example: with no output path and DMod "C:\d\abc.spc" the result is "C:\d\abc.spc",
            // and "C:\d\" is cached as output path, so later calls reuse it even after
            // setDModFile.
            if (!string.IsNullOrEmpty(m_strOutPath))
            {
                strDModSpec = Path.Combine(m_strOutPath, strFileNameForCheck);
            }
            else
            {
                strDModSpec = Path.Combine(DModDirectory, strFileNameForCheck);
                m_strOutPath = DModDirectory;
            }
            // Caches the resolved parts so strOutName, strOutExt and strDModOut report what was
            // last returned.
            m_strOutName = strDModFileName;
            m_strOutExt = strDModFileExt;
            m_strOutDModSpec = strDModSpec;
            return strDModSpec;
        }
        /// <summary>
        /// Regular name as built by the data model, independent of the output settings used by
        /// getDModSpec.
        /// </summary>
        public string getDModSpecRegular()
        {
            return m_DMod.getRegularDModName();
        }

        public string getDModVersion()
        {
            return m_DMod.getDModVersion();
        }

        public string getDeviceType()
        {
            return m_DMod.getDeviceType();
        }
        public string getRgnlLngName()
        {
            return m_DMod.getRgnlLanguageName();
        }
        public string getRgnlLngCode()
        {
            return m_DMod.getRgnlLanguageCode();
        }
        public string getRgnlLngFileID()
        {
            return m_DMod.getRgnlLanguageFileID();
        }
        public string getProturaFontName()
        {
            return m_DMod.getProturaFontName();
        }
        /// <summary>
        /// renew checksum for target file
        /// </summary>
        /// <param name="_TargetFile"></param>
        /// <param name="_SavedTarget"></param>
        /// <param name="_NewFile"></param>
        /// <returns>0 = ok</returns>
        /// <remarks>Copy the content of SavedTarget to _NewFile and overwrite the checksum position of the saved 
        /// file with the binary checksum of the TargetFile</remarks>
        public int renewCheckSum(string _TargetFile, string _SavedTarget, string _NewFile)
        {
            // Delegates wholly to the data model; the return code comes from there.
            return m_DMod.renewCheckSum(_TargetFile, _SavedTarget, _NewFile);
        }

        /// <summary>
        /// returns whether a DModFile was supplied or not
        /// </summary>
        /// <returns>true - DModFile was already supplied, otherwise false</returns>
        public bool IsDModLoaded 
        {
            get { return m_DMod.IsDataModelLoaded; }
        }


        /// <summary>
        /// DModFile name
        /// </summary>
        public string strDataModel 
        {
            get { return m_strDMod; } 
        }

        /// <summary>
        /// returns an invalid DModSpec (use this for debugging only)
        /// </summary>
        /// <returns>an invalid DMod SPecification</returns>
        public string strInvalidFileName 
        {
            get { return m_strInvalidFileName; } 
        }

        /// <summary>
        /// returns the path of the supplied DModFile
        /// </summary>
        /// <returns>path of DModSpec</returns>
        public string DModDirectory 
        {
            get 
            {
                // Empty when no DMod file is set; otherwise the directory always ends with a
                // backslash, e.g. "C:\d\abc.spc" gives "C:\d\".
                if (string.IsNullOrEmpty(m_strDMod))
                {
                    return "";
                }
                else
                {
                    string strDModDirectory = Path.GetDirectoryName(m_strDMod);
                    if (!strDModDirectory.EndsWith("\\"))
                    {
                        strDModDirectory += "\\";
                    }
                    return strDModDirectory;
                }
            } 
        }

        /// <summary>
        /// get the DModName as given by the SPC file
        /// </summary>
        public string DModName 
        {
            get 
            {
                // Empty when no DMod file is assigned, which makes getDModSpec fall back to the
                // loaded file name.
                return Path.GetFileNameWithoutExtension(m_strDMod);
            }
        }

        public string DModExtension 
        {
            get
            {
                return Path.GetExtension(m_strDMod);
            }
        }

        /// <summary>
        /// returns the output subdirectory
        /// </summary>
        public string strOutPath 
        {
            get { return m_strOutPath; } 
        }

        /// <summary>
        /// returns the output DMod name
        /// </summary>
        public string strOutName 
        {
            get { return m_strOutName; } 
        }

        /// <summary>
        /// returns the output file extension name
        /// </summary>
        public string strOutExt 
        {
            get { return m_strOutExt; }
        }

        /// <summary>
        /// returns the complete output DModFileSpec
        /// </summary>
        public string strDModOut 
        {
            get { return m_strOutDModSpec; } 
        }

        /// <summary>
        /// returns the culture format description (should NOT be set)
        /// </summary>
        public string strCulture 
        {
            get { return m_strCulture; }
            set { m_strCulture = value; }
        }

        /// <summary>
        /// clear the culture format description.
        /// </summary>
        /// <remarks>
        /// depending on the system the application runs on, specific formating (e.g. decimal separator)
        /// is done. Normally this is what is to be expected, although it sometimes can confuse... so clear
        /// this string for clearing the setting and resume with standard settings.
        /// 
        /// </remarks>
        public void clearCulture() 
        {
            m_strCulture = ""; 
        }

        /// <summary>
        /// returns the level of displayed/informative messages
        /// </summary>
        public bool bVerbose
        {
            get { return m_bVerbose; }
        }

        /// <summary>
        /// returns whether the application shall run in DEVELOPMENT MODE
        /// </summary>
        public bool bDevelopmentSupport
        {
            get { return m_bDevelopmentSupport; }
            set { m_bDevelopmentSupport = value; }
        }

        /// <summary>
        /// returns whether additional DModRND specific parameters are to be handled
        /// </summary>
        public bool bDevelopmentSupportComplete
        {
            get { return m_bDevelopmentSupportComplete; }
            set { m_bDevelopmentSupportComplete = value; }
        }

        /// <summary>
        /// evaluate command line parameter and assign data to class members
        /// </summary>
        /// <param name="Args">program parameter</param>
        public void checkCommandLine(string[] Args)
        {
            // Named options are looked up in this parser by key; a null result means the option
            // was not given.
            CommandLine.Utility.Arguments CmndLineArgs = new CommandLine.Utility.Arguments(Args);

            // Both are cleared even when no arguments follow, so a call without arguments leaves
            // no DMod file and no output path.
            m_strDMod = "";
            m_strOutPath = "";

            if (Args.Length == 0)
            {
                return;
            }
            // The first element is stored as the executable spec, so a positional DMod file is
            // looked for only in the second.
            m_strExeFile = Args[0];

            if (Args.Length <= 1)
            {
                return;
            }

            string strSpecDMod = Args[1];
            // A second argument starting with "/" is taken as an option, so no positional DMod
            // file is set; the empty spec then goes through setDModFile's missing-file branch.
            if (strSpecDMod.StartsWith("/"))
            {
                setDModFile("");
            }
            else
            {
                setDModFile(strSpecDMod);
            }

            // Options run after the positional file and each setter validates its value; since
            // setDModFile clears output name and extension, a DMod option discards a preceding
            // outName while the saving request stays set.
            if (CmndLineArgs["outPath"] != null)
            {
                setOutPath(CmndLineArgs["outPath"]);
            }
            if (CmndLineArgs["outName"] != null)
            {
                setOutName(CmndLineArgs["outName"]);
            }
            if (CmndLineArgs["standard"] != null)
            {
                setStndrdDModSpec(CmndLineArgs["standard"]);
            }
            if (CmndLineArgs["culture"] != null)
            {
                m_strCulture = CmndLineArgs["culture"];
            }
            if (CmndLineArgs["verbose"] != null)
            {
                m_bVerbose = true;
            }
            if (CmndLineArgs["log"] != null)
            {
                setLogSpec(CmndLineArgs["log"]);
            }
            if (CmndLineArgs["DMod"] != null)
            {
                setDModFile(CmndLineArgs["DMod"]);
            }
            if (CmndLineArgs["RnD"] != null)
            {
                m_bDevelopmentSupport = true;
            }
            // RnDComplete implies RnD, so both flags are set.
            if (CmndLineArgs["RnDComplete"] != null)
            {
                m_bDevelopmentSupport = true;
                m_bDevelopmentSupportComplete = true;
            }
            // Either spelling sets only the development flag, like RnD.
            if (CmndLineArgs["extended"] != null || 
                CmndLineArgs["ext"] != null)
            {
                m_bDevelopmentSupport = true;
            }
        }


        /// <summary>
        /// returns whether instead of the original output file also additional other files shall be processed or not
        /// </summary>
        public bool ExternalRequestForSavingSpec
        {
            get { return m_ExternalRequestForSavingSpec ; }
        }

        public void clearExternalRequestForSavingSpec()
        {
            m_ExternalRequestForSavingSpec = false;
        }

        /// <summary>
        /// setOutPath - assign the output path name for the spc file output. 
        /// </summary>
        /// <param name="strOutPath">valid output pathname</param>
        /// <remarks>
        /// The path must exist, otherwise the output path is cleared.
        /// </remarks>
        private void setOutPath(string strOutPath)
        {
            // An unknown directory leaves the output path empty, so getDModSpec falls back to the
            // DMod directory.
            m_strOutPath = "";
            if (!Directory.Exists(strOutPath))
            {
                return;
            }  
            m_strOutPath = strOutPath;
            m_ExternalRequestForSavingSpec = true;
        }

        /// <summary>
        /// new output spc file name
        /// </summary>
        /// <param name="strOutName">valid file name</param>
        private void setOutName(string strOutName)
        {
            m_strOutName = "";
            // Empty names and names with characters invalid for a file name are rejected and leave
            // the name empty; the extension field then keeps its previous value.
            if (string.IsNullOrEmpty(strOutName) ||
                strOutName.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
            {
                return;
            }

            // Split into base name and extension, e.g. "new.spc" gives "new" and ".spc"; a value
            // without a dot yields an empty extension, and getDModSpec then uses the DMod file's
            // extension.
            m_strOutName = Path.GetFileNameWithoutExtension(strOutName);
            m_strOutExt = Path.GetExtension(strOutName);
            m_ExternalRequestForSavingSpec = true;
        }

        private void setLogSpec(string _strLogSpec)
        {
            m_strLogSpec = "";
            m_strLogSpec = _strLogSpec;
        }

        /// <summary>
        /// assign a link to a DMod standard file
        /// </summary>
        /// <param name="strStndrdDMod">standard DMod file with path spec</param>
        /// <remarks>
        /// Can be used to compare the supplied DMod file to the documented standard DMod file.
        /// </remarks>
        private void setStndrdDModSpec(string strStndrdDMod)
        {
            m_strStndrdDMod = "";
            // A missing file leaves the standard spec empty.
            if (!File.Exists(strStndrdDMod))
            {
                return;
            }
            m_strStndrdDMod = strStndrdDMod;
        }

        /// <summary>
        /// open a DMod file (use strDataModel until IntDMod is adapted for using the setDModFile(...)-method)
        /// </summary>
        /// <returns>&lt; 0 -> error !</returns>
        public int openDModFile()
        {
            int iRet = 0;


            // -4 signals that no existing DMod file was assigned; other negative codes come from
            // readDMod unchanged.
            if (string.IsNullOrEmpty(strDataModel))
            {
                return -4;
            }



            string strLogFile = "";
            if (m_bShowRnDSupport)
            {
                // The log lies beside the DMod file with "_Log.txt" appended to the full name,
                // e.g. "C:\d\abc.spc" logs to "C:\d\abc.spc_Log.txt"; only while RnD support is
                // switched on.
                strLogFile = Path.GetDirectoryName(strDataModel) + Path.DirectorySeparatorChar + Path.GetFileName(strDataModel) + "_Log.txt";
                m_DMod.enableLogFile(strLogFile);
            }

            iRet = m_DMod.readDMod(strDataModel, 1);
            if (iRet < 0)
            {
                return iRet;
            }

            // Each record goes through setValueDef before the change lists take their snapshot, so
            // the Org fields reflect the state after this step.
            for (int i = 0; i < m_DMod.getAnzMP(); i++)
            {
                m_DMod.setValueDef(i);
            }
            // Flags are backed up only for a file the data model classifies as standard.
            if (m_DMod.IsStandardDMod())
            {
                m_DMod.BackupFlags();
            }
            // Builds the snapshots all edit tracking relies on; it has to follow readDMod because
            // it sizes the lists from the record count.
            createItemsOnChangeList();
            m_DMod.getAnzMPControl();
            m_DMod.hasDeviceControl();
            return iRet;
        }

        /// <summary>
        /// Wrapper for CsDMod.loadBaseDModTable()
        /// </summary>
        /// <param name="_DictBaseDMod">Dictionary containing the MPA key (dModel object) and the MP description text data (dModel object)</param>
        public void loadBaseDModTable(ref Dictionary<CsDMod.dataModel.CMPKey, CsDMod.dataModel.CMPDescr> _DictBaseDMod)
        {
            m_DMod.loadBaseDModTable(ref _DictBaseDMod);
        }

        /// <summary>
        /// Wrapper for CsDMod.loadBaseDModTable
        /// </summary>
        /// <param name="_hsMPTable">Hashset contaiing the MPA as well as the MPA text entries of the selected language</param>
        public void loadBaseDModTable(out HashSet<CsDMod.dataModel.CMPDescr> _hsMPTable)
        {
            m_DMod.loadBaseDModTable(out _hsMPTable);
        }

        /// <summary>
        /// switch the usage of RnD specific extensions in DModRnD on or off
        /// </summary>
        /// <param name="_RnDSupport">true: show RnD specific functionality</param>
        public void setRnDSupport(bool _RnDSupport)
        {
            // The complete flag is copied from the development flag at this moment, so this call
            // has to follow checkCommandLine to pick up RnDComplete.
            m_bShowRnDSupport = _RnDSupport;

            m_bShowRnDSupportComplete = m_bDevelopmentSupportComplete;
        }

        /// <summary>
        /// returns the RnD-support-complete flag depending on the command line parameter "RnDComplete="
        /// </summary>
        public bool ShowRnDSupportComplete 
        {
            get { return m_bShowRnDSupportComplete; }
        }

        public void AllowFreeDModName()
        {
            m_DMod.AllowFreeDModName = true;
        }

        /// <summary>
        /// returns a link to the DModData structure for further usage or external batch processes (reading only only).
        /// </summary>
        /// <returns></returns>
        public CsDMod.dataModel getDModLink()
        {
            // Returns the live instance, so changes made through it act on this wrapper's data
            // model.
            return m_DMod;
        }

        /// <summary>
        /// returns whether the Cs DataModel contains the information as given in the Cs-CStext.txt file or not
        /// </summary>
        /// <returns>true, if local CS-Data have been added to language specific files in the language specific DModFile</returns>
        public bool IsCSDataAdded()
        {
            return m_DMod.IsCSDataAdded();
        }

        /// <summary>
        /// save current DataModel
        /// </summary>
        /// <returns>ok, or type of error</returns>
        public int saveDModFile(string strDataModelSpec)
        {
            // Each save increments the text version stored in the model before writing, so saving
            // twice bumps it twice.
            string strTVDMod = m_DMod.getTextVersionDMod();
            strTVDMod = m_DMod.InkrementTextVersion(strTVDMod);
            m_DMod.setTextVersionDMod(strTVDMod);
            m_DMod.setDModSpec(strDataModelSpec);
            return m_DMod.writeDMod();
        }

        /// <summary>
        /// wrapper for renameFileToSaveIt
        /// </summary>
        /// <param name="_strFileSpec">source file spec to rename</param>
        /// <returns>renaming result: 0 = ok</returns>
        public int renameFileToSaveIt(string _strFileSpec)
        {
            // Discards the backup spec that the other overload reports.
            string strNewFileSpec = "";
            return renameFileToSaveIt(_strFileSpec, ref strNewFileSpec);
        }

        /// <summary>
        /// rename the source DModFile to _ORG (...DMoanSPC_ORG ...)
        /// </summary>
        /// <param name="strFileSpec">Name of source file to be renamed</param>
        /// <param name="_strNewFileSpec">file spec for new file before merge (old file name + [extension])</param>
        /// <returns>&lt; 0 = fail </returns>
        public int renameFileToSaveIt(string strFileSpec, ref string _strNewFileSpec)
        {
            int iRet = 0;
            // e.g. "C:\d\vpx1.h" becomes "C:\d\vpx1.h_ORG".
            _strNewFileSpec = strFileSpec + scSaveFileExtension;

            CBinFile cDModFile = new CBinFile(strFileSpec);

            try
            {
                // An existing backup is deleted first so the rename can take its name; an
                // exception here returns -1 without renaming.
                CBinFile cSaveDModFile = new CBinFile(_strNewFileSpec);
                if (cSaveDModFile.fileExist())
                {
                    File.Delete(_strNewFileSpec);
                }
            }
            catch (Exception)
            {
                iRet = -1;
            }
            if (iRet == 0)
            {
                // renameFile reports success with an empty string; any other text counts as
                // failure and gives -1.
                if (string.IsNullOrEmpty(cDModFile.renameFile(_strNewFileSpec)))
                {
                    iRet = 0;
                }
                else
                {
                    iRet = -1;
                }
            }
            return iRet;
        }

        /// <summary>
        /// returns the name of the log file (if set)
        /// </summary>
        public string LogSpec 
        {
            get { return m_strLogSpec; }
        }

        private void getEmptyMPItem(out SMPItemsOnChange MPItem)
        {
            // Placeholder returned by getCurrentMPItem when no record can be read: record -1,
            // indeterminate flags and 0x7FFF in each numeric value field.
            MPItem.Addr = "";
            MPItem.iRecNr = -1;
            MPItem.RefDscrpt = "";
            MPItem.RegDscrptOrg = "";
            MPItem.RegDscrptUsrDef = "";
            MPItem.dDefaultValueOrg = 0x7FFF;
            MPItem.strDefaultValueOrg = "";
            MPItem.dDefaultValueUsrDef = 0x7FFF;
            MPItem.strDefaultValueUsrDef = "";
            MPItem.strDefaultValueRef = "";
            MPItem.ROFlagFPCOrg = CheckState.Indeterminate;
            MPItem.ROFlagUsrDef = CheckState.Indeterminate;
            MPItem.InvsblFlagOrg = CheckState.Indeterminate;
            MPItem.InvsblFlagUsrDef = CheckState.Indeterminate;
            MPItem.MPisEdited = false;
            MPItem.FUNUsrDef = 0x7FFF;
            MPItem.FUNOrg = 0x7FFF;
            MPItem.INFUsrDef = 0x7FFF;
            MPItem.INFOrg = 0x7FFF;
        }
        public void createItemsOnChangeList()
        {
            SMPItemsOnChange MPItem;
            int iListItems;
            STabItemsOnChange TabItem;
            
            // Both lists are emptied first, so an early return below leaves them empty or, if
            // never created, null.
            if (listMPItemsOnChange != null)
            {
                listMPItemsOnChange.Clear();
            }
            if (listTabItemsOnChange != null)
            {
                listTabItemsOnChange.Clear();
            }
            if (m_DMod == null)
            {
                return;
            }

            if (m_DMod.getAnzMP() == 0)
            {
                return;
            }

            int iAnzMP = m_DMod.getAnzMP();
            // Rebuilt from scratch for each load; items go in record order, so list index equals
            // record number.
            listMPItemsOnChange = new List<SMPItemsOnChange>(iAnzMP);

            for (int MPIdx = 0; MPIdx < iAnzMP; MPIdx++)
            {
                MPItem = new SMPItemsOnChange();
                // Text index 0 reads the reference language and 1 the regional language; each
                // UsrDef field starts as a copy of its original.
                MPItem.Addr                 = m_DMod.getMPAText(MPIdx);
                MPItem.iRecNr               = MPIdx;
                MPItem.RefDscrpt            = m_DMod.getDescrText(MPIdx, 0);
                MPItem.RegDscrptOrg         = m_DMod.getDescrText(MPIdx, 1);
                MPItem.RegDscrptUsrDef      = MPItem.RegDscrptOrg;
                MPItem.dDefaultValueOrg     = m_DMod.getDefaultValue(MPIdx);
                MPItem.dDefaultValueUsrDef  = MPItem.dDefaultValueOrg;
                MPItem.strDefaultValueOrg   = getMPDefaultRegValue(MPIdx, false);
                MPItem.strDefaultValueUsrDef = MPItem.strDefaultValueOrg;
                MPItem.strDefaultValueRef   = getMPDefaultRefValue(MPIdx, false);
                MPItem.ROFlagFPCOrg         = getMPReadOnlyEP(MPIdx);
                MPItem.ROFlagUsrDef         = MPItem.ROFlagFPCOrg;
                MPItem.InvsblFlagOrg        = IsMPInvisible(MPIdx);
                MPItem.InvsblFlagUsrDef     = MPItem.InvsblFlagOrg;
                MPItem.MPisEdited           = false;

                MPItem.FUNOrg = m_DMod.getFUNin(MPIdx);
                MPItem.FUNUsrDef = MPItem.FUNOrg;
                MPItem.INFOrg = m_DMod.getINFin(MPIdx);
                MPItem.INFUsrDef = MPItem.INFOrg;
                listMPItemsOnChange.Insert(MPIdx, MPItem);
            }
            // Drops the whole list if fewer items arrived than records announced.
            if (listMPItemsOnChange.Count < iAnzMP)
            {
                listMPItemsOnChange.Clear();
                listMPItemsOnChange = null;
                return;
            }

            // Each stored address is compared with the one the model reports now; a mismatch only
            // shows a message box when messages are enabled, and the list is kept.
            for (int iMPIdx = 0; iMPIdx < iAnzMP; iMPIdx++)
            {
                string strMPAItem_1 = listMPItemsOnChange[iMPIdx].Addr;
                string strMPAItem_2 = m_DMod.getMPAText(iMPIdx);
                if (strMPAItem_1 != strMPAItem_2 && m_bShowMessages)
                {
                    MessageBoxIcon mbi = MessageBoxIcon.Exclamation;
                    string strTitle = "*** TEST ***";
                    MessageBox.Show("inconsistent MP list items: <" + strMPAItem_1 + "> : <" + strMPAItem_2 + ">", strTitle, MessageBoxButtons.OK, mbi);
                }
            }
    
            // The selection-text list is built the same way, independent of the parameter count,
            // each user text starting as the regional original.
            iListItems = m_DMod.getAnzAuswahlTab();
            listTabItemsOnChange = new List<STabItemsOnChange>(iListItems);
            for (int TabIdx = 0; TabIdx < iListItems; TabIdx++)
            {
                TabItem = new STabItemsOnChange();
                TabItem.RefText = m_DMod.getAuswahlTabText(TabIdx, 0);
                TabItem.RegTextOrg = m_DMod.getAuswahlTabText(TabIdx, 1);
                TabItem.UsrText = TabItem.RegTextOrg;
                TabItem.isEdited = false;
                listTabItemsOnChange.Insert(TabIdx, TabItem);
            }
            if (listTabItemsOnChange.Count < iListItems)
            {
                listTabItemsOnChange.Clear();
                listTabItemsOnChange = null;
                return;
            }
        }

        public SMPItemsOnChange getCurrentMPItem()
        {
            SMPItemsOnChange MPItem;
            // The placeholder is returned while the list is missing or empty or no parameter is
            // selected.
            getEmptyMPItem(out MPItem);
            if (listMPItemsOnChange == null)
            {
                return MPItem;
            }
            if (listMPItemsOnChange.Count == 0)
            {
                return MPItem;
            }
            if (m_MPA == null)
            {
                return MPItem;
            }
            // SMPItemsOnChange is a struct, so the caller gets a copy; changing it does not reach
            // the list, which is what the storeUsrDef methods are for.
            MPItem = listMPItemsOnChange[m_MPA.iRecNr];
            return MPItem;
        }
        public int storeUsrDefItem(enChangeItemType _enChangeItemType, string _strRegItem)
        {
            // Passes an empty reference text, which a value change then stores as
            // strDefaultValueRef.
            return storeUsrDefItem(_enChangeItemType, "", _strRegItem);
        }

        /// <summary>
        /// store new item values in a user specific memory (re-calculate referenced descriptions, if the state changes)
        /// </summary>
        /// <param name="_enChangeItemType">type of changed item</param>
        /// <param name="_strRefItem">referenced value to be changed</param>
        /// <param name="_strRegItem">new value to be assigned</param>
        /// <returns>&gt;= 0 -> ok</returns>
        public int storeUsrDefItem(enChangeItemType _enChangeItemType, string _strRefItem, string _strRegItem)
        {
            // Returns -1 without a list or a valid selection, -2 for an item type this overload
            // does not handle, and 0 after storing.
            int iRet = -1;

            if (listMPItemsOnChange == null)
            {
                return iRet;
            }
            if (listMPItemsOnChange.Count == 0)
            {
                return iRet;
            }
            if (m_MPA == null)
            {
                return iRet;
            }
            if ((m_MPA.iRecNr < 0) || (m_MPA.iRecNr >= listMPItemsOnChange.Count))
            {
                return iRet;
            }
            iRet = 0;

            // The struct is copied out, changed and written back with RemoveAt/Insert at the same
            // index, leaving list length and order unchanged.
            SMPItemsOnChange MPItem = listMPItemsOnChange[m_MPA.iRecNr];
            switch (_enChangeItemType)
            {
                case enChangeItemType.ITP_UsrDefDscrpt:
                    MPItem.RegDscrptUsrDef = _strRegItem;
                    break;
                case enChangeItemType.ITP_UsrDefValue: // afterwards update all referencing parameters
                    MPItem.strDefaultValueUsrDef = _strRegItem; // just do a straight forward double value assignment
                    MPItem.strDefaultValueRef = _strRefItem;
                    break;
                default:
                    iRet = -2;
                    break;
            }

            if (iRet == 0)
            {
                // Only recomputed while false, so a description or value typed back to its
                // original does not clear the flag; the CheckState overload and UndoActualMP
                // recompute or reset it.
                if (!MPItem.MPisEdited)
                {
                    MPItem.MPisEdited = checkMPisEdited(MPItem);
                }
                listMPItemsOnChange.RemoveAt(m_MPA.iRecNr);
                listMPItemsOnChange.Insert(m_MPA.iRecNr, MPItem);
            }

            // describes the links between different parameters
            for (int iIdx = 0; iIdx < listMPItemsOnChange.Count; iIdx++)
            {
                // Every record whose reference default text contains this record's trimmed
                // reference description counts as pointing to it and gets this record's regional
                // function group and description as user default text. The loop also runs after a
                // -2 rejection, and an empty description matches every record because Contains
                // with an empty string is true.
                SMPItemsOnChange checkItem = listMPItemsOnChange[iIdx];
                if (checkItem.strDefaultValueRef.Contains(MPItem.RefDscrpt.TrimEnd()))
                {
                    int iRecNr = MPItem.iRecNr;
                    string strGroup = m_DMod.getFktGrpText(iRecNr, 1);
                    string strDscrpt = MPItem.RegDscrptUsrDef.TrimEnd();
                    checkItem.strDefaultValueUsrDef = "";
                    // The group is left-aligned in at least 5 characters and the description in at
                    // least 20, e.g. "AB" and "Volt" give "AB   " followed by a space and "Volt"
                    // padded to 20.
                    checkItem.strDefaultValueUsrDef = String.Format("{0,-5:' '} {1,-20:' '}", strGroup, strDscrpt);
                    // Written back at the matched record's own number, which equals its list index
                    // because the list is in record order.
                    listMPItemsOnChange.RemoveAt(checkItem.iRecNr);
                    listMPItemsOnChange.Insert(checkItem.iRecNr, checkItem);
                }
            }
            return iRet;
        }

        /// <summary>
        /// Same return codes as the string overload, but here the edited flag is recomputed on
        /// every store, so setting a flag back to its original clears it when nothing else differs.
        /// </summary>
        public int storeUsrDefItem(enChangeItemType _enChangeItemType, CheckState cstItem)
        {
            int iRet = -1;

            if (listMPItemsOnChange == null)
            {
                return iRet;
            }
            if (listMPItemsOnChange.Count == 0)
            {
                return iRet;
            }
            if (m_MPA == null)
            {
                return iRet;
            }
            if ((m_MPA.iRecNr < 0) || (m_MPA.iRecNr >= listMPItemsOnChange.Count))
            {
                return iRet;
            }
            iRet = 0;

            SMPItemsOnChange MPItem = listMPItemsOnChange[m_MPA.iRecNr];
            switch (_enChangeItemType)
            {
                case enChangeItemType.ITP_UsrDefROFlag:
                    MPItem.ROFlagUsrDef = cstItem;
                    break;
                case enChangeItemType.ITP_UsrDefInvFlag:
                    MPItem.InvsblFlagUsrDef = cstItem;
                    break;
                default:
                    iRet = -2;
                    break;
            }
            if (iRet == 0)
            {
                MPItem.MPisEdited = checkMPisEdited(MPItem);
                listMPItemsOnChange.RemoveAt(m_MPA.iRecNr);
                listMPItemsOnChange.Insert(m_MPA.iRecNr, MPItem);
            }
            return iRet;
        }

        /// <summary>
        /// Stores FUN or INF; checkMPisEdited does not compare these fields, so a change here alone
        /// leaves the record unedited. The link-update loop below works as in the string overload.
        /// </summary>
        public int storeUsrDefItem(enChangeItemType _enChangeItemType, int _iItem)
        {
            int iRet = -1;

            if (listMPItemsOnChange == null)
            {
                return iRet;
            }
            if (listMPItemsOnChange.Count == 0)
            {
                return iRet;
            }
            if (m_MPA == null)
            {
                return iRet;
            }
            if ((m_MPA.iRecNr < 0) || (m_MPA.iRecNr >= listMPItemsOnChange.Count))
            {
                return iRet;
            }
            iRet = 0;

            SMPItemsOnChange MPItem = listMPItemsOnChange[m_MPA.iRecNr];
            switch (_enChangeItemType)
            {
                case enChangeItemType.ITP_UsrDefFUN:
                    MPItem.FUNUsrDef = _iItem;
                    break;

                case enChangeItemType.ITP_UsrDefINF:
                    MPItem.INFUsrDef = _iItem;
                    break;
                default:
                    iRet = -2;
                    break;
            }

            if (iRet == 0)
            {
                if (!MPItem.MPisEdited)
                {
                    MPItem.MPisEdited = checkMPisEdited(MPItem);
                }
                listMPItemsOnChange.RemoveAt(m_MPA.iRecNr);
                listMPItemsOnChange.Insert(m_MPA.iRecNr, MPItem);
            }

            // describes the links between different parameters
            for (int iIdx = 0; iIdx < listMPItemsOnChange.Count; iIdx++)
            {
                SMPItemsOnChange checkItem = listMPItemsOnChange[iIdx];
                if (checkItem.strDefaultValueRef.Contains(MPItem.RefDscrpt.TrimEnd()))
                {
                    int iRecNr = MPItem.iRecNr;
                    string strGroup = m_DMod.getFktGrpText(iRecNr, 1);
                    string strDscrpt = MPItem.RegDscrptUsrDef.TrimEnd();
                    checkItem.strDefaultValueUsrDef = "";
                    checkItem.strDefaultValueUsrDef = String.Format("{0,-5:' '} {1,-20:' '}", strGroup, strDscrpt);
                    listMPItemsOnChange.RemoveAt(checkItem.iRecNr);
                    listMPItemsOnChange.Insert(checkItem.iRecNr, checkItem);
                }
            }
            return iRet;
        }

        /// <summary>
        /// True when description, default text, read-only flag or invisible flag differs from its
        /// original; FUN and INF are not compared.
        /// </summary>
        private bool checkMPisEdited(SMPItemsOnChange item)
        {
            return (item.RegDscrptOrg     != item.RegDscrptUsrDef) ||
                   (item.strDefaultValueOrg != item.strDefaultValueUsrDef) ||
                   (item.ROFlagFPCOrg     != item.ROFlagUsrDef) ||
                   (item.InvsblFlagOrg   != item.InvsblFlagUsrDef);
        }

        /// <summary>
        /// Checks the selection for null only; the description case gives the reference text, the
        /// value case the original default text, and the flag cases the user-defined states
        /// currently stored. Returns 0 also for an unhandled type, with empty outputs.
        /// </summary>
        public int getOriginalItemValue(enChangeItemType _ItemType, out string _strValue, out CheckState _cstFlag)
        {
            _strValue = "";
            _cstFlag = CheckState.Indeterminate;
            if (m_MPA == null)
            {
                return -1;
            }

            switch (_ItemType)
            {
                case enChangeItemType.ITP_UsrDefDscrpt:
                    _strValue = listMPItemsOnChange[m_MPA.iRecNr].RefDscrpt;
                    break;
                case enChangeItemType.ITP_UsrDefValue:
                    _strValue = listMPItemsOnChange[m_MPA.iRecNr].strDefaultValueOrg;
                    break;
                case enChangeItemType.ITP_UsrDefROFlag:
                    _cstFlag = listMPItemsOnChange[m_MPA.iRecNr].ROFlagUsrDef;
                    break;
                case enChangeItemType.ITP_UsrDefInvFlag:
                    _cstFlag = listMPItemsOnChange[m_MPA.iRecNr].InvsblFlagUsrDef;
                    break;
                default:
                    _strValue = "";
                    _cstFlag = CheckState.Indeterminate;
                    break;
            }
            return 0;
        }

        /// <summary>
        /// Guards the selection, then delegates to the record-number overload.
        /// </summary>
        public bool IsMPedited()
        {
            bool bRet = false;
            if (m_MPA == null)
            {
                return bRet;
            }
            if ((m_MPA.iRecNr < 0) || (m_MPA.iRecNr >= listMPItemsOnChange.Count))
            {
                return bRet;
            }

            bRet = IsMPedited(m_MPA.iRecNr);

            return bRet;
        }

        /// <summary>
        /// Returns false for a missing list or an index out of range instead of throwing.
        /// </summary>
        public bool IsMPedited(int iRecNr)
        {
            bool bRet = false;
            if (listMPItemsOnChange == null)
            {
                return bRet;
            }
            if (listMPItemsOnChange.Count == 0)
            {
                return bRet;
            }
            if ((iRecNr < 0) || (iRecNr >= listMPItemsOnChange.Count))
            {
                return bRet;
            }

            bRet = listMPItemsOnChange[iRecNr].MPisEdited;
            return bRet;
        }

        /// <summary>
        /// Returns false when either list is missing or empty, even if the other holds edits;
        /// otherwise true when any record or table text is marked edited.
        /// </summary>
        public bool isAnItemEdited()
        {
            bool bRet = false;
            if (listMPItemsOnChange == null)
            {
                return bRet;
            }
            if (listMPItemsOnChange.Count == 0)
            {
                return bRet;
            }
            if (listTabItemsOnChange == null)
            {
                return bRet;
            }
            if (listTabItemsOnChange.Count == 0)
            {
                return bRet;
            }

            for (int iMPIdx = 0; iMPIdx < listMPItemsOnChange.Count; iMPIdx++)
            {
                bRet = bRet || (listMPItemsOnChange[iMPIdx].MPisEdited);
            }
            for (int iTabIdx = 0; iTabIdx < listTabItemsOnChange.Count; iTabIdx++)
            {
                bRet = bRet || (listTabItemsOnChange[iTabIdx].isEdited);
            }

            return bRet;
        }
        /// <summary>
        /// Returns -1 for a missing or empty list or an index past its end, 0 after storing; the
        /// edited flag stays set once true.
        /// </summary>
        public int storeUsrDefTabItem(int iTabIdx, string strTabText)
        {
            int iRet = -1;

            if (listTabItemsOnChange == null)
            {
                return iRet;
            }
            if (listTabItemsOnChange.Count == 0)
            {
                return iRet;
            }
            if (iTabIdx >= listTabItemsOnChange.Count)
            {
                return iRet;
            }
            iRet = 0;

            STabItemsOnChange TabItem = listTabItemsOnChange[iTabIdx];
            TabItem.UsrText = strTabText;
            
            iRet = 0;
            if (iRet == 0)
            {
                if (!TabItem.isEdited)
                {
                    TabItem.isEdited = (TabItem.RegTextOrg != TabItem.UsrText);
                }
                listTabItemsOnChange.RemoveAt(iTabIdx);
                listTabItemsOnChange.Insert(iTabIdx, TabItem);
            }
            return iRet;
        }

        /// <summary>
        /// Restores the selected record to the values snapshotted at load time. Analog records get
        /// their default text back; selection-type records also reset every row of the current edit
        /// table and its table snapshot. Description and both flags are reset for every type except
        /// Indeterminate, which returns early.
        /// </summary>
        public void UndoActualMP()
        {
            TMultiState tState = getMPTypeGeneral();
            SMPItemsOnChange MPItem;

            if (tState == TMultiState.Indeterminate)
            {
                return;
            }
            if (m_MPA == null)
            {
                return;
            }
            if (m_MPA.iRecNr < 0)
            {
                return;
            }

            MPItem = listMPItemsOnChange[m_MPA.iRecNr];
            if (tState == TMultiState.AnalogType)
            {
                MPItem.strDefaultValueUsrDef = MPItem.strDefaultValueOrg;
            }
            else if (tState == TMultiState.SelectionType)
            {
                // Depends on m_lstTabItems from the last createMPTable4Edit call, so the edit
                // table has to have been built for this record.
                for (int i = 0; i < m_lstTabItems.Count; i++)
                {
                    if (m_lstTabItems[i].strRegText != m_lstTabItems[i].strRegTextOrg)
                    {
                        m_lstTabItems[i].setRegText(m_lstTabItems[i].strRegTextOrg); // reset value as it was during open time
                    }
                    int iTabIndex = m_lstTabItems[i].iTabIndex;

                    STabItemsOnChange TabItem = listTabItemsOnChange[iTabIndex];
                    TabItem.UsrText = TabItem.RegTextOrg;
                    TabItem.isEdited = (TabItem.UsrText != TabItem.RegTextOrg);
                    listTabItemsOnChange.RemoveAt(iTabIndex);
                    listTabItemsOnChange.Insert(iTabIndex, TabItem);
                }
                MPItem.strDefaultValueUsrDef = MPItem.strDefaultValueOrg;
                // The original default value serves as a table index: a default of 2.0 restores
                // the reference text of table entry 2.
                MPItem.strDefaultValueRef = listTabItemsOnChange[(int)MPItem.dDefaultValueOrg].RefText;
            }
            MPItem.RegDscrptUsrDef = MPItem.RegDscrptOrg; // reset text as it was during open time
            MPItem.InvsblFlagUsrDef = MPItem.InvsblFlagOrg;
            MPItem.ROFlagUsrDef = MPItem.ROFlagFPCOrg;
            MPItem.MPisEdited = false;
            listMPItemsOnChange.RemoveAt(m_MPA.iRecNr);
            listMPItemsOnChange.Insert(m_MPA.iRecNr, MPItem);   
        }
        #endregion // methods

        #region GUI-support

        /// <summary>
        /// create a tree view structure
        /// </summary>
        /// <param name="_DModTree">pointer to TreeView structure</param>
        /// <param name="_DictTreeNodes"></param>
        /// <param name="_bShowAllMP"></param>
        public void createDModTree(TreeView _DModTree, Dictionary<string, CsDMod.Uti.MenuNode> _DictTreeNodes, bool _bShowAllMP, TenParamTypeSelector _TypeSelector)
        {
            string strLvl1 = "";
            string strLvl2 = "";
            string strLvl3 = "";
            // Both start at the marker that means no range.
            Int32 iFirstMP = I_PART;
            Int32 iLastMP = I_PART;
            string strDscrpt;
            Dictionary<string, CsDMod.Uti.MenuTreeItem> dSectionList = new Dictionary<string, CsDMod.Uti.MenuTreeItem>();

            // Tree and dictionary are rebuilt from scratch; the model's menu cursor is reset and
            // its first item becomes the single root node, keyed by its shortcut.
            _DModTree.Nodes.Clear();
            _DictTreeNodes.Clear();
            m_DMod.setFirstMenuItem();
            MenuNode nodeMenu;
            string strMenu = m_DMod.getMenuShortCut();
            string strRootShortCut = strMenu;
            TreeNode nodeTree = _DModTree.Nodes.Add(strMenu, strMenu);
            nodeMenu = new MenuNode(strMenu, strMenu, m_DMod.getMenuSectionNr(), m_DMod.getMenuFirstMP(), m_DMod.getMenuLastMP(), 0);
            _DictTreeNodes.Add(strMenu, nodeMenu);

            // Walks the remaining menu items until the model reports a negative index.
            m_DMod.nextMenuItem();
            while (m_DMod.getMenuIndex() >= 0)
            {

                strMenu = m_DMod.getMenuSectionNr();
                string strShortCut = m_DMod.getMenuShortCut();
                strDscrpt = m_DMod.getMenuDescription();
                // A section number equal to the root shortcut gets its description appended, so
                // its dictionary key differs from the root's; Dictionary.Add throws on a duplicate
                // key.
                if (strMenu == strRootShortCut)
                {
                    strMenu += "-" + strDscrpt;
                }
                iFirstMP = m_DMod.getMenuFirstMP();
                iLastMP = m_DMod.getMenuLastMP();


                dSectionList.Clear();
                // With a real range the model expands the item into function-group entries;
                // without one the item itself becomes the only entry.
                if ((iFirstMP != I_PART) && (iLastMP != I_PART))
                {
                    m_DMod.getListOfFctGrp(strMenu, iFirstMP, iLastMP, ref dSectionList, _bShowAllMP);
                }
                else
                {
                    CsDMod.Uti.MenuTreeItem treItem = new CsDMod.Uti.MenuTreeItem(strDscrpt, iFirstMP, iLastMP);
                    dSectionList.Add(strMenu, treItem);
                }

                Int32 iNrOfEntries = 0;
                Int32 iTreeLevel = 0;
                // The tree level decides placement: level 1 at the top, deeper levels under the
                // node last added one level up, tracked in strLvl1 to strLvl3, so parents have to
                // arrive before their children.
                m_DMod.getMenuSectionInfo(out iNrOfEntries, out iTreeLevel);
                int iPos = -1;
                // An exception inside the loop, such as a duplicate key or a missing parent node,
                // ends the entries of this menu item; the walk continues with the next one.
                try
                {
                    foreach (KeyValuePair<string, CsDMod.Uti.MenuTreeItem> kvpEntry in dSectionList)
                    {
                        strMenu = kvpEntry.Key;
                        strDscrpt = kvpEntry.Value.strDescriptor;
                        // An entry is kept when it has no range or when at least one of its
                        // records passes IsParameterAvailable for the selector.
                        if ((kvpEntry.Value.iFirstMP == I_PART) || 
                            (kvpEntry.Value.iLastMP == I_PART) || 
                            (IsParameterAvailable(kvpEntry.Value.iFirstMP, kvpEntry.Value.iLastMP, _TypeSelector)))
                        {
                            // Position counts the kept entries of this menu item from 0.
                            iPos++;
                            nodeMenu = new MenuNode(strMenu, strDscrpt, m_DMod.getMenuSectionNr(), kvpEntry.Value.iFirstMP, kvpEntry.Value.iLastMP, iPos);
                            _DictTreeNodes.Add(strMenu, nodeMenu);
                            // Levels other than 1 to 4 get only the dictionary entry and no tree
                            // node.
                            switch (iTreeLevel)
                            {
                                case 1:
                                    nodeTree = _DModTree.Nodes.Add(strMenu, strDscrpt);
                                    strLvl1 = strMenu;
                                    break;
                                case 2:
                                    nodeTree = _DModTree.Nodes[strLvl1].Nodes.Add(strMenu, strDscrpt);
                                    strLvl2 = strMenu;
                                    break;
                                case 3:
                                    nodeTree = _DModTree.Nodes[strLvl1].Nodes[strLvl2].Nodes.Add(strMenu, strDscrpt);
                                    strLvl3 = strMenu;
                                    break;
                                case 4:
                                    nodeTree = _DModTree.Nodes[strLvl1].Nodes[strLvl2].Nodes[strLvl3].Nodes.Add(strMenu, strDscrpt);
                                    break;
                            }
                        }
                    }
                }
                catch { }
                m_DMod.nextMenuItem();
            }

        }

        /// <summary>
        /// Fills the grid with one row per record in the range stored for the tree key, both ends
        /// included. The callback fills the cells of a row and returns a negative value to have
        /// that row removed again; column 0 gets the change or empty symbol.
        /// </summary>
        public void createParamAddressList(string _strKey, DataGridView _dataGridViewMPA, Dictionary<string, CsDMod.Uti.MenuNode> _DictTreeNodes, Func<CsDMod.dataModel, Int32, DataGridView, Int32, Int32> _createAndAssignCellValues, bool _bShowAllMP)
        {
            _dataGridViewMPA.Rows.Clear();
            bool bShow = true;
            if (_DictTreeNodes[_strKey].FirstMP == 65535) { return; } //der erste TreeViewItem besitzt keine Parameter
            Cursor.Current = Cursors.WaitCursor;
            for (int iRecNr = _DictTreeNodes[_strKey].FirstMP; iRecNr <= _DictTreeNodes[_strKey].LastMP; iRecNr++)
            {
                if (_bShowAllMP)
                {
                    bShow = true;
                }
                else
                {
                    // Without the show-all switch, dynamically hidden and service-info records are
                    // left out.
                    bShow = !(m_DMod.isMPDynamicHidden(iRecNr) || (m_DMod.isMPServiceInfo(iRecNr)));
                }
                if ((m_bApplyFilter && bShow) ||
                    (!m_bApplyFilter))
                {
                    _dataGridViewMPA.Rows.Add();
                    int iIdx = _dataGridViewMPA.RowCount - 1;
                    if (IsMPedited(iRecNr))
                    {
                        assignChangeSymbol(_dataGridViewMPA, iIdx);
                    }
                    else
                    {
                        resetChangeSymbol(_dataGridViewMPA, iIdx);
                    }
                    // On a negative return the row just added is removed again.
                    if (0 > _createAndAssignCellValues(m_DMod, iRecNr, _dataGridViewMPA, iIdx))
                    {
                        DataGridViewRow rowRemove = _dataGridViewMPA.Rows.SharedRow(iIdx);
                        _dataGridViewMPA.Rows.Remove(rowRemove);
                    }
                    else
                    {
                        // Rows of hidden records stay but are drawn in the dimmed system color.
                        if (m_DMod.isMPHidden(iRecNr))
                        {
                            if (_dataGridViewMPA.Rows.Count > 0) 
                            {
                                _dataGridViewMPA.Rows[iIdx].DefaultCellStyle.ForeColor = SystemColors.ControlDark;
                            }
                        }
                    }
                }
            }
            Cursor.Current = Cursors.Default;

        }

        /*
         * The parameter is only available of it shall be shown (bShowAllMP or if hidden by software) and the type
         * of parameter fits to the selection criterium
         */
        public bool IsParameterAvailable(TreeNode _node, TenParamTypeSelector _TypeSelector)
        {
            if (_node == null) 
            { 
                return false; 
            }
            // A non-null node is checked with the no-range marker pair, which the range overload
            // answers with true, so any non-null node counts as available.
            return IsParameterAvailable(Convert.ToInt32(65535), Convert.ToInt32(65535), _TypeSelector);
        }

        public bool IsParameterAvailable(Int32 _FirstMP, Int32 _LastMP, TenParamTypeSelector _TypeSelector)
        {
            bool bAvailable = true;
            
            // No range means available by definition.
            if ((_FirstMP == I_PART) && (_LastMP == I_PART))
            {
                return bAvailable;
            }

            Int32 iCounter = 0;
            // A record counts when it is not dynamically hidden, not service info, not
            // standard-invisible and not hidden; enNoSettings also requires IsNoSettingsParameter.
            // With first above last nothing is counted and the result is false.
            for (int iRecNr = _FirstMP; iRecNr <= _LastMP; iRecNr++)
            {
                bool bShow = !(m_DMod.isMPDynamicHidden(iRecNr) || (m_DMod.isMPServiceInfo(iRecNr)));
                bShow = bShow && (!m_DMod.IsMPStandardInvisible(iRecNr));
                bShow = bShow && (!m_DMod.isMPHidden(iRecNr));

                switch (_TypeSelector)
                {
                    case TenParamTypeSelector.enNoSettings:
                        bShow = bShow && (IsNoSettingsParameter(iRecNr));
                        break;
                    default:
                        break;
                }
 
                if (bShow)
                {
                    iCounter++;
                }
              }
            bAvailable = (iCounter != 0);

            return bAvailable;
        }
        public bool IsNoSettingsParameter(Int32 _iRecNr)
        {
            bool bNoSettings = true;
            // True only for the telegram types listed in the switch; any other type returns false.
            Int32 iTyp = m_DMod.getTlgrTyp(_iRecNr);

            switch (iTyp)
            {
                case 0x2C:
                case 0x2D:
                case 0x2E:
                case 0x2F:
                case 0x30:
                
                case 0x32:
                case 0x33:

                case 0x3E:
                case 0x3F:
                case 0x40:
                    bNoSettings = true;
                    break;
                default:
                    bNoSettings = false;
                    break;
            }
            return bNoSettings;
        }

        /// <summary>
        /// create a list of language depending text names (countries) to assign a value
        /// </summary>
        /// <param name="_lbxLanguages">country list</param>
        public void createListOfLanguages(ListBox _lbxLanguages)
        {
            // Country codes are assigned in the model first, because the list is read from the
            // static CountryCodes array, one language name per entry in array order.
            m_DMod.assignCountryCodes();

            List<string> lstLanguages = new List<string>();
            foreach (CsDMod.dataModel.CountryCodeItems cntArry in CsDMod.dataModel.CountryCodes)
            {
                lstLanguages.Add(cntArry.LngName);
            }

            _lbxLanguages.DataSource = lstLanguages;
        }

        /// <summary>
        /// create a list of language depending text names (countries) to assign a value and select the
        /// language of the DMod file, if it is found
        /// </summary>
        /// <param name="_cmbxLanguages">country combo list</param>
        public void createListOfLanguages(ComboBox _cmbxLanguages)
        {
            m_DMod.assignCountryCodes();

            List<string> lstLanguages = new List<string>();
            foreach (CsDMod.dataModel.CountryCodeItems cntArry in CsDMod.dataModel.CountryCodes)
            {
                lstLanguages.Add(cntArry.LngName);
            }

            _cmbxLanguages.DataSource = lstLanguages;
            string strDefaultCntryCode = m_DMod.CountryCodeDMod;
            // The DMod's current code is looked up and, if found, selected, and its index and font
            // name stored back into the model; otherwise the combo keeps its default selection.
            int iCntryIdx = m_DMod.getIndexOfLanguage(strDefaultCntryCode);
            if (iCntryIdx >= 0)
            {
                _cmbxLanguages.SelectedIndex = iCntryIdx;
                m_DMod.CountryCodeDModIndex = iCntryIdx;
                m_DMod.ProturaFontName = m_DMod.getProturaFontName();
            }
        }

        #region edit select tab mp

        private bool IsTabItemEdited(int _idx)
        {
            // Returns false for a negative index or a missing list.
            if (_idx < 0)
            {
                return false;
            }
            if (m_lstTabItems == null)
            {
                return false;
            }
            if (_idx > m_lstTabItems.Count)
            {
                return false;
            }
            return m_lstTabItems[_idx].bEdited;
        }

        /// <summary>
        /// Rebuilds the edit grid and m_lstTabItems from the selected record's table entries,
        /// getTabStart to getTabEnd inclusive; without a selection nothing happens, and a record
        /// without a table leaves the grid empty.
        /// </summary>
        public void createMPTable4Edit(DataGridView _dgvMPTableEdit)
        {
            if (m_MPA == null)
            {
                return;
            }
            m_dgvMPTableEdit = _dgvMPTableEdit;
            m_dgvMPTableEdit.Rows.Clear();

            if (!m_DMod.hasMPTable(m_MPA.iRecNr))
            {
                return;
            }

            if (m_lstTabItems == null)
            {
                m_lstTabItems = new List<TEditTabItem>();
            }

            m_lstTabItems.Clear();

            TEditTabItem tetItem;

            string strRefText = "";
            string strRegText = "";
            string strRegTextOrg = "";
            string strMarker = "";
            int iTabIndex = 0;
            int iListIdx = 0;

            Cursor.Current = Cursors.WaitCursor;
            // The grid is hidden during the fill and shown again at the end.
            m_dgvMPTableEdit.Hide();
            Int32 iParamType = m_DMod.getDPTyp(m_MPA.iRecNr);
            int iStart = m_DMod.getTabStart(m_MPA.iRecNr);
            int iEnd = m_DMod.getTabEnd(m_MPA.iRecNr);
            iTabIndex = m_DMod.getTabStart(m_MPA.iRecNr);
            for (iTabIndex = iStart; iTabIndex <= iEnd; iTabIndex++)
            {
                strRefText = "to be defined...";
                strRegText = "to be defined...";
                strMarker = "";
                switch (iParamType)
                {
                    // For these parameter types the entries point to configuration records;
                    // entries whose record is not to be displayed are skipped, so grid rows and
                    // table indices no longer match one to one.
                    case 3:
                    case 4:
                    case 5:
                    case 9:
                        int iKonfigIdx = -1;
                        iKonfigIdx = m_DMod.getKonfigTabIndex(iTabIndex);
                        if (!m_DMod.isMPToDisplay(iKonfigIdx))
                        {
                            continue;
                        }
                        // Function group right-aligned in 5 characters and description in 20, once
                        // per language; the regional text also serves as the original.
                        strRefText = String.Format("{0,5} {1,20}", m_DMod.getFktGrpText(iKonfigIdx, 0), m_DMod.getDescrText(iKonfigIdx, 0));
                        strRegText = String.Format("{0,5} {1,20}", m_DMod.getFktGrpText(iKonfigIdx, 1), m_DMod.getDescrText(iKonfigIdx, 1));
                        strRegTextOrg = strRegText;
                        strMarker = m_DMod.getMPAText(iKonfigIdx) + " " + strRefText;
                        break;
                    default:
                        // Other types read the regional text from the table snapshot, so earlier
                        // unsaved edits show again after a rebuild.
                        strRefText = m_DMod.getAuswahlTabText(iTabIndex, 0);
                        strRegText = listTabItemsOnChange[iTabIndex].UsrText;
                        strRegTextOrg = listTabItemsOnChange[iTabIndex].RegTextOrg;
                        break;
                }
                // Each item starts with the edited flag false, so every row gets the empty symbol
                // here.
                tetItem = new TEditTabItem(strRefText, strRegText, strRegTextOrg, iTabIndex, m_MPA.iRecNr, false);
                m_lstTabItems.Add(tetItem);
                iListIdx = m_lstTabItems.Count - 1;
                    
                m_dgvMPTableEdit.Rows.Add();
                int iDataGridIndex = m_dgvMPTableEdit.RowCount - 1;
                if (IsTabItemEdited(iListIdx))
                {
                    assignChangeSymbol(m_dgvMPTableEdit, iDataGridIndex);
                }
                else
                {
                    resetChangeSymbol(m_dgvMPTableEdit, iDataGridIndex);
                }
                m_dgvMPTableEdit[1, iDataGridIndex].Value = tetItem.strRefText.TrimEnd();
                m_dgvMPTableEdit[2, iDataGridIndex].Value = tetItem.strRegText.TrimEnd();
                // Column 3 keeps the list index so a grid row can be traced back to its item.
                m_dgvMPTableEdit[3, iDataGridIndex].Value = iListIdx;
                if (!string.IsNullOrEmpty(strMarker))
                {
                    // ShowCellToolTips is a grid-wide property set per row, so the last row
                    // decides its final value.
                    m_dgvMPTableEdit.ShowCellToolTips = true;
                    m_dgvMPTableEdit[1, iDataGridIndex].ToolTipText = tetItem.strRefText.TrimEnd();
                    m_dgvMPTableEdit[2, iDataGridIndex].ToolTipText = tetItem.strRegText.TrimEnd();
                }
                else
                {
                    m_dgvMPTableEdit.ShowCellToolTips = false;
                }


            }
            m_dgvMPTableEdit.Show();
            Cursor.Current = Cursors.Default;

        }

        /// <summary>
        /// get the original text, even it was overwritten by EDIT operations
        /// </summary>
        /// <param name="idx">index in data list</param>
        /// <returns>the original text as read from the DMod file</returns>
        public string EdtSelTab_getOrgItemRegText(int idx)
        {
            string strRet = "";
            if (m_lstTabItems == null)
            {
                return strRet;
            }

            if ((idx < 0) || (idx >= m_lstTabItems.Count))
            {
                return strRet;
            }

            strRet = m_lstTabItems[idx].strRegTextOrg;
            return strRet;
        }
        /// <summary>
        /// save a changed text within a select tab table
        /// </summary>
        /// <param name="_NewValue">text in edited table line</param>
        /// <param name="_dgvMPTableEdit">link intp edit table</param>
        /// <param name="iRowIndex">row to be edited</param>
        /// <returns>
        /// CheckState.Indeterminate: no change done, 
        /// CheckState.Unchecked: original state,
        /// CheckState.Checked: item in list was saved
        /// </returns>
        public CheckState EdtSelTab_NewValue(string _NewValue, DataGridView _dgvMPTableEdit, int iRowIndex)
        {
            // Returns Indeterminate without a change for a missing list, an index outside it, an
            // unchanged text or a selection-table parameter type; otherwise Checked when the
            // stored text now differs from its original and Unchecked when it matches again.
            if (m_lstTabItems == null)
            {
                return CheckState.Indeterminate;
            }

            if ((iRowIndex < 0) || (iRowIndex >= m_lstTabItems.Count))
            {
                return CheckState.Indeterminate;
            }

            if (_NewValue == m_lstTabItems[iRowIndex].strRegText)
            {
                return CheckState.Indeterminate;
            }

            if (isMPSelectionTable())
            {
                return CheckState.Indeterminate;
            }

            // Cut or padded to 20 characters before it is stored.
            m_lstTabItems[iRowIndex].setRegText(_NewValue);
            CheckState iRet;
            if (m_lstTabItems[iRowIndex].bEdited)
            {
                assignChangeSymbol(_dgvMPTableEdit, iRowIndex);
                iRet = CheckState.Checked;
            }
            else
            {
                resetChangeSymbol(_dgvMPTableEdit, iRowIndex);
                iRet = CheckState.Unchecked;
            }
         
            return iRet;
        }

        /// <summary>
        /// get the ref text and the reg text
        /// </summary>
        /// <param name="iRowIndex">row index within the item list</param>
        /// <param name="_strRefText">reference text</param>
        /// <param name="_strRegText">regional text</param>
        public void EdtSelTab_getValueTexts(Int32 iRowIndex, out string _strRefText, out string _strRegText)
        {
            _strRefText = "";
            _strRegText = "";
            if (m_lstTabItems == null)
            {
                return;
            }

            if ((iRowIndex < 0) || (iRowIndex >= m_lstTabItems.Count))
            {
                return;
            }

            _strRefText = m_lstTabItems[iRowIndex].strRefText;
            _strRegText = m_lstTabItems[iRowIndex].strRegText;
        }

        /// <summary>
        /// Searches the rows for the one whose table index equals the given default value, e.g.
        /// default 3 finds the item built from table entry 3; both texts stay empty if none
        /// matches.
        /// </summary>
        public void EdtSelTab_getValueTextsByDefValue(Int32 iDefaultValue, out string _strRefText, out string _strRegText)
        {
            _strRefText = "";
            _strRegText = "";
            if (m_lstTabItems == null)
            {
                return;
            }

            Int32 iIdx = 0;
            bool bFound = false;
            while ((iIdx < m_lstTabItems.Count) &&
                    (!bFound))
            {
                bFound = (m_lstTabItems[iIdx].iTabIndex == iDefaultValue);
                if (!bFound)
                {
                    iIdx++;
                }
            }
            if (bFound)
            {
                _strRefText = m_lstTabItems[iIdx].strRefText;
                _strRegText = m_lstTabItems[iIdx].strRegText;
            }

        }
        /// <summary>
        /// get the tab index
        /// </summary>
        /// <param name="iRowIndex">row index within current datagridview</param>
        /// <param name="_iTabIndex">item index assigned to the row</param>
        public void EdtSelTab_getValueTabIndex(int iRowIndex, out int _iTabIndex)
        {
            _iTabIndex = -1;
            if (m_lstTabItems == null)
            {
                return;
            }

            if ((iRowIndex < 0) || (iRowIndex >= m_lstTabItems.Count))
            {
                return;
            }
            _iTabIndex = m_lstTabItems[iRowIndex].iTabIndex;
        }

        public void EdtSelTab_markRowAsActive(int iRowIndex)
        {
            if (m_lstTabItems == null)
            {
                return;
            }

            if ((iRowIndex < 0) || (iRowIndex >= m_lstTabItems.Count))
            {
                return;
            }

            // All rows are cleared first so at most one is active.
            foreach (TEditTabItem EDItem in m_lstTabItems)
            {
                EDItem.clearActive();
            }
            m_lstTabItems[iRowIndex].setActive();
        }

        /// <summary>
        /// save edited regional select tab items after user interaction (EDIT/ SAVE, EDIT/ UNDO, INFO/ OK)
        /// </summary>
        public void EdtSelTab_saveChangedItems()
        {
            // Writes each edited row to the model's regional table text and to the table snapshot,
            // and marks the selected record edited; the record is written back even when no row
            // was edited.
            if (m_lstTabItems == null)
            {
                return;
            }
            if (m_lstTabItems.Count == 0)
            {
                return;
            }
            if (m_DMod == null)
            {
                return;
            }

            SMPItemsOnChange MPItem = listMPItemsOnChange[m_MPA.iRecNr];
            for (int i = 0; i < m_lstTabItems.Count; i++)
            {
                if (m_lstTabItems[i].bEdited)
                {
                    m_DMod.setAuswahlTabTextReg(m_lstTabItems[i].iTabIndex, m_lstTabItems[i].strRegText);
                    MPItem.MPisEdited = true;
                    storeUsrDefTabItem(m_lstTabItems[i].iTabIndex, m_lstTabItems[i].strRegText);
                }
            }
            listMPItemsOnChange.RemoveAt(m_MPA.iRecNr);
            listMPItemsOnChange.Insert(m_MPA.iRecNr, MPItem);
        }
        #endregion

        #region set DMod language (text name, short name)
        /// <summary>
        /// assign the DMod language given by its index in the country code list
        /// </summary>
        /// <param name="_idx">index in country code list</param>
        /// <param name="_strLngName">language name expected at this index</param>
        /// <returns>0 = ok, -1 = invalid index or name</returns>
        public int setDModLanguage(int _idx, string _strLngName)
        {
            int iRet = -1;
            // The index has to be in range and the name at that index has to match, so an index
            // from a list that no longer matches CountryCodes is rejected with -1.
            if ((_idx < 0) || (_idx >= CsDMod.dataModel.CountryCodes.Length))
            {
                return iRet;
            }
            if (CsDMod.dataModel.CountryCodes[_idx].LngName != _strLngName)
            {
                return iRet;
            }

            iRet = 0;
            int iCntryCode = CsDMod.dataModel.CountryCodes[_idx].IntCntryCode;
            // The numeric code is stored with three digits, e.g. 49 becomes "049".
            m_DMod.CountryCodeDMod = iCntryCode.ToString("000");
            m_DMod.CountryCodeDModIndex = _idx;
            m_DMod.ProturaFontName = m_DMod.getProturaFontName();

            return iRet;
        }
        #endregion 
        #region icons, symbols

        /// <summary>
        /// icon, that signalizes, that the current line has been edited.
        /// </summary>
        /// <param name="_dataGridViewMPA">DataView-Object</param>
        /// <param name="iRowIdx">current row</param>
        public void assignChangeSymbol(DataGridView _dataGridViewMPA, int iRowIdx)
        {
            // Built once, sized to this row's cell, and reused for all later rows and grids.
            if (m_ChangeSymbol == null)
            {
                createChangeSymbol(_dataGridViewMPA, iRowIdx);
            }

            _dataGridViewMPA[0, iRowIdx].Value = m_ChangeSymbol;

        }

        /// <summary>
        /// reset the Change-Symbol to an empty box.
        /// </summary>
        /// <param name="_dataGridViewMPA"></param>
        /// <param name="iRowIdx"></param>
        public void resetChangeSymbol(DataGridView _dataGridViewMPA, int iRowIdx)
        {
            if (m_EmptySymbol == null)
            {
                createEmptySymbol(_dataGridViewMPA, iRowIdx);
            }

            _dataGridViewMPA[0, iRowIdx].Value = m_EmptySymbol;
        }

        private void createChangeSymbol(DataGridView _dataGridViewMPA, int _iRowIdx)
        {
            int iHeight = _dataGridViewMPA[0, _iRowIdx].Size.Height;
            m_ChangeSymbol = createSymbol(iHeight, P30DMEdt.Pencil_ico);
        }

        private void createEmptySymbol(DataGridView _dataGridViewMPA, int _iRowIdx)
        {
            int iHeight = _dataGridViewMPA[0, _iRowIdx].Size.Height;
            m_EmptySymbol = createSymbol(iHeight, P30DMEdt.empty_48x48_ico);
        }

        /// <summary>
        /// Scales only down: with a 48-pixel square icon and a 24-pixel cell the factor is 0.5 and
        /// the image 24 by 24; a 60-pixel cell keeps 48.
        /// </summary>
        private Image createSymbol(int _height, Icon _icon)
        {
            Icon StdIcon = _icon;
            float fPercent = (float)_height / (float)StdIcon.Height;
            Size sz = new Size(StdIcon.Width, StdIcon.Height);
            if (fPercent < 1f)
            {
                sz.Height = (int)(StdIcon.Height * fPercent);
                sz.Width = (int)(StdIcon.Height * fPercent);
            }
            return new Icon(StdIcon, sz).ToBitmap().GetThumbnailImage(sz.Width, sz.Height, null, IntPtr.Zero);
        }


        /// <summary>
        /// Assign an Icon (e.g. SWOD item value changed)
        /// </summary>
        /// <param name="_dataGridViewMPA">dataGridView-Object in MPA tab</param>
        /// <param name="iRowIdx">row in which the item is to be displayed</param>
        /// <param name="_image">image to be displayed</param>
        public void assignSymbol(DataGridView _dataGridViewMPA, int iRowIdx, Image _image)
        {
            // No row range check, unlike the Icon overload.
            _dataGridViewMPA[0, iRowIdx].Value = _image;
        }
        /// <summary>
        /// Assign an Icon (e.g. SWOD item value changed)
        /// </summary>
        /// <param name="_dataGridViewMPA">dataGridView-Object in MPA tab</param>
        /// <param name="iRowIdx">row in which the item is to be displayed</param>
        /// <param name="_icon">icon to be shown within this cell</param>
        public void assignSymbol(DataGridView _dataGridViewMPA, int iRowIdx, Icon _icon)
        {
            // An out-of-range row is ignored; the icon is scaled per call like createSymbol,
            // without caching.
            if ((iRowIdx < 0) || (iRowIdx >= _dataGridViewMPA.RowCount)) 
            {
                return; 
            }

            int iHeight = _dataGridViewMPA[0, iRowIdx].Size.Height;
            Icon StdIcon = _icon;
            float fPercent = (float)iHeight / (float)StdIcon.Height;
            Size sz = new Size(StdIcon.Width, StdIcon.Height);
            if (fPercent < 1f)
            {
                sz.Height = (int)(StdIcon.Height * fPercent);
                sz.Width = (int)(StdIcon.Height * fPercent);
            }
            Image AssignImage = new Icon(StdIcon, sz).ToBitmap().GetThumbnailImage(sz.Width,sz.Height, null, IntPtr.Zero);
            _dataGridViewMPA[0, iRowIdx].Value = AssignImage;
        }

        public void assignStatusBarSymbol(ToolStripStatusLabel _StatusBar, int iPos, Icon _icon)
        {
            // Scaled to the status label's height like createSymbol.
            int iHeight = _StatusBar.Size.Height;
            Icon StdIcon = _icon;
            float fPercent = (float)iHeight / (float)StdIcon.Height;
            Size sz = new Size(StdIcon.Width, StdIcon.Height);
            if (fPercent < 1f)
            {
                sz.Height = (int)(StdIcon.Height * fPercent);
                sz.Width = (int)(StdIcon.Height * fPercent);
            }
            Image AssignImage = new Icon(StdIcon, sz).ToBitmap().GetThumbnailImage(sz.Width, sz.Height, null, IntPtr.Zero);
            _StatusBar.Image = AssignImage;
        }

        #endregion
        #region access mp's

        /// <summary>
        /// create access of MPA
        /// </summary>
        /// <param name="strAddr">MPA to assign</param>
        /// <param name="iRecNr">record number of the MPA</param>
        public void setMPAccess(string strAddr, int iRecNr)
        {
            // Expects exactly two dot-separated parts, e.g. "012.034" gives x 12 and y 34; any
            // other count returns and keeps the previous selection, and a non-numeric part makes
            // Convert.ToInt32 throw a FormatException.
            String[] Addr = strAddr.Split('.');
            if (Addr.Count() != 2)
            {
                return;
            }
            Int32 MPx = Convert.ToInt32(Addr[0]);
            Int32 MPy = Convert.ToInt32(Addr[1]);
            Int32 RecNr = iRecNr;
            // The language index starts at 0.
            m_MPA = new CMPAAccess(MPx, MPy, RecNr);
        }

        public void clearMPAccess()
        {
            m_MPA = null;
        }

        public bool isMPAccessSet()
        {
            return (m_MPA != null);
        }

        #region Readonly-Flag
        public CheckState getMPReadOnly()
        {
            // Indeterminate without a selection, else the model's read-only state as Checked or
            // Unchecked.
            CheckState iRet = CheckState.Indeterminate;
            if (m_MPA == null)
            {
                return iRet;
            }
            if (m_DMod.isMPReadOnly(m_MPA.iRecNr))
            {
                iRet = CheckState.Checked;
            }
            else
            {
                iRet = CheckState.Unchecked;
            }
            return iRet;
        }

        public CheckState setMPReadOnly()
        {
            CheckState iRet = CheckState.Indeterminate;
            if (m_MPA == null)
            {
                return iRet;
            }
            // Sets the flag in the model and reports the state read back from it.
            m_DMod.setMPReadOnly(m_MPA.iRecNr);
            iRet = getMPReadOnly();
            return iRet;
        }

        public CheckState resetMPReadOnly()
        {
            CheckState iRet = CheckState.Indeterminate;
            if (m_MPA == null)
            {
                return iRet;
            }
            m_DMod.resetMPReadOnly(m_MPA.iRecNr);
            iRet = getMPReadOnly();
            return iRet;
        }


        /// <summary>
        /// This group works on the FPC read-only flag, the one snapshot into ROFlagFPCOrg.
        /// </summary>
        public CheckState getMPReadOnlyEP()
        {
            CheckState iRet = CheckState.Indeterminate;
            if (m_MPA == null)
            {
                return CheckState.Indeterminate;
            }
            iRet = getMPReadOnlyEP(m_MPA.iRecNr);
            return iRet;
        }

        public CheckState getMPReadOnlyEP(int iRecNr)
        {
            CheckState iRet = CheckState.Indeterminate;
            if (m_DMod.isMPReadOnlyFPC(iRecNr))
            {
                iRet = CheckState.Checked;
            }
            else
            {
                iRet = CheckState.Unchecked;
            }
            return iRet;
        }

        /// <summary>
        /// Sets the FPC flag and reports the state read back through getMPReadOnly.
        /// </summary>
        public CheckState setMPReadOnlyEP()
        {
            CheckState iRet = CheckState.Indeterminate;
            if (m_MPA == null)
            {
                return CheckState.Indeterminate;
            }
            m_DMod.setMPReadOnlyFPC(m_MPA.iRecNr);
            iRet = getMPReadOnly();
            return iRet;
        }

        /// <summary>
        /// Resets the FPC flag and reports the state read back through getMPReadOnly.
        /// </summary>
        public CheckState resetMPReadOnlyEP()
        {
            CheckState iRet = CheckState.Indeterminate;
            if (m_MPA == null)
            {
                return CheckState.Indeterminate;
            }
            m_DMod.resetMPReadOnlyFPC(m_MPA.iRecNr);
            iRet = getMPReadOnly();
            return iRet;
        }

        #endregion ReadOnly-Flag

        /// <summary>
        /// query if current MP is a Date or Time
        /// </summary>
        /// <returns>true if it is Date or Time, otherwise false</returns>
        public bool IsDateOrTime()
        {
            if (m_MPA == null)
            {
                return false;
            }
            return (m_DMod.isMPDate(m_MPA.iRecNr) || m_DMod.isMPTime(m_MPA.iRecNr));
        }
        #region invisible flag
        /// <summary>
        /// get value of invisible flag
        /// </summary>
        /// <returns>True: invisible</returns>
        public CheckState IsMPInvisible()
        {
            if (m_MPA == null)
            {
                return CheckState.Indeterminate;
            }
            return IsMPInvisible(m_MPA.iRecNr);
        }
        /// <summary>
        /// get value of invisible flag
        /// </summary>
        /// <returns>True: invisible</returns>
        public CheckState IsMPInvisible(int iRecNr)
        {
            // Reflects the static invisible flag only; dynamic hiding is queried separately
            // through isMPDynamicHidden.
            if (m_DMod.IsMPstaticInvisible(iRecNr))
            {
                return CheckState.Checked;
            }
            else
            {
                return CheckState.Unchecked;
            }
        }


        /// <summary>
        /// set Invisible flag == true
        /// </summary>
        public CheckState setMPInvisibleFlag()
        {
            if (m_MPA == null)
            {
                return CheckState.Indeterminate;
            }
            m_DMod.setMPInvisible(m_MPA.iRecNr);
            if (m_DMod.IsMPstaticInvisible(m_MPA.iRecNr))
            {
                return CheckState.Checked;
            }
            else
            {
                return CheckState.Unchecked;
            }
        }
        /// <summary>
        ///  if parameter is master that controls visibility of another parameter (f.e. PackageKey for hardware option flag) -> true
        /// </summary>
        /// <returns></returns>
        public bool IsMPVisiblityControl()
        {
            // True for a software-configurator parameter that is not itself hidden by a master
            // parameter.
            return (!m_DMod.isMPHiddenByMaster(m_MPA.iRecNr) && m_DMod.isMPSoftKonfig(m_MPA.iRecNr));
        }

        /// <summary>
        /// isMPSoftKonfig - check whether this parameter is a software configurator parameter or not.
        /// </summary>
        /// <returns></returns>
        public bool IsMPSoftwareConfigurator()
        {
            return m_DMod.isMPSoftKonfig(m_MPA.iRecNr);
        }

        /// <summary>
        /// remove Invisible flag == false
        /// </summary>
        public CheckState resetMPInvisible()
        {
            if (m_MPA == null)
            {
                return CheckState.Indeterminate;
            }
            m_DMod.resetMPInvisible(m_MPA.iRecNr);
            if (m_DMod.IsMPstaticInvisible(m_MPA.iRecNr))
            {
                return CheckState.Checked;
            }
            else
            {
                return CheckState.Unchecked;
            }
        }
        #endregion Invisible flag

        /// <summary>
        /// get in principle the data type of this MPA item (general description)
        /// </summary>
        /// <returns>data type
        /// TMultiState.AnalogType:     analog values,
        /// TMultiState.SelectionType:  selection tab,
        /// TMultiState.Indeterminate:  mpa not set,
        /// TMultiState.NotSupported:   unsupported data type
        /// </returns>
        public TMultiState getMPTypeGeneral()
        {
            // Maps the model's data-point type: 1 analog, 2, 3 and 9 selection, 0 and no selection
            // indeterminate, anything else not supported; UndoActualMP branches on this result.
            TMultiState tRet = TMultiState.Indeterminate;
            if (m_MPA == null)
            {
                return TMultiState.Indeterminate;
            }
            switch (m_DMod.getDPTyp(m_MPA.iRecNr))
            {
                case 1:
                    tRet = TMultiState.AnalogType;
                    break;
                case 2:
                case 3:
                case 9:
                    tRet = TMultiState.SelectionType;
                    break;
                case 0:
                    tRet = TMultiState.Indeterminate;
                    break;
                default:
                    tRet = TMultiState.NotSupported;
                    break;
            }
            return tRet;
        }

        public bool isMPSelectionTable()
        {
            if (m_MPA == null)
            {
                return false;
            }
            // Types 3, 4, 5 and 9 count as selection tables here, a set that differs from the
            // selection set of getMPTypeGeneral; EdtSelTab_NewValue refuses edits for them and
            // createMPTable4Edit builds their rows from configuration records.
            Int32 iParamType = m_DMod.getDPTyp(m_MPA.iRecNr);
            bool bRet = false;
            switch (iParamType)
            {
                case 3:
                case 4:
                case 5:
                case 9:
                    bRet = true;
                    break;
                default:
                    bRet = false;
                    break;
            }
            return bRet;
        }
        /// <summary>
        /// return MPAddress as a string for visualization
        /// </summary>
        /// <returns>as a string in format xxx.yyy</returns>
        public string getMPAddress()
        {
            if (m_MPA == null)
            {
                // "=/=" is the placeholder the text getters return while no parameter is selected.
                return "=/=";
            }
            return m_DMod.getMPAText(m_MPA.iRecNr);
        }

        public int findParamWithDescr(string _strMPDescrFragment, int _iStartIdx, int _iLanguage)
        {
            return m_DMod.findParamWithDescr(_strMPDescrFragment, _iStartIdx, _iLanguage);
        }
        /// <summary>
        /// return MPrefDescription
        /// </summary>
        /// <returns></returns>
        public string getMPRefDescrption()
        {
            if (m_MPA == null)
            {
                return "=/=";
            }
            return m_DMod.getDescrText(m_MPA.iRecNr, 0);
        }

        /// <summary>
        /// returns the function group text of the current MP (reference language)
        /// </summary>
        /// <returns>function group text</returns>
        public string getFktGrpText()
        {
            if (m_MPA == null)
            {
                return "=/=";
            }
            return m_DMod.getFktGrpText(m_MPA.iRecNr, 0);
        }

        /// <summary>
        /// return language depending MPdescription
        /// </summary>
        /// <returns>language dependent description</returns>
        public string getMPUsrDefDescrption()
        {
            if (m_MPA == null)
            {
                return "=/=";
            }
            return m_DMod.getDescrText(m_MPA.iRecNr, 1);
        }

        /// <summary>
        /// assign a new usr def description text
        /// </summary>
        /// <param name="strUsrDefDescrption">user defined description</param>
        public void setMPUsrDefDescrption(string strUsrDefDescrption)
        {
            m_DMod.setDescrText(m_MPA.iRecNr, strUsrDefDescrption, 1);
        }

        /// <summary>
        /// return the minimum value allowed
        /// </summary>
        /// <returns>minimum value</returns>
        public string getMPMinimum()
        {
            if (m_MPA == null)
            {
                return "=/=";
            }
            return m_DMod.getMin(m_MPA.iRecNr).ToString();
        }

        /// <returns>minimum value</returns>
        public decimal getMPMinimumVal()
        {
            // 2 is returned when no parameter is selected, as in the other numeric getters below.
            decimal dMin = 2;
            if (m_MPA == null)
            {
                return dMin;
            }
            dMin = (decimal)m_DMod.getMin(m_MPA.iRecNr);
            return dMin;
        }

        /// <returns>maximum value allowed</returns>
        public string getMPMaximum()
        {
            if (m_MPA == null)
            {
                return "=/=";
            }
            return m_DMod.getMax(m_MPA.iRecNr).ToString();
        }
        public decimal getMPMaximumVal()
        {
            decimal dMax = 2;
            if (m_MPA == null)
            {
                return dMax;
            }
            dMax = (decimal)m_DMod.getMax(m_MPA.iRecNr);
            return dMax;
        }

        /// <returns>step interval</returns>
        public string getMPIncrement()
        {
            if (m_MPA == null)
            {
                return "=/=";
            }
            return m_DMod.getInkrement(m_MPA.iRecNr).ToString();
        }
        public decimal getMPIncrementVal()
        {
            decimal dIncrement = 2;
            if (m_MPA == null)
            {
                return dIncrement;
            }
            dIncrement = (decimal)m_DMod.getInkrement(m_MPA.iRecNr);
            return dIncrement;
        }
        public int getMPDecimalPlaces()
        {
            int iDecimalPlaces = 2;
            if (m_MPA == null)
            {
                return iDecimalPlaces;
            }
            iDecimalPlaces = m_DMod.getNachkomma(m_MPA.iRecNr);
            return iDecimalPlaces;
        }
        /// <summary>
        /// return physical MP unit
        /// </summary>
        /// <returns>physical unit</returns>
        public string getMPUnit()
        {
            if (m_MPA == null)
            {
                return "=/=";
            }
            // Uses the selection's language index, 0 unless setLanguage changed it.
            return m_DMod.getEinheit(m_MPA.iRecNr, m_MPA.iLanguage);
        }

        /// <summary>
        /// return default value for selection table items containing the original value as described by user
        /// </summary>
        public string getMPDefaultRefValue()
        {
            if (m_MPA == null)
            {
                return "=/=";
            }
            return getMPDefaultRefValue(m_MPA.iRecNr, false);
        }

        /// <summary>
        /// return default value for selection table items containing the original value as described by user
        /// </summary>
        public string getMPDefaultRegValue()
        {
            if (m_MPA == null)
            {
                return "=/=";
            }
            return getMPDefaultRegValue(m_MPA.iRecNr, false);
        }

        /// <summary>
        /// return default value for selection table items containing the original value as described by user
        /// </summary>
        public string getMPDefaultRefValue(int iRecNr)
        {
            double dItem = m_DMod.getDefaultValue(iRecNr);
            return m_DMod.getMPWertRefText(iRecNr);
        }
        public string getMPDefaultRefValue(int iRecNr, bool bWithUnit)
        {
            return m_DMod.getMPWertRefText(iRecNr, bWithUnit);
        }

        /// <summary>
        /// return default value for selection table items containing the original value as described by user
        /// </summary>
        public string getMPDefaultRegValue(int iRecNr)
        {
            return m_DMod.getMPWertRegText(iRecNr);
        }
        public string getMPDefaultRegValue(int iRecNr, bool bWithUnit)
        {
            return m_DMod.getMPWertRegText(iRecNr, bWithUnit);
        }

        /// <summary>
        /// return default value for analog items
        /// </summary>
        public string getMPDefaultValueNoUnit()
        {
            if (m_MPA == null)
            {
                return "=/=";
            }
            return getMPDefaultValueNoUnit(m_MPA.iRecNr, m_MPA.iLanguage);
        }

        public string getMPDefaultValueNoUnit(int iRecNr, int iLanguage)
        {
            string strRet = "";
            // Checks run in order blocked, overflow, not measured, each replaced by MMI text 1, 3
            // or 2 in the given language; only a plain value is converted from the internal value
            // through internToVob.
            if (m_DMod.isValueBlocked(iRecNr))
            {
                strRet = m_DMod.getMMIText(1, iLanguage);
            }
            else if (m_DMod.isValueOverflow(iRecNr))
            {
                strRet = m_DMod.getMMIText(3, iLanguage);
            }
            else if (m_DMod.isValueNotMeasured(iRecNr))
            {
                strRet = m_DMod.getMMIText(2, iLanguage);
            }
            else
            {
                long iMPVal = m_DMod.getValue(iRecNr);
                strRet = m_DMod.internToVob(iRecNr, iMPVal).ToString();
            }
            return strRet;
        }

        /// <summary>
        /// transform a string into a decimal value
        /// </summary>
        /// <param name="strMPValue">string representation of value</param>
        /// <returns>decimal value</returns>
        public decimal getMPValue(string strMPValue)
        {
            return m_DMod.getMPValue(strMPValue);
        }

        /// <summary>
        /// return default value for analog items as double value
        /// </summary>
        public double getMPDefaultValueAsVal()
        {
            // Mirrors getMPDefaultValueNoUnit with the MMI text ids as numbers: blocked 1,
            // overflow 3, not measured 2, and 2 without a selection.
            double dRet = 2;
            if (m_MPA == null)
            {
                return dRet;
            }
            if (m_DMod.isValueBlocked(m_MPA.iRecNr))
            {
                dRet = 1;
            }
            else if (m_DMod.isValueOverflow(m_MPA.iRecNr))
            {
                dRet = 3;
            }
            else if (m_DMod.isValueNotMeasured(m_MPA.iRecNr))
            {
                dRet = 2;
            }
            else
            {
                long iMPVal = m_DMod.getValue(m_MPA.iRecNr);
                dRet = m_DMod.internToVob(m_MPA.iRecNr, iMPVal);
            }
            return dRet;
        }

        public void setMPDefaultValue(decimal decDefValue)
        {
            int iDefValue = 0;
            // These three values are stored as they are, without scaling by decimal places.
            if ((decDefValue == new decimal(49153))||(decDefValue == new decimal(49154))||(decDefValue == new decimal(65535)))
            {
                iDefValue = Convert.ToInt32((double)decDefValue);
            }
            else
            {
                // Other values are scaled to an integer: 1.25 with 2 decimal places gives 125;
                // Convert.ToInt32 rounds half to even, so 0.125 with 2 places gives 12.
                int iNachkomma = m_DMod.getNachkomma(m_MPA.iRecNr);
                double dNachkomma = Math.Pow(10, iNachkomma);
                iDefValue = Convert.ToInt32((double)decDefValue * dNachkomma);
            }
            // Current and default value are both set, and the selection records that a value was
            // written.
            m_DMod.setValue(m_MPA.iRecNr, iDefValue);
            m_DMod.setDefaultValue(m_MPA.iRecNr, iDefValue);
            m_MPA.ValueWasWritten();
        }

        /// <summary>
        /// isAllowedMPBlocked - check whether this parameter is allowed to be blocked or not.
        /// </summary>
        /// <returns></returns>
        /// <remarks>some parameter may not be blocked (e.g. CB-253 (099.042) master relay open)</remarks>
        public bool isAllowedMPBlocked()
        {
            // Returns false without a model or a selection.
            if (m_DMod == null)
            {
                return false;
            }
            if (m_MPA == null)
            {
                return false;
            }
            return m_DMod.isAllowedMPBlocked(m_MPA.iRecNr);
        }

        public bool isValueBlocked()
        {
            if (m_DMod == null)
            {
                return false;
            }
            if (m_MPA == null)
            {
                return false;
            }
            return m_DMod.isValueBlocked(m_MPA.iRecNr);
        }
        /// <summary>
        /// return a MMI text.
        /// </summary>
        /// <param name="iMMITextId">text id</param>
        /// <returns></returns>
        public string getMMIText(int iMMITextId)
        {
            // Uses the language index of the current selection.
            return m_DMod.getMMIText(iMMITextId, m_MPA.iLanguage);
        }
        #endregion access
        #endregion GUI-support

        /// <summary>
        /// Adapt the firmware inlude file
        /// </summary>
        /// <param name="strDMFileSpec">DMod spec</param>
        /// <returns>Exit code. 0 = NoError !</returns>
        public Int32 adaptFirmwareIncludeFile(string strDMFileSpec)
        {
            // Returns 0 also when the file name does not start with "gpx" or "gcx", -22 when the
            // DMod file length cannot be read, -21 when the include file cannot be renamed and -23
            // when reading or writing fails.
            Int32 iRet = 0;

            string strVPXFileSpec = "";
            Int64 iLenDMFile = 0;
            try
            {
                FileInfo fileInfoDMFile = new FileInfo(strDMFileSpec);
                iLenDMFile = fileInfoDMFile.Length;
            }
            catch (Exception)
            {
                return -22;
            }

            // The spec is lowercased, so the name test ignores case and the include file path is
            // built in lowercase.
            strDMFileSpec = strDMFileSpec.ToLower();
            int MyPos = strDMFileSpec.LastIndexOf("\\");
            string strID = strDMFileSpec.Substring(MyPos + 1, strDMFileSpec.Length - MyPos - 1);
            if (!strID.StartsWith("gpx") &&
                !strID.StartsWith("gcx")) 
            {
                return iRet; // not applicable --> exit quitely !
            }
            string strPath = strDMFileSpec.Substring(0, MyPos + 1);
            // The include file sits beside the DMod file with the first letter replaced by "v",
            // e.g. "c:\d\gpx12.bin" leads to "c:\d\vpx12.bin".
            strVPXFileSpec = strPath + "v" + strID.Substring(1, strID.Length - 1);

            string strNewVPX = "";
            // The existing include file is moved to its _ORG backup, which then serves as input
            // while the original name is written anew.
            if (renameFileToSaveIt(strVPXFileSpec, ref strNewVPX) != 0)
            {
                return -21;
            }

            // from here on, the current VPX file is renamed to _ORG and the original file needs to be adapted
            if (string.IsNullOrEmpty(strNewVPX))
            {
                return -21;
            }

            // read the  include file line by line
            string strLine = "";
            string strDefines = "";
            string strAdaptedLine = "";
            try
            {
                // open input and output file
                StreamReader readStream = new StreamReader(strNewVPX);
                // Every line is copied unchanged except a "#define LEN_DMOD" line, whose leading
                // digit run is replaced by the DMod file length.
                StreamWriter writeStream = new StreamWriter(strVPXFileSpec);

                while ((strLine = readStream.ReadLine()) != null)
                {
                    strDefines = strLine;
                    strAdaptedLine = strLine;

                    // search specifical firmware dependent defines
                    strDefines = strDefines.TrimStart();
                    if (strDefines.StartsWith("#define"))
                    {
                        strDefines = strDefines.Replace("#define", "");
                        strDefines = strDefines.TrimStart();
                        if (strDefines.StartsWith("LEN_DMOD"))
                        {
                            strDefines = strDefines.Replace("LEN_DMOD", "");
                            strDefines = strDefines.TrimStart();
                            // Example: "#define LEN_DMOD 1000" with a 2048-byte file becomes
                            // "#define LEN_DMOD 2048". Replace acts on every occurrence of the
                            // digit string in the line; with no digits the string is empty,
                            // Replace throws and the method returns -23.
                            var number = new String(strDefines.TakeWhile(Char.IsDigit).ToArray());
                            strAdaptedLine = strLine.Replace(number, iLenDMFile.ToString());
                        }
                    }
                    writeStream.WriteLine(strAdaptedLine);
                }
                readStream.Close();
                writeStream.Close();
            }
            catch (Exception e)
            {
                // Error text goes to the console only in console mode with messages enabled.
                if ((m_OpMode == TOperationMode.OPMODE_console) &&
                    (m_bShowMessages))
                {
                    Console.WriteLine("Error: reading / writing vpx-file:");
                    Console.WriteLine("   " + e.Message);
                    Console.WriteLine();
                }
                iRet = -23;
            }

            return iRet;
        }
    }
}
