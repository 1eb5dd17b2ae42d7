/*
 * Loads a binary data-model file into the in-memory tables of this class and exposes what was
 * read. readDMod checks the file name and checksum, then reads three header strings and splits
 * them into version, device type, revision, country and text-version fields. It then reads one
 * table header at a time and sends each known table ID to its own array, which is filled record by
 * record through an assign routine. Every table header, known or not, is recorded in
 * m_LDModFileContent, and the getTabID-style accessors answer from that list. After the file is
 * closed, readDMod checks that the required tables are present and builds the derived parameter,
 * logic and text tables. Logging goes to an optional file, which enableLogFile must set up before
 * readDMod for its lines to be written.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

namespace CsDMod
{
    public partial class dataModel : dataModelInterface
    {
        #region public function implementation

        /// <summary>
        /// Returns a CT status code and throws DModGenerationException only when a record of table
        /// 10 cannot be read. A name or checksum failure returns before any model state is cleared,
        /// so a model loaded earlier and its loaded flag stay as they were. Any failure after the
        /// file is opened leaves m_bIsDataModelLoaded false.
        /// </summary>
        public int readDMod(string strDModFName, int iSprache)
        {
            // Initial capacity of the shared record buffer. The buffer is enlarged when a table
            // declares a longer record.
            const int BUFFER_SIZE = 512;
            // After the checksum check this holds the file size in bytes. It bounds each table's
            // declared size and ends the table loop.
            Int64 i;
            string s;
            string x;
            string y;
            int iResult = CT.CSDMOD_INT_OK;
            CBinFile BF = new CBinFile();
            // These receive header fields that readDMod does not keep. user1 and user2 are reused
            // as scratch by both split calls.
            String user1 = "", user2 = "", user3 = "", user4 = "", user5 = "";
            String sCountryCode = "", sLanguageCode = "", sTextVersDMod = "";
            m_szDModGenerationTime = "";
            m_szDModGenerationDate = "";

            int wVersion;
            int wTableID, wRecordLen, wRecordAnz, wRest, wRead, wISize;

            m_iSprache = iSprache;

            // get the file specification of the DModFile:
            FileInfo Fi = new FileInfo(strDModFName);
            // FullName resolves a relative argument, so DirectoryName below is an absolute
            // directory.
            FileInfo myFi = new FileInfo(Fi.FullName);
            m_strDModSpec = myFi.DirectoryName;
            m_strDModFName = myFi.Name;
            // The separator is added only when missing. For example, a root directory "C:\"
            // already ends with one and gets no second backslash.
            if (!m_strDModSpec.EndsWith("\\"))
            {
                m_strDModSpec += "\\";
            }
            m_strDModSpec += m_strDModFName;

            // force lower case in file specification to avoid any case insensitivity problems (Mantis #4136):
            m_strDModSpec = m_strDModSpec.ToLower();
            // Both the full path and the bare name are lowercased, so parseDModFileName and all
            // later comparisons see only lowercase text.
            m_strDModFName = m_strDModFName.ToLower();

            // The load is refused only when the name does not parse and free names are not allowed
            // through AllowFreeDModName.
            if (!parseDModFileName(m_strDModFName) && !m_bAllowFreeDModName)
            {
                return CT.CSDMOD_ERR_NAME;
            }

            BF.setFileName(m_strDModSpec);
            // The whole file is checksum-checked before it is opened for reading. Any non-OK code
            // from the check is returned unchanged.
            iResult = BF.IsChecksumValid();
            if (iResult != CT.CSDMOD_INT_OK)
            {
                return iResult;
            }

            // The size is taken before the file is opened and is stored in m_DModFileSize once the
            // open succeeds.
            i = BF.getFileSize();
            if (BF.openFileRead() != CT.CSDMOD_INT_OK)
            {
                return CT.CSDMOD_ERR_FILE;
            }

            // This is cleared as soon as the file is open. It is set again only at the very end,
            // after a fully successful load.
            m_strDModFNameAccordingHeader = ""; // anyway erase after (re)reading a particular DModFile
            m_bIsDataModelLoaded = false;
            m_DModFileSize = i;
            // Old tables are destroyed here. Counts and array references are reset by
            // initializeDataItems below, once the revision is known to be supported.
            destroyAllTables();
            if (m_LDModFileContent == null)
            {
                m_LDModFileContent = new List<TDModFileTables>();
            }
            m_LDModFileContent.Clear(); // erase the list of table headers of the previously read dmod-file

            FileHeader.clear(); // erase the file header
            // The three Pascal strings come in a fixed order at the start of the file: user
            // comment, device info, then file info. The table headers follow them.
            BF.readPascalString(out s);
            BF.readPascalString(out x);
            BF.readPascalString(out y);
            FileHeader.setUserComment(s);
            FileHeader.setDeviceInfo(x);
            FileHeader.setFileInfo(y);

            // From the device string this keeps the version, generation time and date, device type
            // and manufacturer.
            BF.splitDeviceComment(x, ref m_szDModVersion, ref user1, ref user2, ref user3,
                    ref m_szDModGenerationTime, ref m_szDModGenerationDate,
                    ref m_szGeraeteTyp, ref user4, ref m_szHersteller, ref user5);
            // From the file string this keeps the revision, file date, country code and text
            // version. The language code is read but not used further here.
            BF.splitFileComment(y, ref m_szDModRev, ref user1, ref m_szDModFileDate,
                    ref user2, ref sCountryCode, ref sLanguageCode, ref sTextVersDMod);
            CountryCodeDMod = sCountryCode;
            m_TextVersDMod = sTextVersDMod;

            // The language is taken from the country code, not from the separate language code
            // field.
            int ilanguage = getLanguageCode(sCountryCode);
            String strDModFNameHeader = "";
            // Builds the standard file name the header describes. setDModNameLanguage may then
            // adjust it for the language, and the result is stored only after a successful load.
            makeHeaderInfoToDModName(m_szDModVersion, m_szGeraeteTyp, m_szDModRev, out strDModFNameHeader);

            iResult = setDModNameLanguage(ilanguage, ref strDModFNameHeader);
            // A product range of 4 later skips the change-enable index lookup.
            m_iProductRange = getProductRange(m_szGeraeteTyp);
            // wRest tracks the current buffer capacity, so the buffer is reallocated only when a
            // longer record appears.
            wRest = BUFFER_SIZE;
            byte[] Buffer = new byte[wRest];
            if (Buffer == null)
            {
                return CT.CSDMOD_ERR_GENERAL;
            }
            int status = CT.CSDMOD_INT_OK;

            // A negative table-ID size means the revision is not supported. The load stops before
            // any table is read, but the old tables are already destroyed.
            if (getTabIDsize(m_szDModRev) < 0)
            {
                return CT.CSDMOD_ERR_REVISION;
            }

            // Counts become zero and arrays null. A table missing from the file therefore stays
            // null, which the required-table check after the loop detects.
            initializeDataItems();

            // log file header info:

            write2Log("Loading DataModel file: " + strDModFName);


            // Each pass reads one table header and then all records of that table. The loop goes
            // on while at least four unread bytes remain and no error has been set, so the last
            // four bytes are never read as a table header.
            do
            {
                // The header layout depends on the revision, which is why m_szDModRev is passed
                // in.
                BF.readTableHeader(m_szDModRev, out wTableID, out wRecordAnz, out wRecordLen);
                // Rejects negative counts or lengths, and tables larger than the bytes left. For
                // example, with a file size of 10000 and position 7000, 100 records of 40 bytes
                // (4000) exceed the 3000 remaining. The Int64 cast keeps the product from
                // overflowing int.
                if (wRecordAnz < 0 || wRecordLen < 0 || (Int64)wRecordAnz * wRecordLen > i - BF.getFilePos())
                {
                    status = CT.CSDMOD_ERR_FILE;
                    break;
                }
                // One entry is made per table header. It is added to m_LDModFileContent after the
                // switch, even for unknown tables and tables that set an error.
                TDModFileTables LDModTab = new TDModFileTables();
                LDModTab.iTabID = wTableID;
                LDModTab.iNrOfRecords = wRecordAnz;
                LDModTab.iRecordLen = wRecordLen;
                LDModTab.bRegularTable = true;
                // Every known ID follows the same steps: log the header, store the count, allocate
                // the array, enlarge the buffer if needed, work out the read size, then read and
                // decode each record in turn.
                switch (wTableID)
                {
                    case 10: // measuring point descriptions
                        write2Log(String.Format("parameter descriptions;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzMPDescr = wRecordAnz;
                        m_MPDescrTab = new CMPDescr[m_iAnzMPDescr];
                        // The buffer grows to exactly the record length and is never shrunk, so
                        // wRest is the largest record length seen so far.
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_MPDescrTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            // This break leaves only the switch. The error status then ends the do
                            // loop after the table entry is added.
                            break;
                        }
                        wISize = getSizeOfMPDescr();
                        // Reads the smaller of the on-disk record length and the size the assign
                        // routine expects. For example, a 40-byte record with a 32-byte structure
                        // reads 32 bytes and skips the other 8, and a 24-byte record reads 24.
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        // The buffer is cleared once per table, not once per record. Each read
                        // overwrites the same first wRead bytes, so bytes past wRead keep their
                        // cleared value for every record.
                        initByteArray(ref Buffer);
                        for (int i1 = 0; i1 < m_iAnzMPDescr; i1++)
                        {
                            // Table 10 alone checks for a -1 read result, and it throws instead of
                            // setting status.
                            iResult = BF.readBytes(Buffer, wRead);
                            if (iResult == -1)
                            {
                                throw new DModGenerationException(P30DME_Resources.EXC_READDMODFAILED);
                            }
                            // setFilePos is given the number of bytes to skip, here the record
                            // tail past wRead. This keeps the next read aligned to the start of
                            // the next record.
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_MPDescrTab[i1] = new CMPDescr();
                            // The record decoded from the buffer is given back through the out
                            // argument and replaces the object created on the line above.
                            assignMPrecord(Buffer, out m_MPDescrTab[i1]);
                        }
                        break;
                    // Same read pattern as table 10, filling the selection text table that
                    // getAuswahlTabText later reads from.
                    case 20: // texts for enumeration types
                        write2Log(String.Format("TextRecords           ;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzAuswahlTab = wRecordAnz;
                        m_AuswahlTab = new CRecOfTextSelTab[m_iAnzAuswahlTab];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_AuswahlTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecOfTextSelTab();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int i2 = 0; i2 < m_iAnzAuswahlTab; i2++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_AuswahlTab[i2] = new CRecOfTextSelTab();
                            assignRecOfTextSelTab(Buffer, out m_AuswahlTab[i2]);
                        }
                        break;
                    // Same read pattern, filling the configuration table. This table must have
                    // records or the load fails after the loop.
                    case 30: // basic configuration
                        write2Log(String.Format("configuration data    ;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzKonfigTab = wRecordAnz;
                        m_KonfigTab = new CRecConfigMP[m_iAnzKonfigTab];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_KonfigTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecConfigMP();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int i3 = 0; i3 < m_iAnzKonfigTab; i3++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_KonfigTab[i3] = new CRecConfigMP();
                            assignRecOfConfigMPTab(Buffer, out m_KonfigTab[i3]);
                        }
                        break;
                    // Same read pattern, filling the menu tree table. The root entry is then
                    // rewritten before writeMenuTable is called.
                    case 40: // tree description table
                        write2Log(String.Format("tree description table;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzMenuTab = wRecordAnz;
                        m_MenuTab = new CMenuTab[m_iAnzMenuTab];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_MenuTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }

                        wISize = getSizeOfRecMenuTree();

                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int i4 = 0; i4 < m_iAnzMenuTab; i4++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_MenuTab[i4] = new CMenuTab();
                            assignRecOfMenuTab(Buffer, out m_MenuTab[i4]);
                        }

                        // set the root texts to their first 20 characters, repeated twice:
                        int il;
                        String str;
                        // Relies on both root texts being at least 20 characters long, otherwise
                        // Substring throws ArgumentOutOfRangeException. For example, a root text
                        // of 25 characters becomes its first 20 characters written twice, 40 in
                        // all.
                        if (m_iAnzMenuTab > 0)
                        {
                            il = m_MenuTab[0].textDE.Length;
                            str = m_MenuTab[0].textDE.Substring(0, 20);
                            m_MenuTab[0].textDE = str + str;

                            il = m_MenuTab[0].textDE.Length;
                            str = m_MenuTab[0].textEN.Substring(0, 20);
                            m_MenuTab[0].textEN = str + str;
                        }

                        // Called after the root texts are rewritten, so it sees the doubled texts.
                        writeMenuTable();
                        break;

                    // Same read pattern. The count goes to m_iAnzQuitTab, and the table is one of
                    // the six required ones.
                    case 80: // table with quittable list
                        write2Log(String.Format("MP Reset-table        ;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzQuitTab = wRecordAnz;
                        m_AckTab = new CRecAckMP[m_iAnzQuitTab];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_AckTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecAckMP();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int i5 = 0; i5 < m_iAnzQuitTab; i5++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_AckTab[i5] = new CRecAckMP();
                            assignRecOfAckMPTab(Buffer, out m_AckTab[i5]);
                        }
                        break;
                    // Same read pattern for the MMI text table, which is also required after the
                    // loop.
                    case 120: // table with MMI texts
                        write2Log(String.Format("MMI descriptions      ;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzMMITextTab = wRecordAnz;
                        m_MMITextTab = new CRecMMIText[m_iAnzMMITextTab];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_MMITextTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecMMIText();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int i6 = 0; i6 < m_iAnzMMITextTab; i6++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_MMITextTab[i6] = new CRecMMIText();
                            assignRecOfMMIText(Buffer, out m_MMITextTab[i6]);
                        }
                        break;

                    // The cases are not in numeric order, and the order of tables in the file does
                    // not matter. Each case is selected only by its ID.
                    case 90: // table with bit structured information
                        write2Log(String.Format("Table with bit struct.;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzBitListTab = wRecordAnz;
                        m_BitListTab = new CRecBitList[m_iAnzBitListTab];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_BitListTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecBitList();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int i7 = 0; i7 < m_iAnzBitListTab; i7++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_BitListTab[i7] = new CRecBitList();
                            assignRecOfBitList(Buffer, out m_BitListTab[i7]);
                        }
                        break;
                    // Same read pattern for the measurement list table. This table is optional.
                    case 100: // table with measurement parameters
                        write2Log(String.Format("Measurement parameters;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzMWListTab = wRecordAnz;
                        m_MWListTab = new CRecMeasList[m_iAnzMWListTab];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_MWListTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecMeasList();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int i8 = 0; i8 < m_iAnzMWListTab; i8++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_MWListTab[i8] = new CRecMeasList();
                            assignRecOfMeasList(Buffer, out m_MWListTab[i8]);
                        }
                        break;
                    // Same read pattern for the MP index table. This table is optional.
                    case 50: // table with MP indices
                        write2Log(String.Format("MP Index tabele       ;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzMPIdxTab = wRecordAnz;
                        m_MPIndexTab = new CRecMPIndex[m_iAnzMPIdxTab];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_MPIndexTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecMPIndex();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int i9 = 0; i9 < m_iAnzMPIdxTab; i9++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_MPIndexTab[i9] = new CRecMPIndex();
                            assignRecOfMPIndex(Buffer, out m_MPIndexTab[i9]);
                        }
                        break;
                    // Same read pattern for the LANNEREL general-inquiry table. This table is
                    // optional.
                    case 60: // table with general inquiry MPs
                        write2Log(String.Format("LANNEREL-GA-Parameters     ;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzLANNERELGaTab = wRecordAnz;
                        m_LANNERELGaTab = new CRecLANNERELGa[m_iAnzLANNERELGaTab];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_LANNERELGaTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecLANNERELGa();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int ia = 0; ia < m_iAnzLANNERELGaTab; ia++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_LANNERELGaTab[ia] = new CRecLANNERELGa();
                            assignRecOfLANNERELGa(Buffer, out m_LANNERELGaTab[ia]);
                        }
                        break;
                    // Same read pattern for the VDEW table. This table is optional.
                    case 70: // table with unsolicited response MPs
                        write2Log(String.Format("VDEW-GA-Parameters    ;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzVDEWGaTab = wRecordAnz;
                        m_VDEWGaTab = new CRecVDEWGa[m_iAnzVDEWGaTab];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_VDEWGaTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecVDEWGa();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int ib = 0; ib < m_iAnzVDEWGaTab; ib++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_VDEWGaTab[ib] = new CRecVDEWGa();
                            assignRecOfVDEWGa(Buffer, out m_VDEWGaTab[ib]);
                        }
                        break;

                    // Same read pattern for the warning table. This table is optional.
                    case 110: // warning table
                        write2Log(String.Format("Protection Warnings   ;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzWarnTab = wRecordAnz;
                        m_WarnTab = new CRecWarn[m_iAnzWarnTab];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_WarnTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecWarn();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int ic = 0; ic < m_iAnzWarnTab; ic++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_WarnTab[ic] = new CRecWarn();
                            assignRecOfWarn(Buffer, out m_WarnTab[ic]);
                        }
                        break;

                    // Same read pattern for the Modbus address table. This table is optional.
                    case 130: // ID Code Protocol addresses
                        write2Log(String.Format("Modbus addresses      ;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzModbusAddrTab = wRecordAnz;
                        m_ModbusAddrTab = new CRecModbusAddr[m_iAnzModbusAddrTab];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_ModbusAddrTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecModbusAddr();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int ic = 0; ic < m_iAnzModbusAddrTab; ic++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_ModbusAddrTab[ic] = new CRecModbusAddr();
                            assignRecOfModbusAddr(Buffer, out m_ModbusAddrTab[ic]);
                        }
                        break;

                    // The four tables from 200 to 230 feed the cyber-security check that runs
                    // after the loop when the version or the flag requires it.
                    case 200: // cs-table of application objects (CS module)
                        write2Log(String.Format("CS Objects            ;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzCSObjects = wRecordAnz;
                        m_CSObjectsTab = new CRecCSObject[m_iAnzCSObjects];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_CSObjectsTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecCSObject();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int ic = 0; ic < m_iAnzCSObjects; ic++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_CSObjectsTab[ic] = new CRecCSObject();
                            assignRecOfCSObject(Buffer, out m_CSObjectsTab[ic]);
                        }
                        break;

                    case 210: // cs-table of Access Point Security (CS module)
                        write2Log(String.Format("CS Object of each MP  ;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzCSMPObjects = wRecordAnz;
                        m_CSMPObjectTab = new CRecMPAccessObject[m_iAnzCSMPObjects];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_CSMPObjectTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecCSMPObject();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int ic = 0; ic < m_iAnzCSMPObjects; ic++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_CSMPObjectTab[ic] = new CRecMPAccessObject();
                            assignRecOfCSMPObject(Buffer, out m_CSMPObjectTab[ic]);
                        }
                        break;

                    case 220: // cs-table of Operational Objects (CS module)
                        write2Log(String.Format("CS Obj.of operationals;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzCSOperObjects = wRecordAnz;
                        m_CSOperObjectsTab = new CRecCSOperObject[m_iAnzCSOperObjects];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_CSOperObjectsTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecCSOperObject();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int ic = 0; ic < m_iAnzCSOperObjects; ic++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_CSOperObjectsTab[ic] = new CRecCSOperObject();
                            assignRecOfCSOperObject(Buffer, out m_CSOperObjectsTab[ic]);
                        }
                        break;

                    case 230: // cs-table of Actions (CS module)
                        write2Log(String.Format("CS Actions            ;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        m_iAnzCSActions = wRecordAnz;
                        m_CSActionsTab = new CRecCSAction[m_iAnzCSActions];
                        if (wRecordLen > wRest)
                        {
                            Buffer = null; wRest = wRecordLen; Buffer = new byte[wRest];
                        }
                        if (m_CSActionsTab == null || Buffer == null)
                        {
                            status = CT.CSDMOD_ERR_GENERAL;
                            break;
                        }
                        wISize = getSizeOfRecCSAction();
                        wRead = (wRecordLen > wISize) ? wISize : wRecordLen;
                        initByteArray(ref Buffer);
                        for (int ic = 0; ic < m_iAnzCSActions; ic++)
                        {
                            iResult = BF.readBytes(Buffer, wRead);
                            if (wRecordLen > wRead)
                            {
                                BF.setFilePos(wRecordLen - wRead);
                            }
                            m_CSActionsTab[ic] = new CRecCSAction();
                            assignRecOfCSAction(Buffer, out m_CSActionsTab[ic]);
                        }
                        break;

                    // An unknown ID is skipped as a whole and marked as not regular. Its header is
                    // still kept, so getTabID and the other accessors report it.
                    default: // skip unknown table
                        write2Log(String.Format("Unknown table         ;{0:d};{1:d};{2:d}", wTableID, wRecordAnz, wRecordLen));
                        LDModTab.bRegularTable = false;
                        // The skip is the full table size. The bounds check above ensures it stays
                        // within the bytes left in the file.
                        BF.setFilePos(wRecordAnz * wRecordLen);
                        break;
                }
                // The entry is added even when this table set an error status, so the list can
                // include the table that failed.
                m_LDModFileContent.Add(LDModTab); // enter the DModTable info in any case (of known or unknown tables)
            } while ((BF.getFilePos() < i - 4) && (status == CT.CSDMOD_INT_OK));

            // The file is closed after the loop on both success and error status, but not when
            // table 10 throws.
            BF.closeFile();

            BF = null;

            write2Log("");


            if (Buffer != null)
            {
                Buffer = null;
            }

            // On error the tables read so far stay in place, the loaded flag stays false and the
            // header-based name stays empty.
            if (status != CT.CSDMOD_INT_OK)
            {
                return status;
            }

            String sDmodVersion = getDModVersion();
            wVersion = 0;
            // A version that is not a whole number skips the cyber-security check, even when
            // assignCSDeclarations has been called.
            if (Int32.TryParse(sDmodVersion, out wVersion))
            {
                // For example, version "660" or higher is always checked, while "650" is checked
                // only if the assign flag is set.
                if (wVersion >= 660 || isCSDeclarationsToBeAssigned())
                {
                    checkCyberSecAssignments();
                }
            }


            // Tables 10, 20, 30, 40, 80 and 120 must each be present with at least one record. A
            // missing one is reported as a revision error, not as a file error.
            if ((m_MPDescrTab == null || m_MPDescrTab.Length == 0) ||
                    (m_AuswahlTab == null || m_AuswahlTab.Length == 0) ||
                    (m_KonfigTab == null || m_KonfigTab.Length == 0) ||
                    (m_MenuTab == null || m_MenuTab.Length == 0) ||
                    (m_AckTab == null || m_AckTab.Length == 0) ||
                    (m_MMITextTab == null || m_MMITextTab.Length == 0))
            {
                return CT.CSDMOD_ERR_REVISION;
            }

            // For product range 4, m_iIndexMPAChangeEnable is not assigned here and keeps its
            // previous value.
            if (m_iProductRange != 4)
            {
                // HIBYTE and LOBYTE split the constant into the two address parts that getMPIndex
                // takes.
                m_iIndexMPAChangeEnable = getMPIndex(HIBYTE(XY_FREIGABE), LOBYTE(XY_FREIGABE), 0);
            }
            m_iIndexMPA_60_00 = getMPIndex(HIBYTE(XY_OHNEFKT1), LOBYTE(XY_OHNEFKT1), 0);
            m_iIndexMPA_61_00 = getMPIndex(HIBYTE(XY_OHNEFKT2), LOBYTE(XY_OHNEFKT2), 0);

            m_iAnzMPControl = 0;
            // Counts control MPs that are not hidden. Hidden control MPs are left out of
            // m_iAnzMPControl.
            for (int i100 = 0; i100 < m_iAnzMPDescr; i100++)
            {
                if (isMPControl(i100))
                {
                    if (!isMPHidden(i100))
                    {
                        m_iAnzMPControl++;
                    }
                }
            }

            // One value slot per MP descriptor, indexed like m_MPDescrTab.
            m_ParamWert = new TParamWert[m_iAnzMPDescr];
            if (m_ParamWert == null)
            {
                return CT.CSDMOD_ERR_GENERAL;
            }
            // initialize the param values
            for (int i101 = 0; i101 < m_iAnzMPDescr; i101++)
            {
                m_ParamWert[i101].wert = getDefaultValue(i101);
                // Each value starts from its default but is marked undefined. Text-type MPs are
                // marked defined further down.
                m_ParamWert[i101].undef = 1; // the value is not defined yet
            }

            m_iAnzMPLogikTab = 0;
            m_iAnzTextMPTab = 0;
            for (int i300 = 0; i300 < m_iAnzMPDescr; i300++)
            {
                // wTableID is reused here to hold the data-point type. Types 4, 5 and 9 count as
                // logic MPs and type 11 as text MPs.
                wTableID = getDPTyp(i300);
                if (wTableID == 5 || wTableID == 4 || wTableID == 9)
                {
                    m_iAnzMPLogikTab++;
                }
                else if (wTableID == 11)
                {
                    m_iAnzTextMPTab++;
                }
            }

            m_wLogikTabList = new ushort[m_iAnzMPLogikTab];
            if (m_wLogikTabList == null)
            {
                return CT.CSDMOD_ERR_GENERAL;
            }
            // The second pass stores each logic MP's descriptor index in order. The wRead guard
            // and the equality check below make sure both passes found the same number.
            wRead = 0;
            for (ushort i400 = 0; i400 < m_iAnzMPDescr; i400++)
            {
                wTableID = getDPTyp(i400);
                if (wTableID == 5 || wTableID == 4 || wTableID == 9)
                {
                    if (wRead < m_iAnzMPLogikTab)
                    {
                        m_wLogikTabList[wRead] = i400;
                        wRead++;
                    }
                }
            }
            if (wRead != m_iAnzMPLogikTab)
            {
                return CT.CSDMOD_ERR_GENERAL;
            }
            // Each logic entry starts empty, with no items and null index and operator arrays.
            m_LogikTab = new TLogikTab[m_iAnzMPLogikTab];
            if (m_LogikTab == null)
            {
                return CT.CSDMOD_ERR_GENERAL;
            }
            // clear all logic pointers
            for (int i401 = 0; i401 < m_iAnzMPLogikTab; i401++)
            {
                m_LogikTab[i401].anzItems = 0;
                m_LogikTab[i401].aIndex = null;
                m_LogikTab[i401].aOp = null;
            }

            m_TextMPTab = new TTextMPTab[m_iAnzTextMPTab];
            if (m_TextMPTab == null)
            {
                return CT.CSDMOD_ERR_GENERAL;
            }
            wRead = 0;
            // Each type-11 MP gets as its value its position among the text MPs. For example, if
            // MPs 3 and 8 are the only text MPs, their values become 0 and 1 and their texts go to
            // m_TextMPTab[0] and [1].
            for (int i320 = 0; i320 < m_iAnzMPDescr; i320++)
            {
                if (getDPTyp(i320) == 11)
                {
                    m_ParamWert[i320].wert = wRead;
                    m_ParamWert[i320].undef = 0; // the value is is defined by default as the first in the list
                    // The text is the first entry of the selection list that the MP's GrundWert
                    // refers to, cut to at most 20 characters.
                    m_TextMPTab[wRead].text = getAuswahlTabText(m_MPDescrTab[i320].GrundWert, 0);
                    if (m_TextMPTab[wRead].text.Length > 20)
                    {
                        m_TextMPTab[wRead].text = m_TextMPTab[wRead].text.Substring(0, 20);
                    }
                    wRead++;
                }
            }

            // store the computed standard DModFileName according to Header info:
            m_strDModFNameAccordingHeader = strDModFNameHeader;
            // (Mantis #3518)

            m_bIsDataModelLoaded = true; // the file was successfully loaded

            // Reached only after every check has passed. By this point the header-based name has
            // been stored and the loaded flag set.
            return CT.CSDMOD_INT_OK;
        }

        /// <summary>
        /// Sets the flag that makes readDMod run the cyber-security check whatever the version. It
        /// must be called before readDMod to have any effect on that load.
        /// </summary>
        public void assignCSDeclarations()
        {
            m_bAssignCSDeclarations = true;
        }

        /// <summary>
        /// Sets or clears the same flag as the overload without a parameter.
        /// </summary>
        public void assignCSDeclarations(bool _value)
        {
            m_bAssignCSDeclarations = _value;
        }

        public bool isCSDeclarationsToBeAssigned()
        {
            return m_bAssignCSDeclarations;
        }

        /// <summary>
        /// Starts a fresh, empty log file. Any existing file at the path is deleted first.
        /// </summary>
        public void enableLogFile(String _LogFileSpec)
        {
            // Logging is switched off first, so a failed setup leaves it off and not pointing at
            // an earlier file.
            m_strLogFileSpec = "";
            try
            {
                if (File.Exists(_LogFileSpec))
                {
                    File.Delete(_LogFileSpec);
                }

                // CreateText leaves an empty file that write2Log later appends to.
                using (StreamWriter sw = File.CreateText(_LogFileSpec))
                {
                    sw.Flush();
                    sw.Close();
                }

            }
            catch (IOException)
            {
                return;
            }
            // The path is stored only after the file was created, which is what turns write2Log
            // on.
            m_strLogFileSpec = _LogFileSpec;
        }

        /// <summary>
        /// Removes the log file but keeps its path. A later write2Log would create the file again
        /// through AppendText.
        /// </summary>
        private void deleteLogFile()
        {
            if (String.IsNullOrEmpty(m_strLogFileSpec))
            {
                return;
            }
            try
            {
                if (File.Exists(m_strLogFileSpec))
                {
                    File.Delete(m_strLogFileSpec);
                }
            }
            catch (IOException)
            {
                return;
            }
        }

        /// <summary>
        /// Opens, appends one line and closes the file on every call. It does nothing when logging
        /// is off, and an IOException drops the line without stopping the load.
        /// </summary>
        private void write2Log(String _strText)
        {
            if (String.IsNullOrEmpty(m_strLogFileSpec))
            {
                return;
            }
            try
            {
                using (StreamWriter sw = File.AppendText(m_strLogFileSpec))
                {
                    sw.WriteLine(_strText);
                    sw.Close();
                }

            }
            catch (IOException)
            {
                return;
            }
        }

        /// <summary>
        /// A boolean flag to indicate the user's selection whether any free dmod name is feasible aswell
        /// (or if only standard naming conventions are allowed)
        /// (used by readDMod)
        /// </summary>
        public bool AllowFreeDModName
        {
            // Read by readDMod to decide whether a name that fails parseDModFileName is still
            // accepted.
            get { return m_bAllowFreeDModName; }
            set { m_bAllowFreeDModName = value; }
        }
        #endregion public function implementation

        #region private functions

        /// <summary>
        /// reset and initialize all important DMod item variables
        /// </summary>
        private void initializeDataItems()
        {
            m_iAnzMPDescr = 0;
            m_iAnzAuswahlTab = 0;
            m_iAnzKonfigTab = 0;
            m_iAnzMenuTab = 0;
            m_iAnzQuitTab = 0;
            m_iAnzMMITextTab = 0;
            m_iAnzBitListTab = 0;
            m_iAnzMWListTab = 0;
            m_iAnzMPIdxTab = 0;
            m_iAnzLANNERELGaTab = 0;
            m_iAnzVDEWGaTab = 0;
            m_iAnzWarnTab = 0;
            m_iAnzModbusAddrTab = 0;
            m_iAnzCSObjects = 0;
            m_iAnzCSMPObjects = 0;
            m_iAnzCSOperObjects = 0;
            m_iAnzCSActions = 0;

            m_MPDescrTab = null;
            m_AuswahlTab = null;
            m_KonfigTab = null;
            m_MenuTab = null;
            m_AckTab = null;
            m_MMITextTab = null;
            m_BitListTab = null;
            m_MWListTab = null;
            m_MPIndexTab = null;
            m_LANNERELGaTab = null;
            m_VDEWGaTab = null;
            m_WarnTab = null;
            m_ModbusAddrTab = null;
            m_CSMPObjectTab = null;
            m_CSObjectsTab = null;
            m_CSOperObjectsTab = null;
            m_CSActionsTab = null;
        }

        public int getDLLVersion()
        {
            return DMODDLLVERSION;
        }

        /// <summary>
        /// Counts every table header of the last file read, unknown tables included.
        /// </summary>
        public int getNrOfTables()
        {
            return m_LDModFileContent.Count();
        }

        /// <summary>
        /// TabNr is the position of the table in the file order, not its ID. Out-of-range positions
        /// give -1.
        /// </summary>
        public int getTabID(int TabNr)
        {
            if (TabNr >= 0 && m_LDModFileContent.Count() > TabNr)
            {
                return m_LDModFileContent[TabNr].iTabID;
            }
            return -1;
        }

        public int getNrOfRecords(int TabNr)
        {
            if (TabNr >= 0 && m_LDModFileContent.Count() > TabNr)
            {
                return m_LDModFileContent[TabNr].iNrOfRecords;
            }
            return -1;
        }

        public int getRecordLen(int TabNr)
        {
            if (TabNr >= 0 && m_LDModFileContent.Count() > TabNr)
            {
                return m_LDModFileContent[TabNr].iRecordLen;
            }
            return -1;
        }

        /// <summary>
        /// Out-of-range positions and unknown table IDs both give false.
        /// </summary>
        public Boolean isTableRegular(int TabNr)
        {
            if (TabNr >= 0 && m_LDModFileContent.Count() > TabNr)
            {
                return m_LDModFileContent[TabNr].bRegularTable;
            }
            return false;
        }

        /// <summary>
        /// True only when the header text version is empty or numerically zero and the value of the
        /// text-version MP is also zero. For example, a header "0" with MP value 0 gives true,
        /// while a header "2" gives false. Non-numeric header text makes Convert.ToInt32 throw
        /// FormatException.
        /// </summary>
        public bool IsStandardDMod()
        {
            bool bResult = true;

            if (!String.IsNullOrEmpty(m_TextVersDMod))
            {
                bResult = Convert.ToInt32(m_TextVersDMod) == 0;
            }

            int index = getMPIndex((int)XY_TEXTVERSDM[0], (int)XY_TEXTVERSDM[1]);
            Int64 value = getValue(index);
            bResult = bResult && (value == 0);

            return bResult;
        }

        // 2009-06-18 / Mantis #4084 / flag for "Change-enable" shall be backed-up from protocol-domain-flag
        public void BackupFlags()
        {
            // Reads m_MPDescrTab directly, so a data model must already be loaded.
            for (int j = 0; j < getAnzMP(); j++)
            {
                if ((m_MPDescrTab[j].KF1HiWord & 0x4000) == 0x4000)
                {
                    // clear the TCS flag after storing it as MapForPCS:
                    m_MPDescrTab[j].KF1HiWord = m_MPDescrTab[j].KF1HiWord & 0xBFFF;
                }
                if ((m_MPDescrTab[j].AttribReadWrite & 0x4000) == 0x4000)
                {
                    // clear the TCS flag after storing it as MapForPCS:
                    m_MPDescrTab[j].AttribReadWrite = m_MPDescrTab[j].AttribReadWrite & 0xBFFF;
                }

                if ((m_MPDescrTab[j].KF1HiWord & 0x1000) == 0x1000) // prot_active (TCS)
                {
                    m_MPDescrTab[j].KF1HiWord = m_MPDescrTab[j].KF1HiWord | 0x4000; // backup prot_active as change-flag (Mantis #3508)
                }
                if ((m_MPDescrTab[j].AttribReadWrite & 0x8000) == 0x8000) // change-flag (peripheral)
                {
                    m_MPDescrTab[j].AttribReadWrite = m_MPDescrTab[j].AttribReadWrite | 0x4000; // backup change-flag as MapForPCS-flag (Mantis #3508)
                }
            }
        }

        #endregion private functions

    }

}
