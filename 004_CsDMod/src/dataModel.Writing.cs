/*
 * Serializes the in-memory data model into a binary dmod file and provides two related file
 * utilities. writeDMod first rebuilds the three header comment lines from FileHeader: the file and
 * device comments are split into fields, adjusted and reassembled, and a version tag is stamped
 * into the user comment. It then moves any existing target aside as a .sav backup, opens a
 * CBinFile, writes the comments, calls the table writers in a fixed order and finally appends a
 * checksum. Each table writer writes a header with table ID, record count and record length, logs
 * it, then writes one fixed-size record per entry, throwing DModGenerationException on any write
 * error. writeMenuTable dumps the menu table to a CSV file, and renewCheckSum copies an existing
 * file without its checksum and recomputes the checksum on the copy.
 */
using System;
using System.IO;
using System.Collections.Generic;

namespace CsDMod
{
	/// <summary>
	/// This class holds the Datamodel and provides an interface to the DataModel. This interface will be used by the Excel interface
	/// to set values requested.
	/// </summary>
	
	public partial class dataModel : dataModelInterface
	{
		#region class methods and properties

		/// <summary>
		/// This method will write a raw *.dmod file according to the specification document 10877.
		/// </summary>
		/// <returns></returns>
		public int writeDMod()
		{

			// The three comment lines read from FileHeader are rewritten here and then written to
			// the file ahead of all tables.
			String sDeviceComment, sUserComment, sFileComment;
			int iRetValue = 0;

			// obtain comments, split comments ;
			CBinFile cBin = new CBinFile();

			// split comments
			String strBuildDate = "";
			String strSwCodeMCD = "";
			String strSwCodeMCF = "";
			String strFileType = "";
			String strCountryCodeDMod = "";
			sUserComment = FileHeader.getUserComment();
			sDeviceComment = FileHeader.getDeviceInfo();
			sFileComment = FileHeader.getFileInfo();
			// splitFileComment fills the revision and file date fields of this class directly
			// through ref; the other parts go to locals, of which only the MCD software code is
			// passed on to makeFileComment, and the file type is used for the version tag.
			cBin.splitFileComment(sFileComment,
								  ref m_szDModRev,
									ref strBuildDate,
									ref m_szDModFileDate,
									ref strSwCodeMCD,
									ref strSwCodeMCF,
									ref strFileType,
									ref strCountryCodeDMod);

			String strDescriptionMCD = "";
			String strDescriptionMCF = "";
			String strDescriptionMEM = "";
			String strDescriptionMP = "";
			String strDeviceMP = "";
			String strDeviceSubType = "";
			String strTypeOfProtectionProg = "";
			String strHWDesc = "";
			String strIEC61850LogNodeType = "";
			String strMCFSwActNb = "";
			String strNewDeviceComment = "";
			String strTypeIdent = "";

			// The device comment is split into eleven fields. All of them go back into
			// makeDeviceComment, and only the MCF description is changed in between.
			cBin.splitDeviceComment(sDeviceComment,
					  ref strDeviceMP,
						ref strDeviceSubType,
						ref strDescriptionMP,
						ref strTypeOfProtectionProg,
						ref strDescriptionMCD,
						ref strDescriptionMCF,
						ref strDescriptionMEM,
						ref strHWDesc,
						ref strIEC61850LogNodeType,
						ref strTypeIdent,
						ref strMCFSwActNb);

			// Undzweck Cosinus Projekt
			if (strDescriptionMCF.Contains("/"))
			{
				// Both kinds of slash in the MCF description become dots before the device comment
				// is rebuilt, e.g. "A/B\C" ends up as "A.B.C".
				strDescriptionMCF = strDescriptionMCF.Replace("/", ".");
			}
			if (strDescriptionMCF.Contains("\\"))
			{
				strDescriptionMCF = strDescriptionMCF.Replace("\\", ".");
			}
			// ende Undzweck

			// make new device comment
			cBin.makeDeviceComment(strDeviceMP,
						  strDeviceSubType,
							strDescriptionMP,
							strTypeOfProtectionProg,
							strDescriptionMCD,
							strDescriptionMCF,
							strDescriptionMEM,
							strHWDesc,
							strIEC61850LogNodeType,
							strTypeIdent,
							ref strNewDeviceComment,
							strMCFSwActNb);

			// From here on the rebuilt device comment replaces the one read from FileHeader, so
			// the file receives the normalized form.
			sDeviceComment = strNewDeviceComment;

			#region set Text version to file comment
			// create new version info, version info is contained in m_strTextVersDMod
			if (String.IsNullOrEmpty(m_strTextVersDMod))
			{
				// A version number is derived only when no version text is set yet. Non-numeric
				// text or a value of zero or less starts at 1; otherwise the parsed value is
				// incremented, e.g. "7" gives 8.
				int nVersion = 0;
				if (!Int32.TryParse(m_TextVersDMod, out nVersion))
				{
					nVersion = 0;
				}
				if (nVersion <= 0)
				{
					nVersion = 1;
				}
				else
				{
					nVersion++;
				}
				// The number is zero-padded to at least three digits: 8 becomes "008", while 1234
				// stays "1234".
				m_strTextVersDMod = String.Format("{0:000}", nVersion);
			}
			if (String.IsNullOrEmpty(strFileType))
			{
				// A missing file type falls back to the dmod file type constant, so the version
				// tag always gets a prefix.
				strFileType = strBINFILETYPE_DMOD;
			}

			// The user comment is rewritten with a "<type version> BinDMod" tag;
			// writeVersionInfoToUserCommentLine returns it at its original length.
			sUserComment = writeVersionInfoToUserCommentLine(sUserComment,
																													 strFileType,
																													 m_TextVersDMod);

			#endregion

			// The file comment is rebuilt from the split revision, the MCD software code and the
			// CountryCodeDMod property, with four slots passed as empty strings.
			cBin.makeFileComment(m_szDModRev,
				"",
				"",
				strSwCodeMCD,
				CountryCodeDMod,
				"",
				"",
				ref sFileComment);

			// The target name comes from m_DModSpec; every later file operation on cBin uses this
			// name.
			cBin.setFileName(m_DModSpec);
			write2Log("writing DataModel file: " + m_DModSpec);
			// keep a backup of an existing file
			if (cBin.fileExist())
			{
				// An existing target is renamed to "<name>.sav" before writing. A stale backup is
				// deleted first so the rename can take the name; if the rename reports an error
				// text, the method stops with -12 and the existing file is left untouched.
				String strBackupFile = cBin.getFileName() + ".sav";
				iRetValue = checkAndRemoveFile(strBackupFile);
				cBin.bOverwriteFile = true;
				String strErr = cBin.renameFile(strBackupFile);
				if (!String.IsNullOrEmpty(strErr))
				{
					return -12;
				}

			}
			// A failed open returns -11 before anything has been written.
			iRetValue = cBin.openFileWrite();
			if (iRetValue != 0)
				return -11;

			// The three comment lines precede the tables; a nonzero result from writeFileComment
			// is returned as it is.
			iRetValue = cBin.writeFileComment(sUserComment, sDeviceComment, sFileComment);
			if (iRetValue != 0)
				return iRetValue;

			// Tables are written in this fixed order. Each writer throws DModGenerationException
			// on a failed write, and a null table array raises NullReferenceException; the catch
			// closes the file and returns -11 for any of these.
			try
			{
				// this is small now we can write the whole number of tables
				writeTableMPDescription(cBin);
				writeTableTextRec(cBin);
				iRetValue = writeTableMPConfig(cBin);
				iRetValue = writeTableMPMenu(cBin);
				iRetValue = writeTableMPIndex(cBin);
				iRetValue = writeTableLannerelGa(cBin);
				iRetValue = writeTableVdewGa(cBin);
				iRetValue = writeTableMPAckTable(cBin);
				iRetValue = writeTableBitList(cBin);
				iRetValue = writeTableMeasurementList(cBin);
				iRetValue = writeTableProtectionWarnings(cBin);
				iRetValue = writeTableMMIText(cBin);
				iRetValue = writeTableModbusRef(cBin);
				iRetValue = writeTableCSObjects(cBin);
				iRetValue = writeTableCSMPObjects(cBin);
				iRetValue = writeTableCSOperObjects(cBin);
				iRetValue = writeTableCSActions(cBin);

			}
			catch (Exception)
			{
				cBin.closeFile();
				return -11;
			}

			write2Log("");
			if (iRetValue < 0)
				iRetValue = -11;

			// The checksum is appended only after every table has been written. A failure here is
			// reported by exception, not by return code.
			iRetValue = cBin.addChecksum();
			if (iRetValue != 0)
			{
				iRetValue = -11;
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGCSUMFAILED);
			}
			cBin.closeFile();

			// On the success path addChecksum returned 0, so 0 is returned.
			return iRetValue;
		}

		/// <summary>
		/// Builds the new user comment line by putting a version tag in place of a marker phrase,
		/// or over the start of the line, and returns a string exactly as long as the input. An
		/// empty input gives an empty result.
		/// </summary>
		private string writeVersionInfoToUserCommentLine(string strUserComment,
																											 string strFileType,
																											 string strTextVersDMod)
		{
			string strVersionInfo = "";
			// wholeLen is the fixed length the result is padded or truncated to at the end.
			int wholeLen = strUserComment.Length;
			if (wholeLen == 0)
			{
				return strVersionInfo;
			}
			string strNewVers = "";
			string sFilePreString = "";
			if (!String.IsNullOrEmpty(strFileType))
			{
				// Only the first two characters of the file type are used; a one-character type is
				// padded on the left, e.g. "X" gives " X".
				sFilePreString = strFileType.Length >= 2 
					? strFileType.Substring(0, 2) 
					: strFileType;
				sFilePreString = sFilePreString.PadLeft(2, ' ');
			}
			if (!String.IsNullOrEmpty(strTextVersDMod))
			{
				// The version text is right-aligned in a field of at least three characters, e.g.
				// "5" becomes "  5"; longer text is kept whole.
				strTextVersDMod = String.Format("{0,3:D}",
					strTextVersDMod);
			}
			else
			{
				strTextVersDMod = "000";
			}
			// For type "AB" and version "5" the tag is "<AB   5> BinDMod", 16 characters long.
			strNewVers = "<" + sFilePreString + " " + strTextVersDMod + "> BinDMod";
			string subStrToSearch = "";
			bool bAlreadyReplaced = false;

			// Marker phrases are tried in this order, and the first one found is the one replaced.
			// The three later checks look for the same phrase with the character before "res"
			// written as "?" or left out.
			if (strUserComment.Contains("Beispielhafte Einstellwerte"))
			{
				subStrToSearch = "Beispielhafte Einstellwerte";
			}
			else
			{
				if (strUserComment.Contains("Binäres Datenmodell"))
				{
					subStrToSearch = "Binäres Datenmodell";
				}
				else
				{
					if (strUserComment.Contains("Bin?res Datenmodell"))
					{
						subStrToSearch = "Bin?res Datenmodell";
					}
					else
					{
						if (strUserComment.Contains("Binres Datenmodell"))
						{
							subStrToSearch = "Binres Datenmodell";
						}
						else
						{
							// If "Bin" and the tail of the phrase appear but none of the exact
							// forms matches, the line is treated as already carrying a tag.
							if (strUserComment.Contains("Bin")
								&& strUserComment.Contains("res Datenmodell"))
							{
								bAlreadyReplaced = true;
							}
						}
					}
				}
			}
			if (!String.IsNullOrEmpty(subStrToSearch))
			{
				// Replace changes every occurrence of the marker; a length difference is evened
				// out by the padding or truncation below.
				strVersionInfo = strUserComment.Replace(subStrToSearch, strNewVers);
			}
			else
			{
				if (!bAlreadyReplaced)
				{
					// With no marker at all, the tag and one blank overwrite the start of the
					// line: for a 16-character tag, characters 0 to 16 of the comment are dropped
					// and the rest from index 17 on is kept.
					strVersionInfo = strNewVers;
					if (strUserComment.Length > strVersionInfo.Length + 1)
					{
						int iStrippedPos = strVersionInfo.Length + 1;
						strVersionInfo += " " + strUserComment.Substring(iStrippedPos,
							strUserComment.Length - iStrippedPos);
					}
				}
				else
				{
					// The old tag area up to the end of the phrase is removed and the new tag is
					// padded with blanks to that same length. The text after the phrase stays in
					// its column as long as the tag is not longer than that area; e.g. a phrase
					// starting at index 10 ends at 25, so a 16-character tag gets 9 blanks.
					string strEnToSearch = "res Datenmodell";
					// add an additional blank, otherwise the next [field is attached]
					int iEnPos = strUserComment.IndexOf(strEnToSearch, 0) + strEnToSearch.Length;
					strUserComment = strUserComment.Remove(0, iEnPos);
					strVersionInfo = strNewVers;
					for (; strVersionInfo.Length < iEnPos; strVersionInfo += " ");
					strVersionInfo += strUserComment;
				}
			}
			// Pads the result with blanks back to the input length, e.g. replacing a 27-character
			// marker with the 16-character tag adds 11 blanks at the end.
			while(wholeLen > strVersionInfo.Length)
			{
				// fill up
				strVersionInfo += " ";
			}
			// Truncates the result when the tag made it longer than the input line.
			if (strVersionInfo.Length > wholeLen)
			{
				strVersionInfo = strVersionInfo.Substring(0,
					wholeLen);
			}
			return strVersionInfo;
		}


		/// <summary>
		/// Deletes the file if it exists and returns 0, including when there was nothing to delete;
		/// any exception from FileInfo or Delete is swallowed and reported as -1.
		/// </summary>
		private int checkAndRemoveFile(string strFileSpec)
		{
			int iRetValue = 0;
			try
			{
				FileInfo fi = new FileInfo(strFileSpec);
				if (fi.Exists)
				{
					fi.Delete();
				}
			}
			catch
			{
				iRetValue = -1;
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the table with the parameter descriptions
		/// </summary>
		private void writeTableMPDescription(CBinFile BinFile)
		{
			// The parameter description table is the only table that must exist and contain at
			// least one record; both cases stop the whole write with an exception.
			if (m_MPDescrTab == null)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_MPDESCR_DOESNOTEXIST);
			}
			if (m_MPDescrTab.Length == 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_MPDESCR_ISEMPTY);
			}
			// The table ID, record count and record length go into the table header; the reader
			// needs the record length to step through the fixed-size records that follow.
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = 10;
			tableInfo.iNrOfRecords = m_MPDescrTab.Length;
			tableInfo.iRecordLen = getSizeOfMPDescr();
			tableInfo.bRegularTable = true;
			if (BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen) != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_MPDESCR);
			}
			// Each table logs one semicolon-separated line: name, table ID, record count, record
			// length.
			write2Log("parameter descriptions;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			// One record buffer is allocated per table and reused for every record.
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				// The buffer is cleared before each record so bytes left over from the previous
				// record cannot appear in fields the serializer does not set.
				initByteArray(ref recordBuf);
				writeMPrecord2ByteBuf(m_MPDescrTab[iRec], ref recordBuf);
				if (BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen) != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_MPDESCR);
				}
			}
		}

		/// <summary>
		/// writes the table with the selection texts
		/// </summary>
		private void writeTableTextRec(CBinFile BinFile)
		{
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = 20;
			// Unlike the description table, an empty selection table is accepted: a header with
			// zero records is written and the loop is skipped.
			tableInfo.iNrOfRecords = m_AuswahlTab.Length;
			tableInfo.iRecordLen = getSizeOfRecOfTextSelTab();
			tableInfo.bRegularTable = true;
			if (BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen) != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("TextRecords           ;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeTextSelTab2ByteBuf(m_AuswahlTab[iRec], ref recordBuf);
				if (BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen) != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
		}

		/// <summary>
		/// writes the configuration table
		/// </summary>
		private int writeTableMPConfig(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = 30;
			// The record count is the array length, so every array element becomes a record.
			tableInfo.iNrOfRecords = m_KonfigTab.Length;
			tableInfo.iRecordLen = getSizeOfRecConfigMP();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("configuration data    ;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeConfigMPTab2byteBuf(m_KonfigTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the menu tree table, the first entry has its own layout
		/// </summary>
		private int writeTableMPMenu(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = 40;
			// m_MenuTab.Length gives the record count, while writeMenuTable uses m_iAnzMenuTab
			// instead.
			tableInfo.iNrOfRecords = m_MenuTab.Length;
			tableInfo.iRecordLen = getSizeOfRecMenuTree();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("tree description table;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			int iRec = 0;
			initByteArray(ref recordBuf);
			// The first menu record is serialized with its own layout. It is accessed without a
			// length check, so an empty menu array throws IndexOutOfRangeException, which
			// writeDMod turns into -11.
			writeFirstMenuTab2byteBuf(m_MenuTab[iRec], ref recordBuf);
			iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
			}
			// All remaining menu records use the regular layout, starting at index 1.
			for (iRec = 1; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeMenuTab2byteBuf(m_MenuTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the MP index table
		/// </summary>
		private int writeTableMPIndex(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = 50;
			tableInfo.iNrOfRecords = m_MPIndexTab.Length;
			tableInfo.iRecordLen = getSizeOfRecMPIndex();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("MP Index tabele       ;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeMPIndex2byteBuf(m_MPIndexTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the LANNEREL-GA parameter table
		/// </summary>
		private int writeTableLannerelGa(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			// The table ID comes from a named constant here, unlike the numeric IDs of most other
			// tables.
			tableInfo.iTabID = TABID_AEGGA;
			tableInfo.iNrOfRecords = m_LANNERELGaTab.Length;
			tableInfo.iRecordLen = getSizeOfRecLANNERELGa();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("LANNEREL-GA-Parameters     ;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				// Records are written in array order, so their position in the file matches their
				// array index.
				writeRecLANNERELGa2byteBuf(m_LANNERELGaTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the VDEW-GA parameter table
		/// </summary>
		private int writeTableVdewGa(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = TABID_VDEWGA;
			tableInfo.iNrOfRecords = m_VDEWGaTab.Length;
			tableInfo.iRecordLen = getSizeOfRecVDEWGa();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("VDEW-GA-Parameters    ;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeRecVDEWGa2byteBuf(m_VDEWGaTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the MP reset table
		/// </summary>
		private int writeTableMPAckTable(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = 80;
			tableInfo.iNrOfRecords = m_AckTab.Length;
			tableInfo.iRecordLen = getSizeOfRecAckMP();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("MP Reset-table        ;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				// As in the other writers, a nonzero write result throws at once, and the
				// remaining records of this table and all later tables are not written.
				writeAckMPTab2byteBuf(m_AckTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the table with bit structures
		/// </summary>
		private int writeTableBitList(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = 90;
			tableInfo.iNrOfRecords = m_BitListTab.Length;
			tableInfo.iRecordLen = getSizeOfRecBitList();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("Table with bit struct.;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeBitList2byteBuf(m_BitListTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the measurement parameter table
		/// </summary>
		private int writeTableMeasurementList(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = 100;
			tableInfo.iNrOfRecords = m_MWListTab.Length;
			tableInfo.iRecordLen = getSizeOfRecMeasList();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("Measurement parameters;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeMeasList2byteBuf(m_MWListTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the protection warnings table
		/// </summary>
		private int writeTableProtectionWarnings(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = 110;
			tableInfo.iNrOfRecords = m_WarnTab.Length;
			tableInfo.iRecordLen = getSizeOfRecWarn();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("Protection Warnings   ;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeWarn2byteBuf(m_WarnTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the MMI description table
		/// </summary>
		private int writeTableMMIText(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = 120;
			tableInfo.iNrOfRecords = m_MMITextTab.Length;
			tableInfo.iRecordLen = getSizeOfRecMMIText();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("MMI descriptions      ;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeMMIText2byteBuf(m_MMITextTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the Modbus address table
		/// </summary>
		private int writeTableModbusRef(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			// Modbus address records follow the same header-then-records pattern as the other
			// tables.
			tableInfo.iTabID = TABID_MODBUS;
			tableInfo.iNrOfRecords = m_ModbusAddrTab.Length;
			tableInfo.iRecordLen = getSizeOfRecModbusAddr();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("Modbus addresses      ;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeModbusAddr2byteBuf(m_ModbusAddrTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the CS object table, nothing is written if there are no objects
		/// </summary>
		private int writeTableCSObjects(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = 200;
			// The record count comes from getNumberOfCSObjects rather than the array length, and
			// the loop below reads only that many elements of m_CSObjectsTab.
			tableInfo.iNrOfRecords = getNumberOfCSObjects();
			if (tableInfo.iNrOfRecords == 0)
			{
				// With zero objects no header is written either, so the table is absent from the
				// file rather than present with zero records.
				return iRetValue;
			}
			tableInfo.iRecordLen = getSizeOfRecCSObject();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("CS Objects            ;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeCSObject2ByteBuf(m_CSObjectsTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the CS object of each MP, nothing is written if there are no objects
		/// </summary>
		private int writeTableCSMPObjects(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = 210;
			// Same rule as the CS object table: a count of zero leaves this table out of the file
			// entirely.
			tableInfo.iNrOfRecords = getNumberOfCSMPObjects();
			if (tableInfo.iNrOfRecords == 0)
			{
				return iRetValue;
			}
			tableInfo.iRecordLen = getSizeOfRecCSMPObject();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("CS Object of each MP  ;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeCSMPObject2ByteBuf(m_CSMPObjectTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the CS objects of the operationals, nothing is written if there are no objects
		/// </summary>
		private int writeTableCSOperObjects(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = TABID_CSOPERATINGOBJ;
			// The count comes from getNumberOfCSOperObjects and bounds the loop over
			// m_CSOperObjectsTab.
			tableInfo.iNrOfRecords = getNumberOfCSOperObjects();
			if (tableInfo.iNrOfRecords == 0)
			{
				return iRetValue;
			}
			tableInfo.iRecordLen = getSizeOfRecCSOperObject();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("CS Obj.of operationals;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeCSOperObject2ByteBuf(m_CSOperObjectsTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// writes the CS action table, nothing is written if there are no actions
		/// </summary>
		private int writeTableCSActions(CBinFile BinFile)
		{
			int iRetValue = 0;
			TDModFileTables tableInfo = new TDModFileTables();
			tableInfo.iTabID = TABID_CSACTIONS;
			// CS actions are the last table written; the checksum in writeDMod follows directly
			// after it.
			tableInfo.iNrOfRecords = getNumberOfCSActions();
			if (tableInfo.iNrOfRecords == 0)
			{
				return iRetValue;
			}
			tableInfo.iRecordLen = getSizeOfRecCSAction();
			tableInfo.bRegularTable = true;
			iRetValue = BinFile.writeTableHeaderRev2(tableInfo.iTabID, tableInfo.iNrOfRecords, tableInfo.iRecordLen);
			if (iRetValue != 0)
			{
				throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEHEADERFAILED_TEXTREC);
			}
			write2Log("CS Actions            ;" + tableInfo.iTabID.ToString()
				+ ";" + tableInfo.iNrOfRecords.ToString()
				+ ";" + tableInfo.iRecordLen.ToString());
			byte[] recordBuf = new byte[tableInfo.iRecordLen];
			for (int iRec = 0; iRec < tableInfo.iNrOfRecords; iRec++)
			{
				initByteArray(ref recordBuf);
				writeCSAction2ByteBuf(m_CSActionsTab[iRec], ref recordBuf);
				iRetValue = BinFile.writeByteArr(recordBuf, tableInfo.iRecordLen);
				if (iRetValue != 0)
				{
					throw new DModGenerationException(P30DME_Resources.EXC_WRITINGTABLEFAILED_TEXTREC);
				}
			}
			return iRetValue;
		}

		/// <summary>
		/// this methods writes an intermediate excel table with all menu items of a DModFile to a csv file
		/// </summary>
		public void writeMenuTable()
		{

			try
			{
				// The CSV goes into the current user's temporary folder under a fixed name.
				string tempPath = Path.GetTempPath();

				// The writer is opened in append mode, so each call adds rows after those from
				// earlier calls instead of replacing them.
				StreamWriter sw = new StreamWriter(Path.Combine(tempPath, @"MenuTab.csv"),
					true, System.Text.Encoding.UTF8);
				// Rows are written for the first m_iAnzMenuTab entries of m_MenuTab.
				for(int i=0; i < m_iAnzMenuTab; i++)
				{
					// Each row holds menu ID, German text, chapter number prefixed by an
					// apostrophe, first MP and last MP, separated by semicolons, e.g.
					// "3;Text;'1.2;10;20".
					string strOut = m_MenuTab[i].menuId.ToString() + ";"
						+ m_MenuTab[i].textDE.ToString() + ";"
						+ "'" + m_MenuTab[i].kapNr.ToString() + ";"
						+ m_MenuTab[i].firstMP.ToString() + ";"
						+ m_MenuTab[i].lastMP.ToString();

					sw.WriteLine( strOut );
				}
				sw.Close();
			}
			catch
			{
			}
		}

		/// <summary>
		/// Recomputes the checksum of an existing dmod file: the source is copied to _NewFile
		/// without its checksum, and a new checksum is appended to the copy. Returns -10 for
		/// missing names, -12 for a failed move, -11 for a failed checksum, or the copy's own error
		/// code.
		/// </summary>
		public int renewCheckSum(string _TargetFile,
			string _SavedTarget,
			string _NewFile)
		{
			int iRetValue = 0;
			if (String.IsNullOrEmpty(_TargetFile))
			{
				return -10;
			}
			if (String.IsNullOrEmpty(_NewFile))
			{
				return -10;
			}
			// With a saved-target name, the target is first moved there and becomes the source of
			// the copy. FileInfo.MoveTo throws if the destination already exists, which returns
			// -12.
			if (!String.IsNullOrEmpty(_SavedTarget))
			{
				try
				{
					FileInfo fi = new FileInfo(_TargetFile);
					fi.MoveTo(_SavedTarget);
				}
				catch
				{
					return -12;
				}
			}
			else
			{
				// Without a saved-target name the target itself is the source, so _NewFile must be
				// a different path.
				_SavedTarget = _TargetFile;
			}
			CBinFile cBinTarget = new CBinFile();
			// A nonzero copy result is returned unchanged, before any checksum is written.
			iRetValue = cBinTarget.copyFileWithoutCSum(_SavedTarget, _NewFile);
			if (iRetValue != 0)
			{
				return iRetValue;
			}
			// The copy is selected as the file to receive the new checksum.
			cBinTarget.setFileName(_NewFile);
			iRetValue = cBinTarget.addChecksum();
			if (iRetValue != 0)
			{
				iRetValue = -11;
			}
			// The file is closed whether or not the checksum succeeded.
			cBinTarget.closeFile();
			return iRetValue;
		}

		#endregion
	}
}
