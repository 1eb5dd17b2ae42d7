/*
 * Answers menu and text queries over the loaded menu table, MMI text table and configuration
 * table, and builds default cyber-security access assignments for the measuring points. Menu
 * lookups map a measuring-point record number to the menu-table entry whose firstMP..lastMP range
 * holds it, and that entry's section number drives both getMPMenuId and the cyber-security
 * classifier. assignDefaultCyberSecSettings rebuilds the function-group dictionary from
 * saListFctGrpCategories, then passes each measuring point through an ordered chain of tests in
 * which the first matching test picks the access object, often through one of the
 * setDefaultCSObjectFor helpers. The other three cyber-security tables are filled by copying
 * predefined records, and every successful fill sets the shared m_bCSDataAdded flag. A last group
 * keeps a FUN/INF-to-position table next to a list of 256 bit arrays marking which FUN/INF pairs
 * are in use.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Remoting.Channels;
using System.Text.RegularExpressions;
using System.Collections;


namespace CsDMod
{
    public partial class dataModel : dataModelInterface
    {

        //
        #region  ======================= implementation of interface

        //----------------------------------------------------------------------------------------------
        /// <summary>
        /// searches dataModel for menu id of menu item <paramref name="iMPRecNr"/>
        ///  where menuId is MENU_OPER for operation menu
        ///  where menuId is MENU_SET for setting menu
        ///  where menuID is MENU_DIG for events
        /// </summary>
        /// <param name="iMPRecNr">measuring point int dataModel</param>
        /// <returns>Id of main menu that includes MP</returns>
        //----------------------------------------------------------------------------------------------
        public int getMPMenuId(int iMPRecNr)
        {
            // safty checks
            if (iMPRecNr < 0)
            {
                // A negative record number yields 0, the same value the method returns when no
                // menu entry is found.
                return 0;
            }

            // The record number is checked against the number of measuring point descriptions.
            if ((iMPRecNr >= m_iAnzMPDescr))
            {
                // Record numbers at or past the description count also give 0, so callers cannot
                // tell a bad index from a point outside every menu.
                return 0;
            }

            int i;
            // MPA_BLOCKED serves as the "no entry found yet" marker for the search below.
            int MenuNr = MPA_BLOCKED;

            // find start index of section menuTab[MenuNr]
            for (i = 0; i < m_iAnzMenuTab; i++)
            {
                // Both bounds are inclusive: with firstMP 10 and lastMP 20, records 10 and 20 both
                // belong to the entry.
                if (iMPRecNr >= m_MenuTab[i].firstMP)
                {
                    if (iMPRecNr <= m_MenuTab[i].lastMP)
                    {
                        MenuNr = i;
                    }
                }
                // The loop stops at the first entry that holds the record, so if ranges overlap
                // the lowest table index wins.
                if (MenuNr != MPA_BLOCKED)
                {
                    break;
                }
            }
            // No entry covers the record, so there is no menu to report.
            if (MenuNr == MPA_BLOCKED)
            {
                return 0;
            }

            // A nonzero menuId stored in the entry takes precedence over the section-number
            // fallback below.
            int iMenuId = m_MenuTab[MenuNr].menuId;
            if (iMenuId != 0)
            {
                return iMenuId;
            }
            // in case menu_id is not defined...

            string sectionNrMenu = m_MenuTab[MenuNr].kapNr;

            // Evaluate command path(first two digits only) , EXAMPLE: "0202" = operation - real time data - only
            sectionNrMenu = sectionNrMenu.Substring(0, 2);
            // kapNr needs at least two characters here, otherwise Substring throws; for kapNr
            // "0202" the prefix "02" gives 200.
            if (sectionNrMenu == "01")
            {
                return 100;
            }

            if (sectionNrMenu == "02")
            {
                return 200;
            }

            if (sectionNrMenu == "03")
            {
                return 300;
            }
            // Any prefix other than "01", "02" or "03" gives 0.
            return 0;

        } // getMPMenuId

        //----------------------------------------------------------------------------------------------
        /// <summary>
        /// searches dataModel for main menu id of menu item <paramref name="iMPRecNr"/>
        ///  since most menus have only one level of sub-menus (operation - annunciation),
        ///  this method only returns the main menu index - divide by 100.
        ///  where MenuMainId is MENU_OPER for operation
        ///  where MenuMainId is MENU_SET for setting
        ///  where MenuMainId is MENU_DIG for digital
        /// </summary>
        /// <param name="iMPRecNr">measuring point (record number) in dataModel</param>
        /// <returns>Id of main menu that menu item</returns>
        //----------------------------------------------------------------------------------------------
        public int getMPMainMenuId(int iMPRecNr)
        {
            if (iMPRecNr < 0)
            {
                return (0);
            }
            if (iMPRecNr >= m_iAnzMPDescr)
            {
                return 0;
            }

            // Integer division drops the sub-menu part of the id: a menu id of 245 becomes 245 /
            // 100 * 100 = 200, and 0 stays 0.
            return getMPMenuId(iMPRecNr) / 100 * 100;
        }

        //----------------------------------------------------------------------------------------------
        public string getMenuText(int index, int iSprache)
        {
            // Indexes outside the menu table give an empty string instead of an exception.
            if (index < 0)
            {
                return ("");
            }
            if (index >= m_iAnzMenuTab)
            {
                return "";
            }
            // A negative language index means "use the current language" stored in m_iSprache.
            if (iSprache < 0)
            {
                iSprache = m_iSprache;
            }
            // Only languages 0 and 1 are accepted here; any other value returns an empty string.
            if ((iSprache != 0) && (iSprache != 1))
            {
                return ("");
            }

            string pText = "";
            // The German text's length decides for both languages; the English text is then cut by
            // its own length, so it must also be longer than 20 characters.
            if (m_MenuTab[index].textDE.Length > 20)
            {
                if (iSprache == 1)
                {
                    // For a 30-character text, Substring(19, 10) returns characters 19 to 28,
                    // leaving off the last character; the first part of the text is served by
                    // getMenuTextK.
                    pText = m_MenuTab[index].textDE.Substring(19, m_MenuTab[index].textDE.Length - 20);
                } // iSprache == 1
                else
                {
                    pText = m_MenuTab[index].textEN.Substring(19, m_MenuTab[index].textEN.Length - 20);
                }
            }   // strlen(pText) > 20
            else
            {
                // Entries of 20 characters or fewer carry no long text and return empty.
                pText = "";
            }

            return pText;

        }   // getMenuText

        //----------------------------------------------------------------------------------------------
        /// <summary>
        /// get first measurement point  for the menu item with <paramref name="index"/>
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        //----------------------------------------------------------------------------------------------
        public int getMenuFirstMP(int index)
        {
            if (index < 0)
            {
                // Out-of-range indexes return MPA_BLOCKED, the same marker getSectionNrOfMP uses
                // to skip entries without a measuring-point range.
                return MPA_BLOCKED;
            }
            if (index >= m_iAnzMenuTab)
            {
                return MPA_BLOCKED;
            }

            // Together with getMenuLastMP this gives the inclusive record range that getMPMenuId
            // and getSectionNrOfMP search.
            return m_MenuTab[index].firstMP;
        }   // getMenuFirstMP

        //----------------------------------------------------------------------------------------------
        /// <summary>
        /// get last measurement point for the menu item with <paramref name="index"/>
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        //----------------------------------------------------------------------------------------------
        public int getMenuLastMP(int index)
        {
            if (index < 0)
            {
                // Out-of-range indexes return MPA_BLOCKED, like getMenuFirstMP.
                return MPA_BLOCKED;
            }
            if (index >= m_iAnzMenuTab)
            {
                return MPA_BLOCKED;
            }

            return m_MenuTab[index].lastMP;
        }   // getMenuLastMP

        //----------------------------------------------------------------------------------------------
        public string getMenuTextK(int index, int iSprache)
        {
            // Same range and language checks as getMenuText, so both methods accept and reject the
            // same inputs.
            if (index < 0)
            {
                return ("");
            }

            if (index >= m_iAnzMenuTab)
            {
                return ("");
            }
            if (iSprache < 0)
            {
                iSprache = m_iSprache;
            }
            if ((iSprache != 0) && (iSprache != 1))
            {
                return "";
            }

            string pText = "";
            // As in getMenuText the German length decides; the English text then needs at least 20
            // characters or Substring throws.
            if (m_MenuTab[index].textDE.Length > 20)
            {
                if (iSprache == 1)
                {
                    // Returns exactly the first 20 characters of the stored text for the chosen
                    // language.
                    pText = m_MenuTab[index].textDE.Substring(0, 20);
                }
                else
                {
                    pText = m_MenuTab[index].textEN.Substring(0, 20);
                }
            }   // strlen(pText) > 20
            else
            {
                pText = "";
            }

            return pText;
        }   // getMenuTextK

        //----------------------------------------------------------------------------------------------
        /// <summary>
        /// searchs the MenuTab - where command path of <paramref name="iMPRecNr"/>
        /// could be found - and returns the text (English only!)
        /// </summary>
        /// <param name="iMPRecNr"></param>
        /// <returns></returns>
        //----------------------------------------------------------------------------------------------
        public string getSectionNrOfMP(int iMPRecNr)
        {
            // The result doubles as the loop's "found" flag, so it must start empty.
            string ptmText = "";
            // With no menu table loaded every record gets an empty section string.
            if ((m_iAnzMenuTab <= 0) || (m_MenuTab == null))
            {
                return "";
            }

            int i = 0;
            // The loop ends at the first matching entry, because a match always contains ";" and
            // so is never empty.
            for (i = 0; ((ptmText == "") && (i < m_iAnzMenuTab)); i++)
            {
                // Entries whose firstMP is MPA_BLOCKED have no range and are skipped; both range
                // bounds are inclusive.
                if ((m_MenuTab[i].firstMP != MPA_BLOCKED) && (m_MenuTab[i].firstMP <= iMPRecNr) && (m_MenuTab[i].lastMP >= iMPRecNr))
                {
                    // kapNr comes first so callers can test the section with StartsWith, for
                    // example "0103..." for a record in section 0103.
                    ptmText = m_MenuTab[i].kapNr + ";" + m_MenuTab[i].textEN;
                    // Only trailing blanks of the English text are removed; leading characters of
                    // kapNr stay as stored.
                    ptmText = ptmText.TrimEnd();
                }
            } // i< iAnzMenuTab

            return ptmText;
        }


        //----------------------------------------------------------------------------------------------
        /// <summary>
        /// Number of MMI text strings (currently 32) in dataModel<br/>
        /// MMI text strings can be:
        /// - device names - max 16 digits - for example to identify the different settings groups
        /// - configuration identification string - max. 16 digits for configuration identification
        /// - hardware for permissions - soft switches - for example for tripping functions via communication
        /// </summary>
        /// <returns>number of MMI strings</returns>
        //----------------------------------------------------------------------------------------------
        public int getAnzMMIText()
        {
            // Returns the number of MMI entries loaded; valid indexes for getMMIText run from 0 to
            // this value minus one.
            return m_iAnzMMITextTab;
        }

        //----------------------------------------------------------------------------------------------
        /// <summary>
        ///  Get one of the MMI text strings
        /// </summary>
        /// <param name="index"><br/>
        ///  Current h/w-name or designations of overv. functions<br/>
        /// Index:
        ///  - <see cref="DEVICE_NAME">DEVICE_NAME</see> Unit name in this area settings can be made at present level
        ///  - <see cref="DEVICE_NAME_FIX">DEVICE_NAME_FIX</see> Unit name in this area settings can be made at present level
        ///  - <see cref="CONFIG_NAME">CONFIG_NAME</see> Settings group name of settings group 1st index number of achange at
        ///    present level possible
        ///  - <see cref="CONFIG_NAME_FIX">CONFIG_NAME_FIX</see> Settings group name of settings group last index number of
        ///    achange at present level not possible(fix)
        ///  - <see cref="CO_NAME">CO_NAME</see> Name of highest common level (HCL), below Info level LOCAL
        ///  - <see cref="CO_NAME_FIX">CO_NAME_FIX</see> Name of lowest common level (LCL), above Info level REMOTE
        ///  - <see cref="OSC_TRIGGER">OSC_TRIGGER</see> Oscillography trigger input
        ///  - <see cref="HDW_0">HDW_0</see> HDW(standard),needed in ST200 380-435-565
        ///  - <see cref="HDW_1">HDW_1</see> Relays<br/>HDW(Usercode) VDEW - DK,needed in ST200 800-835-865
        ///  - <see cref="HDW_2">HDW_2</see> Relays<br/>HDW(Usercode) PACT LDK,needed in ST200 860
        ///  - <see cref="HDW_3">HDW_3</see> Relays HDW(Usercode) TRANSBEW,needed in ST200 910-935
        ///  - <see cref="HDW_4">HDW_4</see> Relays HDW(Usercode) IEC,needed in ST200 965
        ///  - <see cref="HDW_5">HDW_5</see> Relays HDW(Usercode) BL,needed in ST200 995
        ///  - <see cref="HDW_6">HDW_6</see> HDW(Usercode) ANSI,needed in ST200 1005
        ///  - <see cref="HDW_7">HDW_7</see> HDW(Usercode) IEC-OS light,needed in ST200 1064
        /// </param>
        /// <param name="iSprache">language index: 0 = English, 1 = German</param>
        /// <returns>MMI text string</returns>
        //----------------------------------------------------------------------------------------------
        public string getMMIText(int index, int iSprache)
        {

            string p = "";

            // An index rejected by isRecNrValid returns the empty string, which is not padded.
            if (!isRecNrValid(index))
            {
                return p;
            }

            if (iSprache < 0)
            {
                iSprache = m_iSprache;
            }
            // Any language other than 1 after the substitution gives English, including values
            // above 1, unlike getMenuText which rejects them.
            if (iSprache == 1)
            {
                p = m_MMITextTab[index].textDE;
            }
            else
            {
                p = m_MMITextTab[index].textEN;
            }
            // The text is padded with spaces to at least 20 characters; longer stored texts are
            // returned unshortened.
            while (p.Length < 20)
            {
                p += " ";
            }

            return p;
        }   // getMMIText

        //----------------------------------------------------------------------------------------------
        /// <summary>
        /// Get one of the MMI text strings, trim the white spaces in front and at the end of the string,
        /// and convert all characters to upper case.
        /// </summary>
        /// <param name="index">index on string list</param>
        /// <param name="iSprache">language</param>
        /// <returns></returns>
        //----------------------------------------------------------------------------------------------
        public string getMMITextForCheck(int index, int iSprache)
        {
            // Trim removes the padding added by getMMIText, and ToUpper uses the current culture,
            // so two names that differ only in case or surrounding blanks compare equal.
            return getMMIText(index, iSprache).Trim().ToUpper();
        }   // getMMITextForCheck


        //----------------------------------------------------------------------------------------------
        /// <summary>
        ///  Set MMI text string
        /// </summary>
        /// <param name="index"> Index on string list: 
        /// <see cref="DEVICE_NAME">DEVICE_NAME</see>; 
        /// <see cref="DEVICE_NAME_FIX">DEVICE_NAME_FIX</see>; 
        /// <see cref="CONFIG_NAME">CONFIG_NAME</see>;
        /// <see cref="CONFIG_NAME_FIX">CONFIG_NAME_FIX</see>/;
        /// <see cref="CO_NAME">CO_NAME</see>;
        /// <see cref="CO_NAME_FIX">CO_NAME_FIX</see>;
        /// <see cref="OSC_TRIGGER">OSC_TRIGGER</see>;
        /// <see cref="HDW_0">HDW_0</see>, ...
        /// </param>
        /// <param name="szText">string to be set</param>
        /// <param name="iSprache">0 = English, 1 = German</param>
        /// <returns>0 OK  or <br/> -1 (not executed) </returns>
        //----------------------------------------------------------------------------------------------
        public int setMMIText(int index, string szText, int iSprache)
        {
            // An index rejected by isRecNrValid returns 0, the same code as success, and writes
            // nothing.
            if (!isRecNrValid(index))
            {
                return 0;
            }

            // Texts longer than 20 characters are refused with -1; exactly 20 characters is
            // accepted.
            if ((index < 0) || (index >= m_iAnzMMITextTab) || (szText.Length > 20))
            {
                return -1;
            }

            // A negative language index selects the current language, as in getMMIText.
            if (iSprache < 0)
            {
                iSprache = m_iSprache;
            }
            // Padding to 20 characters keeps stored entries at the fixed width that getMMIText
            // also produces.
            string szB = szText;
            while (szB.Length < 20)
            {
                szB += " ";
            }

            // Language 1 writes the German text; any other language index writes the English text.
            if (iSprache == 1)
            {
                m_MMITextTab[index].textDE = szB;
            }
            else
            {
                m_MMITextTab[index].textEN = szB;
            }

            // 0 is returned after the write.
            return 0;
        }   // setMMIText

        //----------------------------------------------------------------------------------------------
        #endregion

        #region Implementation of interface

        //--------------------------------------------------------------------
        public int getAnzKonfigTab()
        {
            return m_iAnzKonfigTab;
        }

        //--------------------------------------------------------------------
        public int getKonfigTabIndex(int index)
        {
            // Out-of-range indexes return MPA_BLOCKED instead of throwing; the same rule holds for
            // the two telegram getters below.
            if ((index < 0) || (index >= m_iAnzKonfigTab))
            {
                return MPA_BLOCKED;
            }
            return m_KonfigTab[index].Index;
        }

        //--------------------------------------------------------------------
        public int getKonfigTabTlgrRecv(int index)
        {
            // Returns the receive telegram value of the configuration entry, or MPA_BLOCKED for a
            // bad index.
            if ((index < 0) || (index >= m_iAnzKonfigTab))
            {
                return MPA_BLOCKED;
            }

            return m_KonfigTab[index].TlgrRecv;

        }   // getKonfigTabTlgrRecv

        //--------------------------------------------------------------------
        public int getKonfigTabTlgrSend(int index)
        {
            // Returns the send telegram value of the configuration entry, or MPA_BLOCKED for a bad
            // index.
            if ((index < 0) || (index >= m_iAnzKonfigTab))
            {
                return MPA_BLOCKED;
            }

            return m_KonfigTab[index].TlgrSend;

        }   // getKonfigTabTlgrSend

        //--------------------------------------------------------------------
        public int getIndexMPA_60_00()
        {
            return m_iIndexMPA_60_00;
        }   // getIndexMPA_60_00

        //--------------------------------------------------------------------
        public int getIndexMPA_61_00()
        {
            return m_iIndexMPA_61_00;
        }   // getIndexMPA_61_00

        //--------------------------------------------------------------------
        public string getTextMPA_60_00(int iSprache)
        {
            // The language is resolved here before getDescrText is called, so a negative value
            // never reaches it.
            if (iSprache < 0)
            {
                iSprache = m_iSprache;
            }

            return getDescrText(m_iIndexMPA_60_00, iSprache);
        }   // getTextMPA_60_00

        //--------------------------------------------------------------------
        public string getTextMPA_61_00(int iSprache)
        {
            // Same language substitution as getTextMPA_60_00, for the record at m_iIndexMPA_61_00.
            if (iSprache < 0)
            {
                iSprache = m_iSprache;
            }

            return getDescrText(m_iIndexMPA_61_00, iSprache);
        }   // getTextMPA_61_00

        #endregion
        #region cyber security 

        /// <summary>
        /// Only sets the flag; nothing in this file clears it again.
        /// </summary>
        private void CSDataAdded()
        {
            m_bCSDataAdded = true;
        }   // CSDataAdded

        //--------------------------------------------------------------------
        public bool IsCSDataAdded()
        {
            // Reports whether any cyber-security table has been filled since the flag was last
            // cleared.
            return m_bCSDataAdded;
        }   // IsCSDataAdded


        //-------------------------------------------------------------------
        // Cyber security methods
        //--------------------------------------------------------------------

        //--------------------------------------------------------------------
        /// <summary>
        /// Assigns cybersec defaults to every table that is still empty.
        /// </summary>
        /// <returns></returns>
        //--------------------------------------------------------------------
        public int checkCyberSecAssignments()
        {
            // iRetVal is never changed, so the method always returns 0.
            int iRetVal = 0;

            // Each of the four tables is checked on its own; only a missing or empty table is
            // refilled, so entries already present in the others are kept.
            if ((m_CSMPObjectTab == null) || (getNumberOfCSMPObjects() == 0))
            {
                // The return code of assignDefaultCyberSecSettings (-1 or -2 on failure) is not
                // passed on.
                assignDefaultCyberSecSettings();
            }

            if ((m_CSOperObjectsTab == null) || (getNumberOfCSOperObjects() == 0))
            {
                assignDefaultCSOperObjects();

            }

            if ((m_CSObjectsTab == null) || (getNumberOfCSObjects() == 0))
            {
                assignDefaultCSObjects();
            }

            if ((m_CSActionsTab == null) || (getNumberOfCSActions() == 0))
            {
                assignDefaultCSActions();
            }

            // The flag is set if any table holds entries after the fills, even if some fills
            // failed.
            if ((getNumberOfCSMPObjects() != 0) ||
                (getNumberOfCSOperObjects() != 0) ||
                (getNumberOfCSObjects() != 0) ||
                (getNumberOfCSActions() != 0))
            {
                CSDataAdded();
            }

            return iRetVal;
        }   // checkCyberSecAssignments


        public int reassignDefaultCyberSecSettings()
        {
            // The old table is dropped first, so if the new assignment fails with -1 or -2
            // m_CSMPObjectTab stays null.
            this.destroyMPAccessObjectTab();
            return this.assignDefaultCyberSecSettings();
        }



        private int assignDefaultCyberSecSettings()
        {
            int iRetVal = 0;
            // Without measuring-point descriptions there is nothing to classify; -1 is returned
            // and the current table is left as it is.
            if (m_MPDescrTab == null)
            {
                return -1;
            }

            // The function-group dictionary is rebuilt on every call; its return value counts
            // rejected category entries.
            iRetVal = createFctGrpCategoriesTab();

            // A single rejected category entry aborts with -2 before the existing table is
            // touched.
            if (iRetVal > 0)
            {
                return -2;
            }

            if (m_CSMPObjectTab != null)
            {
                destroyMPAccessObjectTab();
            }

            string strRec;

            // One access record is created per measuring-point description, so indexes in
            // m_CSMPObjectTab match record numbers.
            m_CSMPObjectTab = new CRecMPAccessObject[m_iAnzMPDescr];
            m_iAnzCSMPObjects = m_iAnzMPDescr;

            // Control commands
            var manTripCmds = new SortedSet<int>() { 35, 37, 40, 49, 59, 69, 79, 80 };

            var protCategories = new SortedSet<string>();
            protCategories.Add(cstrComm1);
            protCategories.Add(cstrComm2);
            protCategories.Add(cstrCyberSec);
            protCategories.Add(cstrIEC);
            protCategories.Add(cstrIrigb);

            var ByPass = new SortedSet<string>();
            ByPass.Add("");

            string PatternManTripCmd = strPatternManTripCmd;
            string PatternTest = strPatternTest;
            // Case-sensitive pattern: "Reset" followed later in the text by "EXT", for example
            // "Reset counter EXT".
            string PatternResetExtension = "Reset.*EXT";
            string PatternRstExtension = "Rst.*EXT";
            string PatternTrigger = strPatternTrigger;
            // Every description is classified; no record keeps a value from an earlier table.
            for (int i = 0; i < m_iAnzMPDescr; i++)
            {
                // The record carries its index and VOB coordinates, which
                // setDefaultCSObjectForExecuteMP later reads.
                CRecMPAccessObject MPAccessObject = new CRecMPAccessObject(i, getVobX(i), getVobY(i));
               
                // The function-group text is read in language 0 and trailing blanks are removed so
                // it can match the dictionary keys.
                strRec = getFktGrpText(i, 0);
                strRec = strRec.TrimEnd();
                // SectionData is "kapNr;text" for the menu holding the record, or empty if no menu
                // range covers it.
                string SectionData = getSectionNrOfMP(i);
                CFctGrp FctGrp;
                string RecData = getDescrText(i, 0);
                // A function group not in the dictionary skips all tests and gets eeCSO_Default at
                // the else branch.
                if (m_dctFctGroups.TryGetValue(strRec, out FctGrp))
                {

                    // The branches are tried in order and the first match wins: services and
                    // hidden records come first, so a hidden record is never classified as a trip
                    // command.
                    if ( isMPServiceInfo(i) || isMPHidden(i))
                    {
                        setDefaultCSObjectForServices(i, strRec, SectionData, ref FctGrp, ref MPAccessObject);
                    }
                    else if (strRec == cstrCyberSec)
                    {
                        MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemLogin;
                    }
                    else if (manTripCmds.Contains(getSonderNr(i)) && (strRec != cstrCyberSec))
                    {
                        setDefaultCSObjectForExecuteMP(i, strRec, SectionData, ref FctGrp, ref MPAccessObject);
                    }
                    else if (!strRec.StartsWith(cstrLogic) &&  Regex.IsMatch(RecData, PatternResetExtension) )
                    {
                        MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
                    }
                    else if (!strRec.StartsWith(cstrLogic) && Regex.IsMatch(RecData, PatternRstExtension))
                    {
                        MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
                    }
                    else if (Regex.IsMatch(RecData, PatternManTripCmd, RegexOptions.IgnoreCase) ) 
                    {
                        MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionCmd;
                    }
                    else if (SectionData.StartsWith("0101"))
                    {
                        setDefaultCSObjectForDeviceIDParam(i, strRec, SectionData, ref FctGrp, ref MPAccessObject);
                    }
                    else if (SectionData.StartsWith("0102"))
                    {
                        setDefaultCSObjectForConfigParam(i, strRec, SectionData, ref FctGrp, ref MPAccessObject);
                    }
                    else if (strRec.StartsWith(cstrASC))
                    {
                        MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemCmd;
                    }
                    else if (Regex.IsMatch(RecData, PatternTest, RegexOptions.IgnoreCase) && (getSonderNr(i) == 80 ))
                    {
                        MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionCmd;
                    }
                    else if ( ( strRec.StartsWith(cstrLogic) || strRec.StartsWith(cstrFtRc) || strRec.StartsWith(cstrFtDa) ) && RecData.StartsWith(PatternTrigger))
                    {
                        MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionCmd;
                    }
                    else if (SectionData.StartsWith("0103"))
                    {
                        setDefaultCSObjectForFunctionParam(i, strRec, SectionData, FctGrp, ref MPAccessObject);
                    }
                    else if (SectionData.StartsWith("02"))
                    {
                        setDefaultCSObjectForOperParam(i, strRec, SectionData, ref FctGrp, ref MPAccessObject);
                    }
                    else if (SectionData.StartsWith("03"))
                    {
                        setDefaultCSObjectForEventParam(i, strRec, SectionData, ref FctGrp, ref MPAccessObject);
                    }
                    else  // anything else
                    {
                        // These three checks are independent and the later one overrides: a group
                        // in both the Control and System categories ends as eeCSO_SystemConfig; a
                        // group in none keeps the value it had after construction.
                        if (FctGrp.isInCategory(cstrControl))
                        {
                            MPAccessObject.AccessObject = TenAccessObject.eeCSO_ControlConfig;
                        }

                        if (FctGrp.isInCategory(cstrProtection))
                        {
                            MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionConfig;
                        }

                        if (FctGrp.isInCategory(cstrSystem))
                        {
                            MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
                        }
                    }
                }
                else // no valid Fct-Grp
                {
                    MPAccessObject.AccessObject = TenAccessObject.eeCSO_Default;
                }

                // The record is stored at the description's own index.
                m_CSMPObjectTab[i] = MPAccessObject;

            }

            // iRetVal is always 0 here because the failure cases returned earlier.
            if (iRetVal == 0)
            {
                CSDataAdded();
            }
            return iRetVal;
        }   // assignDefaultCyberSecSettings

        //--------------------------------------------------------------------
        private void destroyMPAccessObjectTab()
        {
            // Entries are set to null before the array is dropped; the matching count field is
            // left as it is, and the assign methods set it again.
            if (m_CSMPObjectTab == null)
            {
                return;
            }

            if (m_CSMPObjectTab.Length == 0)
            {
                m_CSMPObjectTab = null;
                return;
            }

            for (int i = 0; i < m_CSMPObjectTab.Length; i++)
            {
                m_CSMPObjectTab[i] = null;
            }

            m_CSMPObjectTab = null;
        }

        //--------------------------------------------------------------------
        private void destroyCSOperObjects()
        {
            // Same clearing steps as destroyMPAccessObjectTab, for the operation-object table.
            if (m_CSOperObjectsTab == null)
            {
                return;
            }

            if (m_CSOperObjectsTab.Length == 0)
            {
                m_CSOperObjectsTab = null;
                return;
            }

            for (int i = 0; i < m_CSOperObjectsTab.Length; i++)
            {
                m_CSOperObjectsTab[i] = null;
            }

            m_CSOperObjectsTab = null;
        }

        //--------------------------------------------------------------------
        private void destroyCSObjects()
        {
            // Same clearing steps, for the cyber-security object table.
            if (m_CSObjectsTab == null)
            {
                return;
            }

            if (m_CSObjectsTab.Length == 0)
            {
                m_CSObjectsTab = null;
                return;
            }

            for (int i = 0; i < m_CSObjectsTab.Length; i++)
            {
                m_CSObjectsTab[i] = null;
            }

            m_CSObjectsTab = null;
        }


        //--------------------------------------------------------------------
        private void destroyCSActions()
        {
            // Same clearing steps, for the action table.
            if (m_CSActionsTab == null)
            {
                return;
            }

            if (m_CSActionsTab.Length == 0)
            {
                m_CSActionsTab = null;
                return;
            }

            for (int i = 0; i < m_CSActionsTab.Length; i++)
            {
                m_CSActionsTab[i] = null;
            }

            m_CSActionsTab = null;
        }

        //--------------------------------------------------------------------
        private void setDefaultCSObjectForServices(int iMPIdx, string strFctGrp, string strSectionData, ref CFctGrp FctGrp, ref CRecMPAccessObject MPAccessObject)
        {

            // Cyber-security groups are tested first, so their service or hidden records still
            // become system logins.
            if (strFctGrp == cstrCyberSec)
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemLogin;
            }
            else if ((getSondNr(iMPIdx) == 23) || (getSondNr(iMPIdx) == 24))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
            }
            else if (isMPServiceInfo(iMPIdx))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_Default;
            }
            else if (isMPHidden(iMPIdx))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_NotAssigned;
            }
        }   // setDefaultCSObjectForServices

        //--------------------------------------------------------------------
        private void setDefaultCSObjectForExecuteMP(int iMPIdx, string strFctGrp, string strSectionData, ref CFctGrp FctGrp, ref CRecMPAccessObject MPAccessObject)
        {
            // The coordinates are joined as text: VOBx 21 and VOBy 10 give "21.10".
            string vobx_voby = MPAccessObject.VOBx.ToString() + "." + MPAccessObject.VOBy.ToString();
            if (vobx_voby == "21.10")
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
            }
            else if (strFctGrp == cstrLogic)
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
            }
            else
            {
                // Every other special-number command becomes a protection command.
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionCmd;
            }
        }   // setDefaultCSObjectForExecuteMP

        //--------------------------------------------------------------------
        private void setDefaultCSObjectForDeviceIDParam(int iMPIdx, string strFctGrp, string strSectionData, ref CFctGrp FctGrp, ref CRecMPAccessObject MPAccessObject)
        {
            // Every record in this section becomes system configuration; the other parameters are
            // not read.
            MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
            return;
        }   // setDefaultCSObjectForDeviceIDParam

        //--------------------------------------------------------------------
        private void setDefaultCSObjectForConfigParam(int iMPIdx, string strFctGrp, string strSectionData, ref CFctGrp FctGrp, ref CRecMPAccessObject MPAccessObject)
        {
            // Comm1, comm2, PC, iec870-5-103 grp, irigb: system config
            // comm3 (protection communication): protection config
            // Cyber S: System login
            // ASC: Sys Cmd
            // others: by category, else System Config

            string s = getDescrText(iMPIdx, 0);

            // Only in debug mode, the description of a function group whose id contains "ADAPT" is
            // replaced on the FctGrp passed in.
            if (debug)
            {
                if (FctGrp.strID.Contains("ADAPT"))
                {
                    FctGrp.strDescription = "Adatptive protection";
                }
            }

            // These groups are matched by exact name, while ASC below is matched by prefix.
            if ((strFctGrp == cstrComm1) || (strFctGrp == cstrComm2) || (strFctGrp == cstrPC) ||
                (strFctGrp == cstrIEC) || (strFctGrp == cstrIrigb))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
            }
            else if (strFctGrp == cstrComm3)
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionConfig;
            }
            else if (strFctGrp == cstrCyberSec)
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemLogin;
            }
            else if (strFctGrp.StartsWith(cstrASC))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemCmd;
            }
            else if (Regex.IsMatch(s, "time?.sync", RegexOptions.IgnoreCase))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
            }
            else
            {
                // Category order is System, Control, Protection; a group in none of them still
                // gets system configuration.
                if (FctGrp.isInCategory(cstrSystem))
                {
                    MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
                }
                else if (FctGrp.isInCategory(cstrControl))
                {
                    MPAccessObject.AccessObject = TenAccessObject.eeCSO_ControlConfig;
                }
                else if (FctGrp.isInCategory(cstrProtection))
                {
                    MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionConfig;
                }
                else
                {
                    MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
                }
            }
            return;
        }   // setDefaultCSObjectForConfigParam


        //--------------------------------------------------------------------
        private void setDefaultCSObjectForFunctionParam(int iMPIdx, string strFctGrp, string strSectionData, CFctGrp FctGrp, ref CRecMPAccessObject MPAccessObject)
        {
            // Same debug-only renaming as in setDefaultCSObjectForConfigParam; here FctGrp is not
            // passed by ref.
            if (debug)
            {
                if (FctGrp.strID.Contains("ADAPT"))
                {
                    FctGrp.strDescription = "Adatptive protection";
                }
            } 
            string s = getDescrText(iMPIdx, 0);


            if (strFctGrp == cstrCyberSec)
            {
                // Cyber security functions = user id(FA MP 56253, 56253/56302/56351/56400) only 
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemLogin;
            }
            else if (strSectionData.StartsWith("010312"))
            {
                if (FctGrp.isInCategory(cstrControl))
                {
                    MPAccessObject.AccessObject = TenAccessObject.eeCSO_ControlParam;
                }
            }
            else if (Regex.IsMatch(s,strPatternGenEnable) && (FctGrp.isCategory(cstrSystem)))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemCmd;
            }
            else if (Regex.IsMatch(s, strPatternGenEnable) && (FctGrp.isCategory(cstrProtection)))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionCmd;
            }
            else if (strFctGrp.StartsWith(cstrMain))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
            }
            else if (strFctGrp.StartsWith(cstrComm1))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
            }
            else if (strFctGrp.StartsWith(cstrComm2))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
            }
            else  // all other parameters
            {
                // Protection is tested before Control here, unlike
                // setDefaultCSObjectForConfigParam, and a group in no category becomes a
                // protection parameter.
                if (FctGrp.isInCategory(cstrSystem))
                {
                    MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
                }
                else if (FctGrp.isInCategory(cstrProtection))
                {
                    MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionParam;
                }
                else if (FctGrp.isInCategory(cstrControl))
                {
                    MPAccessObject.AccessObject = TenAccessObject.eeCSO_ControlParam;
                }
                else
                {
                    MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionParam;
                }
            }
            return;
        }   // setDefaultCSObjectForFunctionParam

        //--------------------------------------------------------------------
        private void setDefaultCSObjectForOperParam(int iMPIdx, string strFctGrp, string strSectionData, ref CFctGrp FctGrp, ref CRecMPAccessObject MPAccessObject)
        {
            // The description is read in language 0 and the MPA address as text, for the pattern
            // and address tests below.
            string RecData = getDescrText(iMPIdx, 0);
            string MPAdr = getMPAText(iMPIdx);

            int sondernr = getSonderNr(iMPIdx);
            // Does not return, so the checks below still run and set the final value.
            if (strSectionData.StartsWith("0202"))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
            }


            // The address "021.010" gets eeCSO_Default ahead of every other rule in this method.
            if (MPAdr.Equals("021.010"))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_Default;
                return;
            }

            // Both cold-start special numbers become protection commands.
            if ((sondernr == SOND_Hard_Kaltstart) || (sondernr == SOND_Kaltstart))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionCmd;
                return;
            }

            // Records of DP type 8 become protection commands, as in
            // setDefaultCSObjectForEventParam.
            if (getDPTyp(iMPIdx) == 8)
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionCmd;
                return;
            }

            // The LED-reset test runs before the general reset pattern, so a record matching both
            // ends as system configuration.
            if (  (Regex.IsMatch(RecData, strPatternLEDReset)) || (MPAdr == MPLedReset.ToString()))
            {       
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
                return;
            }

            // Any other record matching the reset pattern becomes a protection command.
            if ( Regex.IsMatch(RecData,strPatternReset))  
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionCmd;
                return;
            }

            // MtRc groups are matched by isCategory and become protection commands.
            if (FctGrp.isCategory(cstrMtRc))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionCmd;
                return;
            }

            // Section 020200 is system configuration; section 020101 is split below by record
            // kind.
            if (strSectionData.StartsWith("020200"))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
                return;
            }
            else if (strSectionData.StartsWith("020101"))
            {
                string adr = getMPAText(iMPIdx);
                bool bIsDate = isMPDate(iMPIdx);
                bool bIsTime = isMPTime(iMPIdx);
                // Date and time records and the address "003.095" become system commands;
                // otherwise writable records are commands and read-only ones metering.
                if (bIsDate || bIsTime || adr == "003.095")
                {
                    MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemCmd;
                    return;
                }
                if (!isMPReadOnly(iMPIdx))
                {
                    MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionCmd;
                    return;
                }
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionMetering;
                return;
            }

            // Device select / open / close keys and local/remote key -> control command
            if (Regex.IsMatch(RecData, strPatternDevSelectKey) || Regex.IsMatch(RecData, strPatternDevOPENkey) || Regex.IsMatch(RecData, strPatternDevCLOSEkey) || Regex.IsMatch(RecData, strPatternLclRmtKey))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_ControlCmd;
                return;
            }

            // Main and Device groups, matched by prefix, become system configuration.
            if (strFctGrp.StartsWith(cstrMain))  // group stNxXX_MAIN 
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
                return;
            }

            if (strFctGrp.StartsWith(cstrDevice))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
                return;
            }

            // The categories are checked in the order System, Control, Protection.
            if (FctGrp.isInCategory(cstrSystem))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
                return;
            }

            if (FctGrp.isInCategory(cstrControl))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_ControlConfig;
                return;
            }

            if (FctGrp.isInCategory(cstrProtection))
            {
                // Read-only protection values become metering; writable ones become system
                // configuration.
                if (isMPReadOnly(iMPIdx))
                {
                    MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionMetering;
                    return;
                }
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
                return;
            }

            // here anything that is LEFT and falls in other module sections (Control device etc.)
            if (isMPReadOnly(iMPIdx))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionMetering;
                return;
            }

            MPAccessObject.AccessObject = TenAccessObject.eeCSO_SystemConfig;
        }   // setDefaultCSObjectForOperParam

        //--------------------------------------------------------------------
        private void setDefaultCSObjectForEventParam(int iMPIdx, string strFctGrp, string strSectionData, ref CFctGrp FctGrp, ref CRecMPAccessObject MPAccessObject)
        {
            // All resetable events/counters
            if (((ResetExtensionNrs.Contains(getSonderNr(iMPIdx)) && (strFctGrp != cstrCyberSec))||  (getDPTyp(iMPIdx) == 8)))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionCmd;
                return;
            }
            // Any writable event record is also a protection command, so only read-only records
            // reach metering.
            if (!isMPReadOnly(iMPIdx))
            {
                MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionCmd;
                return;
            }
            MPAccessObject.AccessObject = TenAccessObject.eeCSO_ProtectionMetering;
            return;
        }   // setDefaultCSObjectForEventParam

        //--------------------------------------------------------------------
        public int createFctGrpCategoriesTab()
        {
            // The dictionary is created on first use and cleared on every call, so entries removed
            // from the list do not linger.
            if (m_dctFctGroups == null)
            {
                m_dctFctGroups = new SortedDictionary<string, CFctGrp>();
            }

            m_dctFctGroups.Clear();

            int iRetVal = 0;

            // saListFctGrpCategories is the only source; an empty list leaves the dictionary empty
            // and returns 0.
            int iRecCount = saListFctGrpCategories.Length;

            for (int iRecIdx = 0; iRecIdx < iRecCount; iRecIdx++)
            {
                // Each entry is split on ';'; the first field is the dictionary key and the first
                // three fields go to the CFctGrp constructor.
                string[] sBuf = saListFctGrpCategories[iRecIdx].Split(new char[] { ';' });

                // Entries with fewer than three fields are counted and skipped, so "A;B" adds 1 to
                // the result; fields past the third are ignored.
                if (sBuf.Length < 3)
                {
                    iRetVal++;
                    continue;
                }

                // A duplicate key makes SortedDictionary.Add throw, and a failing constructor
                // throws too; both are counted instead of stopping the loop.
                try
                {
                    CFctGrp RecFctGrp = new CFctGrp(sBuf[0], sBuf[1], sBuf[2]);
                    m_dctFctGroups.Add(sBuf[0], RecFctGrp);
                }
                catch (Exception)
                {
                    iRetVal++;
                }
            } // for iRecIdx

            // 0 means every entry was loaded; assignDefaultCyberSecSettings treats any other value
            // as failure.
            return iRetVal;
        }   // createFctGrpCategoriesTab

        //--------------------------------------------------------------------
        public void reassignDefaultCSOperObjects()
        {
            // Unlike checkCyberSecAssignments, this replaces the table even when it already has
            // entries.
            destroyCSOperObjects();
            assignDefaultCSOperObjects();
        }   // reassignDefaultCSOperObjects

        //--------------------------------------------------------------------
        private void assignDefaultCSOperObjects()
        {
            // The count comes from the predefined holder, whose array must have at least that many
            // entries.
            m_iAnzCSOperObjects = m_CSOperObjectsPreDef.getNumberOfPreDefCSOperObjects();

            m_CSOperObjectsTab = new CRecCSOperObject[m_iAnzCSOperObjects];
            // Each entry is a new record filled field by field, so assigning a field here does not
            // change the predefined entry.
            for (int i = 0; i < m_iAnzCSOperObjects; i++)
            {
                m_CSOperObjectsTab[i] = new CRecCSOperObject();
                m_CSOperObjectsTab[i].FctName = m_CSOperObjectsPreDef.m_CSOperObjectsTabPreDef[i].FctName;
                m_CSOperObjectsTab[i].ASDU = m_CSOperObjectsPreDef.m_CSOperObjectsTabPreDef[i].ASDU;
                m_CSOperObjectsTab[i].TlgrByte2 = m_CSOperObjectsPreDef.m_CSOperObjectsTabPreDef[i].TlgrByte2;
                m_CSOperObjectsTab[i].FUN = m_CSOperObjectsPreDef.m_CSOperObjectsTabPreDef[i].FUN;
                m_CSOperObjectsTab[i].INF = m_CSOperObjectsPreDef.m_CSOperObjectsTabPreDef[i].INF;
                m_CSOperObjectsTab[i].ApplActnName = m_CSOperObjectsPreDef.m_CSOperObjectsTabPreDef[i].ApplActnName;
                m_CSOperObjectsTab[i].CSObject = m_CSOperObjectsPreDef.m_CSOperObjectsTabPreDef[i].CSObject;
            }

            // The flag is set even when the predefined count is 0.
            CSDataAdded();

        }   // assignDefaultCSOperObjects

        //--------------------------------------------------------------------
        public void reassignDefaultCSObjects()
        {
            // Drops the current object table and rebuilds it from the predefined objects.
            destroyCSObjects();
            assignDefaultCSObjects();
        }   // reassignDefaultCSObjects

        //--------------------------------------------------------------------
        private void assignDefaultCSObjects()
        {
            // The count comes from getNumberOfPreDefCSObjects, and m_CSObjectsTabPreDef must hold
            // at least that many entries.
            m_iAnzCSObjects = getNumberOfPreDefCSObjects();

            m_CSObjectsTab = new CRecCSObject[m_iAnzCSObjects];

            int i = 0;
            for (i = 0; i < m_iAnzCSObjects; i++)
            {
                // Only ObjectName and ObjID are copied into each new record.
                m_CSObjectsTab[i] = new CRecCSObject();
                m_CSObjectsTab[i].ObjectName = m_CSObjectsTabPreDef[i].ObjectName;
                m_CSObjectsTab[i].ObjID = m_CSObjectsTabPreDef[i].ObjID;
            }

            CSDataAdded();

        }   // assignDefaultCSObjects

        //--------------------------------------------------------------------
        public void reassignDefaultCSActions()
        {
            // Drops the current action table and rebuilds it from the predefined actions.
            destroyCSActions();
            assignDefaultCSActions();
        }   // reassignDefaultCSActions

        //--------------------------------------------------------------------
        private void assignDefaultCSActions()
        {
            // The count comes from the predefined action holder, whose array must have at least
            // that many entries.
            m_iAnzCSActions = m_CSActionsPreDef.getNumberOfPreDefCSActions();

            m_CSActionsTab = new CRecCSAction[m_iAnzCSActions];

            for (int i = 0; i < m_iAnzCSActions; i++)
            {
                // Name, ASDU, id and action value are copied into each new record.
                m_CSActionsTab[i] = new CRecCSAction();
                m_CSActionsTab[i].ActionName = m_CSActionsPreDef.m_CSActionsTabPreDef[i].ActionName;
                m_CSActionsTab[i].ASDU = m_CSActionsPreDef.m_CSActionsTabPreDef[i].ASDU;
                m_CSActionsTab[i].ActionID = m_CSActionsPreDef.m_CSActionsTabPreDef[i].ActionID;
                m_CSActionsTab[i].CSAction = m_CSActionsPreDef.m_CSActionsTabPreDef[i].CSAction;
            }

            CSDataAdded();

        }   // assignDefaultCSActions	

        #endregion

        //--------------------------------------------------------------------
        // methods
        //--------------------------------------------------------------------

        //--------------------------------------------------------------------
        public void initFunInfUsed()
        {
            // The list must already exist; this method fills it but does not create it.
            if (FunInfUsed == null)
            {
                throw new InvalidOperationException();
            }
            // Appends 256 entries, one per FUN value 0 to 255; nothing clears the list first, so a
            // second call leaves 512 entries.
            for (int i = 0; i < 256; i++)
            {
                FunInfUsed.Add(barInf);
            }
        }   // initFunInfUsed

        //--------------------------------------------------------------------
        public bool IsUsed(int _iFun, int _iInf)
        {
            // Fewer than 256 entries means initFunInfUsed has not run, so the bit list is not
            // ready.
            if (FunInfUsed.Count < 256)
            {
                throw new InvalidOperationException();
            }
            // _iFun indexes the list and _iInf the bit array; an index outside either throws
            // ArgumentOutOfRangeException.
            return FunInfUsed[_iFun][_iInf];
        }

        //--------------------------------------------------------------------
        public void Set(int _iFun, int _iInf)
        {
            if (FunInfUsed.Count < 256)
            {
                throw new InvalidOperationException();
            }
            // Marks the pair as used; AddFunInf calls this after adding the table entry.
            FunInfUsed[_iFun][_iInf] = true;
        }

        //--------------------------------------------------------------------
        public void Reset(int _iFun, int _iInf)
        {
            if (FunInfUsed.Count < 256)
            {
                throw new InvalidOperationException();
            }
            // Clears the pair's bit; removeFunInf calls this after removing the table entry.
            FunInfUsed[_iFun][_iInf] = false;
        }   // Reset

        //--------------------------------------------------------------------
        public BitArray getInfList(int _iFun)
        {
            if (FunInfUsed.Count < 256)
            {
                throw new InvalidOperationException();
            }
            // Returns the stored BitArray itself, so changes the caller makes to it are seen by
            // IsUsed.
            return FunInfUsed[_iFun];
        }   // getInfList

        //--------------------------------------------------------------------
        public bool AddFunInf(int _x, int _y, int _iFun, int _iInf)
        {
            bool success = false;

            // The key fields are assigned one by one before the key is used.
            dataModel.TFunInfKey k;
            k.iFun = _iFun;
            k.iInf = _iInf;

            dataModel.TMPA v;
            v.x = _x;
            v.y = _y;

            try
            {
                // Add runs before Set; an exception from either gives false, and if Set throws the
                // pair stays in FunInfTable with its bit not set.
                FunInfTable.Add(k, v);
                success = true;
                Set(_iFun, _iInf);
            }
            catch
            {
                success = false;
            }

            return success;
        }

        //--------------------------------------------------------------------
        public bool getMP(int _iFun, int _iInf, out TMPA _Mp)
        {
            TFunInfKey k;
            k.iFun = _iFun;
            k.iInf = _iInf;
            // The out parameter is set first; TryGetValue then overwrites it.
            _Mp.x = 0;
            _Mp.y = 0;
            // Returns false when the pair is unknown, with _Mp left at its default value.
            return FunInfTable.TryGetValue(k, out _Mp);
        }

        //--------------------------------------------------------------------
        public bool removeFunInf(int _iFun, int _iInf)
        {
            bool ok = true;

            TFunInfKey k;
            k.iFun = _iFun;
            k.iInf = _iInf;

            try
            {
                // Whatever Remove returns is not used; only an exception turns the result to
                // false.
                FunInfTable.Remove(k);
                // Reset runs after Remove, so if it throws the table entry is already gone while
                // the method returns false.
                Reset(_iFun, _iInf);
                ok = true;
            }
            catch
            {
                ok = false;
            }

            return ok;
        }   // removeFunInf

        //--------------------------------------------------------------------
        public void clearFunInfTable()
        {
            // Only the table is cleared; bits set in FunInfUsed stay set, so IsUsed still reports
            // cleared pairs as used.
            FunInfTable.Clear();
        }   // clearFunInfTable

    } // dataModel

} // namespace CsDMod
