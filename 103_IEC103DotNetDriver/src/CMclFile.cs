/*
 * Imports a binary MCL settings file into the device data model bound by Setup, and writes a text
 * protocol of the import, with padded labels, to the log directory. ReadMclFile finds the "MCL"
 * marker and applies fixed general values. It then walks the file byte by byte: 0xFE opens a data
 * group, 0xFD closes it and 0xFF ends the walk. Inside a group, each record is a type byte, two
 * length bytes and a payload. Each payload goes to the SetDataGroup method for its group, which
 * maps the record type through "TTT.III" string tables to a data-model index, writes the value,
 * and logs missing addresses or rejected values to the protocol. The GOOSE header count and an
 * input number parsed from a path record choose which table applies, and each return path of
 * ReadMclFile passes through FinishReadFile, which closes both files and reports the outcome.
 */
using System;
using System.IO;

using static IEC103DotNetDriver.Parameters;
using static IEC103DotNetDriver.Module.NativeMethods;
using IEC103DotNetDriver.Module;
using static IEC103DotNetDriver.Module.CBinFile;
using IEC103DotNetDriver.SR;


namespace IEC103DotNetDriver
{

	/// <summary>
	/// Setup must run before ReadMclFile, because the constructor leaves m_pDMod null and
	/// ReadMclFile dereferences it while writing the protocol header. The protocol writer and the
	/// warning flag are reset at the start of each ReadMclFile and are shared with every
	/// SetDataGroup method and helper it calls.
	/// </summary>
	public class CMclFile
	{
		/// <summary>
		/// Searched for only within the first TEXTLEN bytes of the file, and its offset becomes the
		/// point where parsing starts.
		/// </summary>
		private const string MCL_START = "MCL";
		/// <summary>
		/// The header is read as five chars, and chars 3 and 4 are converted to the two numbers
		/// printed as "xx.yy".
		/// </summary>
		private const byte MCL_HEADERLEN = 5;	/* 3 Zeichen + 2 Byte Voltage */
		/// <summary>
		/// After this byte bGruppenId is 0, so the following bytes are skipped until the next group
		/// identifier.
		/// </summary>
		private const byte MCL_FOOTER = 0xFD;
		/// <summary>
		/// The byte after this marker names the data group that the following records belong to.
		/// </summary>
		private const byte MCL_GROUPIDENTIFIER = 0xFE;
		/// <summary>
		/// Moves the read position to the file size, which ends the main loop.
		/// </summary>
		private const byte MCL_FILEFOOTER = 0xFF;
		#region Gruppe1
		/// <summary>
		/// Group numbers as read from the byte after MCL_GROUPIDENTIFIER; only values 1 to 6 make
		/// the reader treat later bytes as records.
		/// </summary>
		private const byte DATAGROUP01 = 0x01;	/* Ethernet */
		private const byte DATAGROUP02 = 0x02;	/* Simple Network Time Protocol (SNTP) */
		private const byte DATAGROUP03 = 0x03;	/* Generic Object-Oriented Substation Event (GOOSE) Publisher */
		private const byte DATAGROUP04 = 0x04;	/* External Bindings */
		private const byte DATAGROUP05 = 0x05;	/* Inputs */
		private const byte DATAGROUP06 = 0x06;	/* Transparent */
		#endregion // Gruppe1
		#region Gruppe2
		/* Die Datenelemente sind der Datengruppe 5 zugeordnet */
		#endregion // Gruppe2
		#region Gruppe3
		private const byte ETHERNETIPADDR = 0x01;	/* Eine verkettete Zeichenfolge, formatiert als “abc.def.ghi.jkl” */
		private const byte ETHERNETSUBNET = 0x02;	/* Eine verkettete Zeichenfolge, formatiert als “abc.def.ghi.jkl” */
		private const byte ETHERNETGATEWAY = 0x03;	/* Eine verkettete Zeichenfolge, formatiert als “abc.def.ghi.jkl” */
		private const byte ETHERNETDEFMEDIA = 0x04;	/* NUShort   */
		private const byte ETHERNETTIMEOUT = 0x05;	/* NUShort   */
		private const byte ETHERNETIEDNAME = 0x06;	/* MCLString */
		private const byte ETHERNETKEEPALIVE = 0x07;	/* NUShort   */
		#endregion // Gruppe3
		#region Gruppe4
		private const byte SNTPIPADDR = 0x01;	/* MCLString */
		private const byte SNTPPOLLRATESUBNET = 0x02;	/* NUShort   */
		#endregion // Gruppe4
		#region Gruppe5
		private const byte GOOSEPUBTYPE = 0x01;	/* NUShort   */
		private const byte GOOSEPUBAPPID = 0x02;	/* NUShort   */
		private const byte GOOSEPUBGOID = 0x03;	/* MCLString */
		private const byte GOOSEPUBMACADDR = 0x04;	/* 6 Objekte 0x20-0xFF (0xFFFFFFFFFFFF). */
		private const byte GOOSEPUBDATASET = 0x05;	/* MCLString */
		private const byte GOOSEPUBCONFREV = 0x06;	/* NUByte    */
		private const byte GOOSEPUBVLANID = 0x07;	/* NUShort   */
		private const byte GOOSEPUBVLANPRIO = 0x08;	/* NUShort   */
		private const byte GOOSEPUBMINTIME = 0x09;	/* NUShort   */
		private const byte GOOSEPUBMAXTIME = 0x0A;	/* NUShort   */
		private const byte GOOSEPUBINCR = 0x0B;	/* NUByte    */
		#endregion // Gruppe5
		#region Gruppe6
		private const byte EXTBINDTYPE = 0x01;	/* 0: Integer, 1: Floating-Point */
		private const byte EXTBINDAPPID = 0x02;	/* NUShort */
		private const byte EXTBINDGOID = 0x03;	/* MCLString */
		private const byte EXTBINDDATASET = 0x04;	/* MCLString */
		private const byte EXTBINDCONFREV = 0x05;	/* NUByte */
		/// <summary>
		/// Record type 6 ends the inputs pre-scan in ReadMclFile, and its payload, a path, supplies
		/// the input number.
		/// </summary>
		private const byte EXTBINDDESTPATH = 0x06;	/* MCLString */
		private const byte EXTBINDATTRINDEX = 0x07;	/* NUByte */
		private const byte EXTBINDOBJINDEX = 0x08;	/* Index unten definierter Objekte */
		private const byte EXTBINDDATATYPE = 0x09;	/* 0: Momentanwert, 1: Steuerung */
		private const byte EXTBINDTARGETVAL = 0x0A;	/* NUShort */
		private const byte EXTBINDDEFAULTVAL = 0x0B;	/* NUShort */
		private const byte EXTBINDEXPRESSION = 0x0C;	/* MCLString */
		#endregion // Gruppe6        


		/// <summary>
		/// Stored by Setup, which also takes the data model from it.
		/// </summary>
		CP6SettingsDoc m_pSettingsDoc;
		/// <summary>
		/// Every lookup (getMPIndex) and every write (setValue, setTextMPValue) goes through this
		/// data model; it stays null until Setup.
		/// </summary>
		SR.P6DMOD m_pDMod;

		/// <summary>
		/// Each entry has the form "TTT.III": the first three digits are the type and the last
		/// three the ident passed to getMPIndex, and string.Empty ends the list. Example: Delete
		/// splits "104.000" into "104" and "000", giving type 104 and ident 0.
		/// </summary>
		string[] MCL_DataallgList = { "056.059", "056.068", "104.000", "106.001", string.Empty };
		/// <summary>
		/// Indexed by record type minus one in SetDataGroup2, so type 1 maps to "104.001" and type
		/// 7 to "104.062".
		/// </summary>
		string[] MCL_Data2List = { "104.001", "104.005", "104.011", "104.056", "104.050", "104.057", "104.062", string.Empty };
		/// <summary>
		/// SetDataGroup3 uses this table for the first GOOSE group and MCL_Data3List2 for the
		/// second. "255.255" marks a record type with no data-model target, so a failed lookup for
		/// it writes no missing-address line.
		/// </summary>
		string[] MCL_Data3List1 = { "104.202", "104.201", "255.255", string.Empty };
		string[] MCL_Data3List2 = { "104.210", "104.201", "255.255", string.Empty };
		/// <summary>
		/// SetDataGroup4 uses this one table for every external-binding group, whatever the group
		/// count.
		/// </summary>
		string[] MCL_Data4List = { "255.255", "106.004", "106.002", "106.003", "106.008", "106.009", "106.006", "106.007",
										"255.255", "255.255", "255.255", string.Empty };
		/// <summary>
		/// SetDataGroup5 picks one of MCL_Data5List1 to MCL_Data5List32 by input number, and the
		/// idents step by 10 per input. Inputs 1 to 16 use type 107 (107.000, 107.010 ... 107.150),
		/// and inputs 17 to 32 use type 108 with the idents starting again at 108.000.
		/// </summary>
		string[] MCL_Data5List1 = { "255.255", "107.000", "107.001", "107.002", "255.255", "255.255", "255.255", "107.003",
										"255.255", "255.255", "107.005", "255.255", string.Empty };

		string[] MCL_Data5List2 = { "255.255", "107.010", "107.011", "107.012", "255.255", "255.255", "255.255", "107.013",
										"255.255", "255.255", "107.015", "255.255", string.Empty };
		string[] MCL_Data5List3 = { "255.255", "107.020", "107.021", "107.022", "255.255", "255.255", "255.255", "107.023",
										"255.255", "255.255", "107.025", "255.255", string.Empty };
		string[] MCL_Data5List4 = { "255.255", "107.030", "107.031", "107.032", "255.255", "255.255", "255.255", "107.033",
										"255.255", "255.255", "107.035", "255.255", string.Empty };
		string[] MCL_Data5List5 = { "255.255", "107.040", "107.041", "107.042", "255.255", "255.255", "255.255", "107.043",
										"255.255", "255.255", "107.045", "255.255", string.Empty };
		string[] MCL_Data5List6 = { "255.255", "107.050", "107.051", "107.052", "255.255", "255.255", "255.255", "107.053",
										"255.255", "255.255", "107.055", "255.255", string.Empty };
		string[] MCL_Data5List7 = { "255.255", "107.060", "107.061", "107.062", "255.255", "255.255", "255.255", "107.063",
										"255.255", "255.255", "107.065", "255.255", string.Empty };
		string[] MCL_Data5List8 = { "255.255", "107.070", "107.071", "107.072", "255.255", "255.255", "255.255", "107.073",
										"255.255", "255.255", "107.075", "255.255", string.Empty };
		string[] MCL_Data5List9 = { "255.255", "107.080", "107.081", "107.082", "255.255", "255.255", "255.255", "107.083",
										"255.255", "255.255", "107.085", "255.255", string.Empty };
		string[] MCL_Data5List10 = { "255.255", "107.090", "107.091", "107.092", "255.255", "255.255", "255.255", "107.093",
										"255.255", "255.255", "107.095", "255.255", string.Empty };
		string[] MCL_Data5List11 = { "255.255", "107.100", "107.101", "107.102", "255.255", "255.255", "255.255", "107.103",
										"255.255", "255.255", "107.105", "255.255", string.Empty };
		string[] MCL_Data5List12 = { "255.255", "107.110", "107.111", "107.112", "255.255", "255.255", "255.255", "107.113",
										"255.255", "255.255", "107.115", "255.255", string.Empty };
		string[] MCL_Data5List13 = { "255.255", "107.120", "107.121", "107.122", "255.255", "255.255", "255.255", "107.123",
										"255.255", "255.255", "107.125", "255.255", string.Empty };
		string[] MCL_Data5List14 = { "255.255", "107.130", "107.131", "107.132", "255.255", "255.255", "255.255", "107.133",
										"255.255", "255.255", "107.135", "255.255", string.Empty };
		string[] MCL_Data5List15 = { "255.255", "107.140", "107.141", "107.142", "255.255", "255.255", "255.255", "107.143",
										"255.255", "255.255", "107.145", "255.255", string.Empty };
		string[] MCL_Data5List16 = { "255.255", "107.150", "107.151", "107.152", "255.255", "255.255", "255.255", "107.153",
										"255.255", "255.255", "107.155", "255.255", string.Empty };
		string[] MCL_Data5List17 = { "255.255", "108.000", "108.001", "108.002", "255.255", "255.255", "255.255", "108.003",
										"255.255", "255.255", "108.005", "255.255", string.Empty };
		string[] MCL_Data5List18 = { "255.255", "108.010", "108.011", "108.012", "255.255", "255.255", "255.255", "108.013",
										"255.255", "255.255", "108.015", "255.255", string.Empty };
		string[] MCL_Data5List19 = { "255.255", "108.020", "108.021", "108.022", "255.255", "255.255", "255.255", "108.023",
										"255.255", "255.255", "108.025", "255.255", string.Empty };
		string[] MCL_Data5List20 = { "255.255", "108.030", "108.031", "108.032", "255.255", "255.255", "255.255", "108.033",
										"255.255", "255.255", "108.035", "255.255", string.Empty };
		string[] MCL_Data5List21 = { "255.255", "108.040", "108.041", "108.042", "255.255", "255.255", "255.255", "108.043",
										"255.255", "255.255", "108.045", "255.255", string.Empty };
		string[] MCL_Data5List22 = { "255.255", "108.050", "108.051", "108.052", "255.255", "255.255", "255.255", "108.053",
										"255.255", "255.255", "108.055", "255.255", string.Empty };
		string[] MCL_Data5List23 = { "255.255", "108.060", "108.061", "108.062", "255.255", "255.255", "255.255", "108.063",
										"255.255", "255.255", "108.065", "255.255", string.Empty };
		string[] MCL_Data5List24 = { "255.255", "108.070", "108.071", "108.072", "255.255", "255.255", "255.255", "108.073",
										"255.255", "255.255", "108.075", "255.255", string.Empty };
		string[] MCL_Data5List25 = { "255.255", "108.080", "108.081", "108.082", "255.255", "255.255", "255.255", "108.083",
										"255.255", "255.255", "108.085", "255.255", string.Empty };
		string[] MCL_Data5List26 = { "255.255", "108.090", "108.091", "108.092", "255.255", "255.255", "255.255", "108.093",
										"255.255", "255.255", "108.095", "255.255", string.Empty };
		string[] MCL_Data5List27 = { "255.255", "108.100", "108.101", "108.102", "255.255", "255.255", "255.255", "108.103",
										"255.255", "255.255", "108.105", "255.255", string.Empty };
		string[] MCL_Data5List28 = { "255.255", "108.110", "108.111", "108.112", "255.255", "255.255", "255.255", "108.113",
										"255.255", "255.255", "108.115", "255.255", string.Empty };
		string[] MCL_Data5List29 = { "255.255", "108.120", "108.121", "108.122", "255.255", "255.255", "255.255", "108.123",
										"255.255", "255.255", "108.125", "255.255", string.Empty };
		/// <summary>
		/// Its entries follow the same pattern as the other lists.
		/// </summary>
		string[] MCL_Data5List30 = { "255.255", "108.130", "108.131", "108.132", "255.255", "255.255", "255.255", "108.133",
										"255.255", "255.255", "108.135", "255.255", string.Empty };
		string[] MCL_Data5List31 = { "255.255", "108.140", "108.141", "108.142", "255.255", "255.255", "255.255", "108.143",
										"255.255", "255.255", "108.145", "255.255", string.Empty };
		string[] MCL_Data5List32 = { "255.255", "108.150", "108.151", "108.152", "255.255", "255.255", "255.255", "108.153",
										"255.255", "255.255", "108.155", "255.255", string.Empty };


		/// <summary>
		/// Set by every logged problem; if it is still false at the end, FinishReadFile appends the
		/// info line to the protocol.
		/// </summary>
		bool m_bWarnFound;
		/// <summary>
		/// Opened at the start of ReadMclFile, and closed and set to null by FinishReadFile.
		/// </summary>
		System.IO.StreamWriter m_fpProt;               /* Protokolldatei    */
		/// <summary>
		/// Width to which label texts are padded with blanks, so that the values written after them
		/// line up in one column.
		/// </summary>
		int m_iLenZeile = 30;
		SR.CP6App theApp;


		/// <summary>
		/// Only stores the application object; Setup must still supply the settings document before
		/// a file can be read.
		/// </summary>
		public CMclFile(SR.CP6App app)
		{
			m_pSettingsDoc = null;
			m_pDMod = null;
			theApp = app;
		}

		
		/// <summary>
		/// Writes the protocol header, checks the file start, applies the fixed general values,
		/// then reads records group by group until w reaches the file size or a 0xFF byte is met. w
		/// mirrors the file position throughout: each readBytes is followed by the matching w
		/// increment, and each seek back sets the position from w, so the two must stay in step
		/// when this code is edited.
		/// </summary>
		public void ReadMclFile(string pszFileName)
		{
			byte bTyp;
			byte bIdent;
			byte bDataType;
			int c, d;
			int l = 0;           /* Länge einer Datengruppe   */
			int p;
			int s, w, x, y, z;        /* File-Pointerstellung */
			int GrpWert;
			int iStatus = 0;
			byte bGruppenId = 0;
			byte bAlgTyp = 0;
			byte bAnzGoose = 0;    // Goose Datengruppe 3
			byte bAnzExtbind = 0;  // External Datengruppe 4
			byte bAnzInputs = 0;   // Inputs Datengruppe 5
			char[] szData = new char[TEXTLEN]; // darf hier nicht niedriger dimensioniert werden !!
			char[] szLine = new char[TEXTLEN];
			string strRead;
			string strHelp;
			string strDate;
			CBinFile binFile = new CBinFile();

			m_fpProt = null;
			m_bWarnFound = false;

			// The protocol path is the configured log directory joined with the fixed name
			// szMCLPROT.
			strHelp = theApp.Config.strLogDir + "\\" + szMCLPROT;
			m_fpProt = IEC103DotNetDriver.Module.NativeMethods.fopen(strHelp, "wt");

			// Each label is padded to m_iLenZeile chars before its value is written on the same
			// line.
			strRead = SR.Resources.LoadString(SR.Resources.P6OBJ_PROTFILE);
			while (strRead.Length < m_iLenZeile)
				strRead += ' ';

			fprintf(m_fpProt, "%s\n", strRead);

			strRead = SR.Resources.LoadString(SR.Resources.P6TEXT_DEVICE);
			while (strRead.Length < m_iLenZeile)
				strRead += ' ';

			fprintf(m_fpProt, "%s", strRead);
			// Uses m_pDMod, so this line already depends on Setup having been called.
			fprintf(m_fpProt, "%s - ", TrimEndTerminalChars(m_pDMod.getGeraeteTyp()));
			fprintf(m_fpProt, "%s\n", TrimEndTerminalChars(m_pDMod.getDModVersion()));

			strRead = SR.Resources.LoadString(SR.Resources.P6TEXT_KOMMENTAR);
			while (strRead.Length < m_iLenZeile)
				strRead += ' ';

			fprintf(m_fpProt, "%s", strRead);
			strRead = SR.Resources.LoadString(SR.Resources.P6TEXT_MCLKOMMENTAR);
			fprintf(m_fpProt, "%s\n", strRead);

			strRead = SR.Resources.LoadString(SR.Resources.P6TEXT_KOMMDATUM);
			while (strRead.Length < m_iLenZeile)
				strRead += ' ';

			fprintf(m_fpProt, "%s", strRead);
			GetDateString(out strDate);         /* Datum */
			fprintf(m_fpProt, "%s\n", strDate);

			strRead = SR.Resources.LoadString(SR.Resources.P6TEXT_KOMMUHRZEIT);
			while (strRead.Length < m_iLenZeile)
				strRead += ' ';

			fprintf(m_fpProt, "%s", strRead);
			GetTimeString(out strDate);         /* Uhrzeit */
			fprintf(m_fpProt, "%s\n", strDate);
			fprintf(m_fpProt, "\n\n");

			int errorCode = 0;

			// p holds the file size and bounds every record read in the main loop.
			binFile.setFileName(pszFileName);
			p = (int)binFile.getFileSize();
			binFile.openFileRead();
			// An empty file ends with code -10, which FinishReadFile reports to the application as
			// the MPA message.
			if (p < 1)
			{
				errorCode = -10;
				FinishReadFile(errorCode, strRead, binFile, theApp);
				return;
			}
			
			// Only the first TEXTLEN bytes are searched for the marker. They are read from offset
			// 0, so the index s is also the file offset of the marker.
			binFile.readBytes(ref szLine, TEXTLEN);
			strHelp = TrimEndTerminalChars(szLine);

			s = strHelp.IndexOf(MCL_START);
			// With no marker the read ends with -2 and a format message in the protocol, and the
			// application gets no message.
			if (s < 0)
			{
				errorCode = -2;
				m_bWarnFound = true;
				strRead = SR.Resources.LoadString(SR.Resources.P6MSG_E_FILEFORMAT);
				fprintf(m_fpProt, "%s", strRead);
				FinishReadFile(errorCode, strRead, binFile, theApp);
				return;
			}

			// Seeks to the marker so the header read starts there; from here on w tracks the file
			// position.
			binFile.rewind();
			binFile.setFilePos(s);
			w = s;

			
			memset(szLine, 0, SizeOf(szLine));
			// Reads the three marker chars plus two bytes, and the bytes at 3 and 4 are printed
			// with "%02d.%02d". Example: 7 and 12 give "07.12".
			binFile.readBytes(ref szLine, MCL_HEADERLEN);
			w += MCL_HEADERLEN;
			x = CharToInt(szLine[3]);
			y = CharToInt(szLine[4]);
			sprintf(ref szData, "%02d.%02d", x, y);
			TrimEndTerminalChars(szData);

			// Before any group is read, each general entry whose address exists gets the value
			// TeleRecvToTextTabIndex returns for algorithm type 2.
			c = 0;
			while(!MCL_DataallgList[c].Equals(string.Empty))
			{
				string snprintfstring = MCL_DataallgList[c];
				strHelp = snprintfstring;
				Delete(ref strHelp, 3, 4); 
				sprintf(ref szData, "%s", strHelp);
				bTyp = (byte)atoi(szData);

				strHelp = snprintfstring;
				Delete(ref strHelp, 0, 4);
				sprintf(ref szData, "%s", strHelp);
				bIdent = (byte)atoi(szData);

				d = m_pDMod.getMPIndex(bTyp, bIdent);

				bAlgTyp = 2;
				// A negative index means the lookup failed, and the entry is skipped without a
				// protocol line.
				if (d > -1)
				{
					GrpWert = m_pDMod.TeleRecvToTextTabIndex(d, bAlgTyp);
					m_pDMod.setValue(d, GrpWert);
				}

				c++;
			}
			
			// Each pass reads one byte and checks it for a marker, then the second switch reads a
			// whole record if a group is active. After a group header the first record follows at
			// once; for later records the default case seeks back over the byte that was just
			// read.
			while (w < p)
			{
				/*--- Gruppeninfos positionieren   --- */
				memset(szLine, 0, SizeOf(szLine));
				binFile.readBytes(ref szLine, 1);
				w++;
				// CharToByte turns the read char back into the byte value that is compared with
				// the marker constants.
				switch (CharToByte(szLine[0]))
				{
					case MCL_GROUPIDENTIFIER:
						memset(szLine, 0, SizeOf(szLine));
						binFile.readBytes(ref szLine, 1);
						w++;

						bGruppenId = CharToByte(szLine[0]);
						switch (bGruppenId)
						{
							// The counters start at 0 and rise with each header, so the first
							// GOOSE group uses MCL_Data3List1 and the second MCL_Data3List2. A
							// third GOOSE group leaves SetDataGroup3 with no table entry.
							case DATAGROUP03: bAnzGoose++; break;
							case DATAGROUP04: bAnzExtbind++; break;
							case DATAGROUP05: // Dynamisch erzeugtes Prozessmodul braucht die Zahl  
								z = w;        //   dynamischen Prozesse                         
								do            // Durchlaufen den Block einmal für die Anzahl     
								{             //  Tabellenfunktionen                             
									// Pre-scan: reads records one after another until one has type
									// EXTBINDDESTPATH; szData then holds that record's payload.
									memset(szLine, 0, SizeOf(szLine));
									binFile.readBytes(ref szLine, 3);
									w += 3;

									bDataType = CharToByte(szLine[0]);
									// The length is szLine[2] * 16 + szLine[1]. Example: header
									// bytes 0x06, 0x04, 0x01 give type 6 and length 1 * 16 + 4 =
									// 20.
									l = szLine[2] * 16 + szLine[1];
									// Rejects a length above TEXTLEN or one that would reach past
									// the file end, and ends the whole read with a format error.
									if (!IsValidDataLength(l, w, p))
									{
										FinishReadFile(ReportFormatError(), strRead, binFile, theApp);
										return;
									}

									memset(szLine, 0, SizeOf(szLine));
									memset(szData, 0, SizeOf(szData));
									binFile.readBytes(ref szLine, l);

									w += l;
                                    memcpy(szData, szLine, l);

								} while (bDataType != EXTBINDDESTPATH);

								// The input number comes from the path. The text up to and
								// including the first two backslashes is dropped, everything from
								// the first '.' is cut, and the first three remaining chars are
								// dropped before atoi. Example: "a\b\xyz12.cfg" becomes
								// "xyz12.cfg", then "xyz12", then "12", so bAnzInputs is 12.
								strHelp = TrimEndTerminalChars(szData);

								Delete(ref strHelp, 0, strHelp.IndexOf("\\") + 1);
								Delete(ref strHelp, 0, strHelp.IndexOf("\\") + 1);
								Delete(ref strHelp, strHelp.IndexOf("."), strHelp.Length - strHelp.IndexOf("."));
								Delete(ref strHelp, 0, 3);
								sprintf(ref szData, "%s", strHelp);

								// The cast to byte keeps only the low eight bits, so a parsed
								// number above 255 wraps around.
								bAnzInputs = (byte)atoi(szData);

								// w and the file position are both reset to the block start, so
								// the group records are read again from there.
								w = z;    // Blockanfang wieder herstellen
								binFile.rewind();
								binFile.setFilePos(w);
								break;
							default:
								break;
						}
						break;
					case MCL_FOOTER:
						// Records after a group footer are not parsed until the next group
						// identifier.
						bGruppenId = 0;
						break;
					case MCL_FILEFOOTER:
						// The while condition fails at its next check, but the group switch below
						// still runs once in this pass with the current group.
						w = p;
						break;
					// Inside a known group, any byte that is not a marker is treated as the start
					// of a data record: the read is undone by seeking back one byte so the record
					// header is read whole by the group switch below. Otherwise the byte is skipped.
					default:
						if (bGruppenId >= DATAGROUP01 && bGruppenId <= DATAGROUP06)
						{
							binFile.rewind();
							w--;
							binFile.setFilePos(w);
						}
						break;
				}

				// Each case reads the 3-byte record header, checks the length, reads the payload
				// into szData and hands it to the group's setter. A non-zero setter result ends
				// the read through FinishReadFile.
				switch (bGruppenId)
				{
					case DATAGROUP01:              /* Ethernet */
						memset(szLine, 0, SizeOf(szLine));
						binFile.readBytes(ref szLine, 3);
						w += 3;

						bDataType = CharToByte(szLine[0]);
						// Same header layout as in the pre-scan: a type byte, then a length of
						// szLine[2] * 16 + szLine[1].
						l = szLine[2] * 16 + szLine[1];
						if (!IsValidDataLength(l, w, p))
						{
							FinishReadFile(ReportFormatError(), strRead, binFile, theApp);
							return;
						}

						memset(szLine, 0, SizeOf(szLine));
						memset(szData, 0, SizeOf(szData));
						binFile.readBytes(ref szLine, l);
						w += l;
						

						// szData is cleared before each copy, so for the text helpers a payload
						// ends at its first zero char.
						memcpy(szData, szLine, l);
						// SetDataGroup1 returns 0 without using the record, so Ethernet records
						// are read and passed over.
						iStatus = SetDataGroup1(bDataType, szData);
						if (iStatus != 0)
						{
							FinishReadFile(iStatus, strRead, binFile, theApp);
							return;
						}
						
						break;
					case DATAGROUP02:              /* Simple Network Time Protocol (SNTP) */
						memset(szLine, 0, SizeOf(szLine));
						binFile.readBytes(ref szLine, 3);
						w += 3;

						bDataType = CharToByte(szLine[0]);
						l = szLine[2] * 16 + szLine[1];
						if (!IsValidDataLength(l, w, p))
						{
							FinishReadFile(ReportFormatError(), strRead, binFile, theApp);
							return;
						}

						memset(szLine, 0, SizeOf(szLine));
						memset(szData, 0, SizeOf(szData));
						binFile.readBytes(ref szLine, l);
						w += l;

						memcpy(szData, szLine, l);

						// SetDataGroup2 returns p, which it never changes from 0, so value
						// problems in this group show up only in the protocol.
						iStatus = SetDataGroup2(bDataType, szData);
						if (iStatus != 0)
						{
							// Unlike the other groups, a non-zero result here would not end the
							// read.
							break;
						}
						break;
					case DATAGROUP03:   /* Generic Object-Oriented Substation Event (GOOSE) Publisher */
						memset(szLine, 0, SizeOf(szLine));
						binFile.readBytes(ref szLine, 3);
						w += 3;

						bDataType = CharToByte(szLine[0]);
						l = szLine[2] * 16 + szLine[1];
						if (!IsValidDataLength(l, w, p))
						{
							FinishReadFile(ReportFormatError(), strRead, binFile, theApp);
							return;
						}

						memset(szLine, 0, SizeOf(szLine));
						memset(szData, 0, SizeOf(szData));
						binFile.readBytes(ref szLine, l);
						w += l;

						// Only the first four payload chars are passed on, which covers everything
						// SetDataGroup3 reads (szData[0] to szData[3]).
						memcpy(szData, szLine, 4);

						// bAnzGoose is the number of GOOSE group headers seen so far, and it
						// selects the table.
						iStatus = SetDataGroup3(bDataType, szData, bAnzGoose);
						if (iStatus != 0)
						{
							FinishReadFile(iStatus, strRead, binFile, theApp);
							return;
						}
						break;
					case DATAGROUP04:                 /* External Bindings */
						memset(szLine, 0, SizeOf(szLine));
						binFile.readBytes(ref szLine, 3);
						w += 3;

						bDataType = CharToByte(szLine[0]);
						l = szLine[2] * 16 + szLine[1];
						if (!IsValidDataLength(l, w, p))
						{
							FinishReadFile(ReportFormatError(), strRead, binFile, theApp);
							return;
						}

						memset(szLine, 0, SizeOf(szLine));
						memset(szData, 0, SizeOf(szData));
						binFile.readBytes(ref szLine, l);
						w += l;

						memcpy(szData, szLine, l);

						// bAnzExtbind is passed, but SetDataGroup4 uses MCL_Data4List for every
						// count.
						iStatus = SetDataGroup4(bDataType, szData, bAnzExtbind);
						if (iStatus != 0)
						{
							FinishReadFile(iStatus, strRead, binFile, theApp);
							return;
						}

						break;
					case DATAGROUP05:                 /* Inputs */
						memset(szLine, 0, SizeOf(szLine));
						binFile.readBytes(ref szLine, 3);
						w += 3;

						bDataType = CharToByte(szLine[0]);
						l = szLine[2] * 16 + szLine[1];
						if (!IsValidDataLength(l, w, p))
						{
							FinishReadFile(ReportFormatError(), strRead, binFile, theApp);
							return;
						}

						memset(szLine, 0, SizeOf(szLine));
						memset(szData, 0, SizeOf(szData));
						binFile.readBytes(ref szLine, l);
						w += l;
                        memcpy(szData, szLine, l);

						// bAnzInputs comes from the pre-scan of this group's path record, not from
						// a header count.
						iStatus = SetDataGroup5(bDataType, szData, bAnzInputs);
						if (iStatus != 0)
						{
							FinishReadFile(iStatus, strRead, binFile, theApp);
							return;
						}
						break;

					case DATAGROUP06:              /* Transparent */
						memset(szLine, 0, SizeOf(szLine));
						binFile.readBytes(ref szLine, 3);
						w += 3;

						bDataType = CharToByte(szLine[0]);
						l = szLine[2] * 16 + szLine[1];
						if (!IsValidDataLength(l, w, p))
						{
							FinishReadFile(ReportFormatError(), strRead, binFile, theApp);
							return;
						}

						memset(szLine, 0, SizeOf(szLine));
						memset(szData, 0, SizeOf(szData));
						binFile.readBytes(ref szLine, l);
						w += l;
						memcpy(szData, szLine, l);

						// SetDataGroup6 returns 0 without using the record, so transparent records
						// are read and passed over.
						iStatus = SetDataGroup6(bDataType, szData);
						if (iStatus != 0)
						{
							FinishReadFile(iStatus, strRead, binFile, theApp);
							return;
						}
						break;
				}
			}
			// The loop only ends here with iStatus 0, because every non-zero setter result in the
			// other groups has already returned. So the application gets the settings-data
			// message.
			FinishReadFile(iStatus, strRead, binFile, theApp);
		}


		/// <summary>
		/// Shared exit of ReadMclFile. It appends the info line when nothing was logged, closes the
		/// protocol and the binary file, then reports success, or the MPA message for code -10
		/// only, to the application. The strText argument is overwritten before any use and serves
		/// only as scratch.
		/// </summary>
		void FinishReadFile(int iStatus, string strText, CBinFile binFile, SR.CP6App theApp)
		{
			if (m_fpProt is object)
			{
				if (m_bWarnFound == false)
				{
					strText = SR.Resources.LoadString(SR.Resources.P6MSG_E_INFO);
					fprintf(m_fpProt, "%s\n", strText);
				}
				// Set to null after closing, so that a later check finds no open protocol.
				fclose(m_fpProt);
				m_fpProt = null;
			}

			binFile.closeFile();

			if (iStatus == 0)
			{
				strText = SR.Resources.LoadString(SR.Resources.P6MSG_M_SETTINGDATA);
				theApp.AddErrorMsg(strText);
			}
			else
			{
				m_bWarnFound = true;
				// Only the empty-file code -10 produces an application message; format errors (-2)
				// are reported in the protocol alone.
				if (iStatus == -10)
				{
					strText = SR.Resources.LoadString(SR.Resources.P6MSG_E_MPA);
					theApp.AddErrorMsg(strText);
				}
			}
		}


		/// <summary>
		/// Formats the current local hour and minute as two-digit "hh:mm". Example: 9 and 5 give
		/// "09:05".
		/// </summary>
		void GetTimeString(out string strTime)
		{
			ushort h;
			ushort m;
			DateTime theTime = DateTime.Now;

			h = (ushort)theTime.Hour;
			m = (ushort)theTime.Minute;

			strTime = $"{h:00}:{m:00}";
		}


		/// <summary>
		/// Formats the current local date as "dd.mm.yy", keeping only the last two digits of the
		/// year.
		/// </summary>
		void GetDateString(out string strDate)
		{
			ushort d;
			ushort m;
			ushort y;
			DateTime theDate = DateTime.Now;

			m = (byte)theDate.Month;
			d = (byte)theDate.Day;
			y = (ushort)theDate.Year;
			// Integer division drops the last two digits, so subtracting 100 times the quotient
			// leaves them. Example: for y = 2109, y / 100 is 21, so 2109 - 2100 = 9, printed as
			// "09".
			y -= (ushort)(100 * (y / 100));

			strDate = $"{d:00}.{m:00}.{y:00}";
		}


		/// <summary>
		/// Accepts every Ethernet record and changes nothing; returning 0 keeps ReadMclFile going.
		/// </summary>
		int SetDataGroup1(byte bDataType, char[] szData)
		{
			return 0;
		}


		/// <summary>
		/// Looks up the SNTP table entry for the record type, finds its data-model index and writes
		/// the payload in the form that type needs. On a non-zero setter result it logs a value
		/// error with the address and the record's texts. It returns p, which stays 0.
		/// </summary>
		int SetDataGroup2(byte bDataType, char[] szData)
		{
			int iError = 0, index;
			int p = 0;
			int GrpWert;
			byte bTyp, bIdent;
			byte b1, b2, b3, b4;
			string pszDummy;
			string pszList;
			string pszHelp;
			char[] szDataList = new char[TEXTLEN];

			_ = SizeOf(szData);

			// Accepts types from 1 up to the table length, and that length counts the string.Empty
			// terminator, so type 8 selects the empty entry. Other types return before any lookup
			// and are neither written nor logged.
			if (bDataType < 1 || bDataType > MCL_Data2List.Length)
				return p;

			pszList = MCL_Data2List[bDataType - 1];
			pszHelp = pszList;
			Delete(ref pszHelp, 3, 4);
			sprintf(ref szDataList, "%s", pszHelp);
			bTyp = (byte)atoi(szDataList);

			pszHelp = pszList;
			Delete(ref pszHelp, 0, 4);
			sprintf(ref szDataList, "%s", pszHelp);
			bIdent = (byte)atoi(szDataList);

			index = m_pDMod.getMPIndex(bTyp, bIdent);

			if (index != -1)
			{
				// Types 1 to 3 each write the four payload bytes to four consecutive records
				// starting at index. iError keeps only the result of the last setValue.
				if (bDataType == 1)
				{
					memset(szDataList, 0, SizeOf(szDataList));
					b1 = CharToByte(szData[0]);
					b2 = CharToByte(szData[1]);
					b3 = CharToByte(szData[2]);
					b4 = CharToByte(szData[3]);

					iError = m_pDMod.setValue(index, b1);
					iError = m_pDMod.setValue(index + 1, b2);
					iError = m_pDMod.setValue(index + 2, b3);
					iError = m_pDMod.setValue(index + 3, b4);
				}
				if (bDataType == 2)
				{
					memset(szDataList, 0, SizeOf(szDataList));
					b1 = CharToByte(szData[0]);
					b2 = CharToByte(szData[1]);
					b3 = CharToByte(szData[2]);
					b4 = CharToByte(szData[3]);

					iError = m_pDMod.setValue(index, b1);
					iError = m_pDMod.setValue(index + 1, b2);
					iError = m_pDMod.setValue(index + 2, b3);
					iError = m_pDMod.setValue(index + 3, b4);
				}
				if (bDataType == 3)
				{
					memset(szDataList, 0, SizeOf(szDataList));
					b1 = CharToByte(szData[0]);
					b2 = CharToByte(szData[1]);
					b3 = CharToByte(szData[2]);
					b4 = CharToByte(szData[3]);

					iError = m_pDMod.setValue(index, b1);
					iError = m_pDMod.setValue(index + 1, b2);
					iError = m_pDMod.setValue(index + 2, b3);
					iError = m_pDMod.setValue(index + 3, b4);
				}
				if (bDataType == 4)
				{
					memset(szDataList, 0, SizeOf(szDataList));
					// An MCL value of 2 becomes 0 and every other value becomes 1 before
					// conversion through TeleRecvToTextTabIndex.
					b1 = CharToByte(szData[0]);               /* MCL-ParameterWert */

					if (b1 == 2)
						b1 = 0;
					else
						b1 = 1;

					GrpWert = m_pDMod.TeleRecvToTextTabIndex(index, b1);

					iError = m_pDMod.setValue(index, GrpWert);
				}
				// Type 6 is text, fixed to width by SetTextMPValue; type 5 has no branch and
				// writes nothing.
				if (bDataType == 6)
				{
					iError = SetTextMPValue(index, szData);
				}
				// Type 7 stores the first payload byte as the value.
				if (bDataType == 7)
				{
					b1 = CharToByte(szData[0]);
					GrpWert = b1;
					iError = m_pDMod.setValue(index, GrpWert);
				}
			}
			// iError stays 0 when index is -1, so a missing address in this group writes no
			// protocol line.
			if (iError != 0)
			{
				m_bWarnFound = true;
				memset(szDataList, 0, SizeOf(szDataList));
				pszHelp = SR.Resources.LoadString(SR.Resources.P6MSG_E_VALUE);
				while (pszHelp.Length < m_iLenZeile)
					pszHelp += ' ';

				pszDummy = SR.Resources.LoadString(SR.Resources.P6TEXT_ADRESSE);
				// Line layout: the padded error label, then the address label with the "TTT.III"
				// entry, then the function-group text and the description text of the record.
				sprintf(ref szDataList, "%s : %s %s  %s : %s", pszHelp, pszDummy, pszList,
																			m_pDMod.getFktGrpText(index),
																			m_pDMod.getDescrText(index));
				fprintf(m_fpProt, "%s\n\n", szDataList);
			}

			return p;
		}


		/// <summary>
		/// Maps a GOOSE record to MCL_Data3List1 or MCL_Data3List2 by bAnz and writes it. Type 1
		/// becomes four consecutive byte values and type 2 a little-endian 16-bit value; other
		/// types write nothing. A missing address is logged unless its table entry starts with
		/// "255.255".
		/// </summary>
		int SetDataGroup3(byte bDataType, char[] szData, byte bAnz)
		{
			int i;
			int iStatus = 0;
			int index;
			int p = 0;
			byte bTyp, bIdent;
			string pszList = string.Empty;
			string pszDummy;
			string pszHelp;
			char[] szDataList = new char[TEXTLEN];

			_ = SizeOf(szData);

			if (bDataType < 1 || bDataType > MCL_Data3List1.Length)
				return p;

			// A bAnz other than 1 or 2 matches no case, so pszList stays string.Empty.
			switch (bAnz)
			{
				case 1:
					pszList = MCL_Data3List1[bDataType - 1];
					break;
				case 2:
					pszList = MCL_Data3List2[bDataType - 1];
					break;
			}


			pszHelp = pszList;
			Delete(ref pszHelp, 3, 4);
			sprintf(ref szDataList, "%s", pszHelp);
			bTyp = (byte)atoi(szDataList);

			pszHelp = pszList;
			Delete(ref pszHelp, 0, 4);
			sprintf(ref szDataList, "%s", pszHelp);
			bIdent = (byte)atoi(szDataList);


			index = m_pDMod.getMPIndex(bTyp, bIdent);

			if (index != -1)
			{
				if (bDataType == 1)                           /* Address   */
				{
					memset(szDataList, 0, SizeOf(szDataList));
					byte b1 = CharToByte(szData[0]);
					byte b2 = CharToByte(szData[1]);
					byte b3 = CharToByte(szData[2]);
					byte b4 = CharToByte(szData[3]);

					iStatus = m_pDMod.setValue(index, b1);
					iStatus = m_pDMod.setValue(index + 1, b2);
					iStatus = m_pDMod.setValue(index + 2, b3);
					iStatus = m_pDMod.setValue(index + 3, b4);
				}
				if (bDataType == 2)  /* 1:  Layer2:   0..4095, 2: VLAN-Prioritaet: 0..7 */
				{
					memset(szDataList, 0, SizeOf(szDataList));
					byte b1 = CharToByte(szData[0]);
					byte b2 = CharToByte(szData[1]);
					// Low byte first. Example: 0x10 and 0x01 give 16 + 256 = 272.
					i = b1 + (256 * b2);
					iStatus = m_pDMod.setValue(index, i);
				}
			}
			else
			{
				// IndexOf returns 0 only when the entry begins with the placeholder, so only real
				// addresses produce a missing-address line.
				if (pszList.IndexOf("255.255", 0) != 0x00)
				{
					m_bWarnFound = true;
					pszDummy = SR.Resources.LoadString(SR.Resources.P6MSG_E_MPA);
					while (pszDummy.Length < m_iLenZeile)
						pszDummy += ' ';

					pszHelp = pszDummy + " : " + pszList;

					fprintf(m_fpProt, "%s\n\n", pszHelp);
				}
			}
			// The value error line has the same layout as in SetDataGroup2, built from the index
			// that was found.
			if (iStatus != 0)
			{
				m_bWarnFound = true;
				memset(szDataList, 0, SizeOf(szDataList));
				pszDummy = SR.Resources.LoadString(SR.Resources.P6MSG_E_VALUE);
				while (pszDummy.Length < m_iLenZeile)
					pszDummy += ' ';
				pszHelp = SR.Resources.LoadString(SR.Resources.P6TEXT_ADRESSE);
				sprintf(ref szDataList, "%s : %s %s  %s : %s", pszDummy, pszHelp, pszList,
																			m_pDMod.getFktGrpText(index),
																			m_pDMod.getDescrText(index));
				fprintf(m_fpProt, "%s\n\n", szDataList);
			}

			return p;
		}


		/// <summary>
		/// Maps an external-binding record through MCL_Data4List and writes it by type. Types 2, 6,
		/// 7 and 8 become 16-bit values, types 3 and 5 text, and type 4 a MAC address as text;
		/// types 1, 9, 10 and 11 write nothing.
		/// </summary>
		int SetDataGroup4(byte bDataType, char[] szData, byte bAnz)
		{
			int i;
			int c;
			int iStatus = 0;
			int index;
			int p = 0;
			byte b1, b2, b3, b4;
			byte bTyp, bIdent;
			string pszList = string.Empty; 
			string pszDummy;
			string pszHelp;
			string pszM;
			string s;
			char[] szDataList = new char[TEXTLEN];
			char[] szMac = new char[TEXTLEN];

			_ = SizeOf(szData);

			if (bDataType < 1 || bDataType > MCL_Data4List.Length)
				return p;

			pszList = MCL_Data4List[bDataType - 1];
			pszHelp = pszList;
			Delete(ref pszHelp, 3, 4);
			sprintf(ref szDataList, "%s", pszHelp);
			bTyp = (byte)atoi(szDataList);

			pszHelp = pszList;
			Delete(ref pszHelp, 0, 4);
			sprintf(ref szDataList, "%s", pszHelp);
			bIdent = (byte)atoi(szDataList);


			index = m_pDMod.getMPIndex(bTyp, bIdent);

			if (index != -1)
			{
				switch (bDataType)
				{
					case 1:
					case 9:
					case 10:
					case 11:
						break;
					case 2:                           /* NUShort                        */
						b1 = CharToByte(szData[0]);
						b2 = CharToByte(szData[1]);
						i = b1 + (256 * b2);
						iStatus = m_pDMod.setValue(index, i);
						break;
					case 3:
						iStatus = SetTextMPValue(index, szData);
						break;
					case 4:                           /* MacAdress                      */

						memset(szMac, 0, SizeOf(szMac));
						memset(szDataList, 0, SizeOf(szDataList));
						// The MAC text is built from six payload bytes as two-digit uppercase hex
						// pairs joined by '-'. Example: 0x00, 0x1A, 0x2B, 0x3C, 0x4D, 0x5E give
						// "00-1A-2B-3C-4D-5E". Each formatted pair is trimmed to two chars before
						// it is appended.
						sprintf(ref szMac, "%02X", (int)CharToByte(szData[0]));
						sprintf(ref szDataList, "%2s", szMac);
						s = TrimEndNullChar(szDataList);
						Delete(ref s, 2, s.Length - 2);
						pszM = s;

						for (c = 1; c < 6; c++)
						{
							memset(szMac, 0, SizeOf(szMac));
							memset(szDataList, 0, SizeOf(szDataList));
							sprintf(ref szMac, "%02X", (int)CharToByte(szData[c]));
							sprintf(ref szDataList, "%2s", szMac);
							s = TrimEndNullChar(szDataList);
							Delete(ref s, 0, s.Length - 2);
							pszM += '-' + s;
						}
						sprintf(ref szDataList, "%s", pszM);
						iStatus = SetTextMPValue(index, szDataList);
						break;
					case 5:                           /* DataSet                        */
						iStatus = SetTextMPValue(index, szData);
						break;
					// Four bytes are read, but only the low two form the value, as for the NUShort
					// types.
					case 6:                           /* ConfRev                        */
						b1 = CharToByte(szData[0]);
						b2 = CharToByte(szData[1]);
						b3 = CharToByte(szData[2]);
						b4 = CharToByte(szData[3]);

						i = b1 + (256 * b2);
						iStatus = m_pDMod.setValue(index, i);
						break;
					case 7:                           /* VLanID                         */
						b1 = CharToByte(szData[0]);
						b2 = CharToByte(szData[1]);
						i = b1 + (256 * b2);
						iStatus = m_pDMod.setValue(index, i);
						break;
					case 8:                           /* VLanPrio                       */
						b1 = CharToByte(szData[0]);
						b2 = CharToByte(szData[1]);
						i = b1 + (256 * b2);
						iStatus = m_pDMod.setValue(index, i);
						break;
				}
			}
			else
			{
				// Same placeholder rule as in SetDataGroup3: only entries that do not start with
				// "255.255" are logged as missing.
				if (pszList.IndexOf("255.255", 0) != 0x00)
				{
					m_bWarnFound = true;
					pszDummy = SR.Resources.LoadString(SR.Resources.P6MSG_E_MPA);
					while (pszDummy.Length < m_iLenZeile)
						pszDummy += ' ';
					pszHelp = pszDummy + " : " + pszList;
					fprintf(m_fpProt, "%s\n\n", pszHelp);
				}
			}
			if (iStatus != 0)
			{
				m_bWarnFound = true;
				memset(szDataList, 0, SizeOf(szDataList));
				pszDummy = SR.Resources.LoadString(SR.Resources.P6MSG_E_VALUE);
				while (pszDummy.Length < m_iLenZeile)
					pszDummy += ' ';
				pszHelp = SR.Resources.LoadString(SR.Resources.P6TEXT_ADRESSE);
				sprintf(ref szDataList, "%s : %s %s  %s : %s", pszDummy, pszHelp, pszList,
																			m_pDMod.getFktGrpText(index),
																			m_pDMod.getDescrText(index));
				fprintf(m_fpProt, "%s\n\n", szDataList);
			}
			return p;
		}


		/// <summary>
		/// Maps an input record to the table for input bAnz. Types 2 and 8 are written as 16-bit
		/// values, 3 and 4 as text, and 11 as a converted flag; other types write nothing.
		/// </summary>
		int SetDataGroup5(byte bDataType, char[] szData, byte bAnz)
		{
			int i;
			int iError = 0;
			int index;
			int p = 0;
			byte b1, b2;
			byte bTyp, bIdent;
			string pszList = string.Empty;
			string pszDummy;
			string pszHelp;
			char[] szDataList = new char[TEXTLEN];

			_ = SizeOf(szData);

			if (bDataType < 1 || bDataType > MCL_Data5List1.Length)
				return p;

			// A bAnz outside 1 to 32 matches no case, so pszList stays string.Empty.
			switch (bAnz)
			{
				case 1:
					pszList = MCL_Data5List1[bDataType - 1];
					break;
				case 2:
					pszList = MCL_Data5List2[bDataType - 1];
					break;
				case 3:
					pszList = MCL_Data5List3[bDataType - 1];
					break;
				case 4:
					pszList = MCL_Data5List4[bDataType - 1];
					break;
				case 5:
					pszList = MCL_Data5List5[bDataType - 1];
					break;
				case 6:
					pszList = MCL_Data5List6[bDataType - 1];
					break;
				case 7:
					pszList = MCL_Data5List7[bDataType - 1];
					break;
				case 8:
					pszList = MCL_Data5List8[bDataType - 1];
					break;
				case 9:
					pszList = MCL_Data5List9[bDataType - 1];
					break;
				case 10:
					pszList = MCL_Data5List10[bDataType - 1];
					break;
				case 11:
					pszList = MCL_Data5List11[bDataType - 1];
					break;
				case 12:
					pszList = MCL_Data5List12[bDataType - 1];
					break;
				case 13:
					pszList = MCL_Data5List13[bDataType - 1];
					break;
				case 14:
					pszList = MCL_Data5List14[bDataType - 1];
					break;
				case 15:
					pszList = MCL_Data5List15[bDataType - 1];
					break;
				case 16:
					pszList = MCL_Data5List16[bDataType - 1];
					break;
				case 17:
					pszList = MCL_Data5List17[bDataType - 1];
					break;
				case 18:
					pszList = MCL_Data5List18[bDataType - 1];
					break;
				case 19:
					pszList = MCL_Data5List19[bDataType - 1];
					break;
				case 20:
					pszList = MCL_Data5List20[bDataType - 1];
					break;
				case 21:
					pszList = MCL_Data5List21[bDataType - 1];
					break;
				case 22:
					pszList = MCL_Data5List22[bDataType - 1];
					break;
				case 23:
					pszList = MCL_Data5List23[bDataType - 1];
					break;
				case 24:
					pszList = MCL_Data5List24[bDataType - 1];
					break;
				case 25:
					pszList = MCL_Data5List25[bDataType - 1];
					break;
				case 26:
					pszList = MCL_Data5List26[bDataType - 1];
					break;
				case 27:
					pszList = MCL_Data5List27[bDataType - 1];
					break;
				case 28:
					pszList = MCL_Data5List28[bDataType - 1];
					break;
				case 29:
					pszList = MCL_Data5List29[bDataType - 1];
					break;
				case 30:
					pszList = MCL_Data5List30[bDataType - 1];
					break;
				case 31:
					pszList = MCL_Data5List31[bDataType - 1];
					break;
				case 32:
					pszList = MCL_Data5List32[bDataType - 1];
					break;
			}

			pszHelp = pszList;
			Delete(ref pszHelp, 3, 4);
			sprintf(ref szDataList, "%s", pszHelp);
			bTyp = (byte)atoi(szDataList);

			pszHelp = pszList;
			Delete(ref pszHelp, 0, 4);
			sprintf(ref szDataList, "%s", pszHelp);
			bIdent = (byte)atoi(szDataList);


			index = m_pDMod.getMPIndex(bTyp, bIdent);

			if (index != -1)
			{
				if (bDataType == 2)           /* NUShort */
                {
					memset(szDataList, 0, SizeOf(szDataList));
					b1 = CharToByte(szData[0]);
					b2 = CharToByte(szData[1]);
					// Little-endian as in the other groups, e.g. 0xE8 and 0x03 give 232 + 768 =
					// 1000.
					i = b1 + (256 * b2);
					iError = m_pDMod.setValue(index, i);

				}
				if (bDataType == 3)          /* MCLString */
                {
					iError = SetTextMPValue(index, szData);
				}
				if (bDataType == 4)           /* MCLString */
                {
					iError = SetTextMPValue(index, szData);
				}
				if (bDataType == 8)          /* NUShort  */
                {
					memset(szDataList, 0, SizeOf(szDataList));
					b1 = CharToByte(szData[0]);
					b2 = CharToByte(szData[1]);
					i = b1 + (256 * b2);
					iError = m_pDMod.setValue(index, i);
				}
				// Type 11 is converted only for inputs 1 to 16: an MCL value of 1 becomes 2 and
				// anything else 1, then TeleRecvToTextTabIndex gives the stored value. For inputs
				// 17 to 32 the protocol instead gets a manual-change line with the record's
				// address and texts.
				if (bDataType == 11)       /* NUByte   */
                {
					if (bAnz < 17)
                    {
						memset(szDataList, 0, SizeOf(szDataList));
						b1 = CharToByte(szData[0]);

						if (b1 == 1)
							b1 = 2;
						else
							b1 = 1;

						i = m_pDMod.TeleRecvToTextTabIndex(index, b1);
						iError = m_pDMod.setValue(index, i);
					}
					else
                    {
						m_bWarnFound = true;
						memset(szDataList, 0, SizeOf(szDataList));
						pszDummy = SR.Resources.LoadString(SR.Resources.P6TEXT_CHANGEMANUAL);
						while (pszDummy.Length < m_iLenZeile)
							pszDummy += ' ';
						pszHelp = SR.Resources.LoadString(SR.Resources.P6TEXT_ADRESSE);
						sprintf(ref szDataList, "%s : %s %s  %s : %s", pszDummy, pszHelp, pszList,
																					m_pDMod.getFktGrpText(index),
																					m_pDMod.getDescrText(index));
						fprintf(m_fpProt, "%s\n\n", szDataList);
					}
				}
			}
			else
			{
				// Same placeholder rule as the other groups: a failed lookup is logged only for
				// real addresses.
				if (pszList.IndexOf("255.255", 0) != 0x00)
				{
					m_bWarnFound = true;
					pszDummy = SR.Resources.LoadString(SR.Resources.P6MSG_E_MPA);
					while (pszDummy.Length < m_iLenZeile)
						pszDummy += ' ';
					pszHelp = pszDummy + " : " + pszList;
					fprintf(m_fpProt, "%s\n\n", pszHelp);
				}
			}
			if (iError != 0)
			{
				m_bWarnFound = true;
				memset(szDataList, 0, SizeOf(szDataList));
				pszDummy = SR.Resources.LoadString(SR.Resources.P6MSG_E_VALUE);
				while (pszDummy.Length < m_iLenZeile)
					pszDummy += ' ';
				pszHelp = SR.Resources.LoadString(SR.Resources.P6TEXT_ADRESSE);
				sprintf(ref szDataList, "%s : %s %s  %s : %s", pszDummy, pszHelp, pszList,
																			m_pDMod.getFktGrpText(index),
																			m_pDMod.getDescrText(index));
				fprintf(m_fpProt, "%s\n\n", szDataList);
			}
			return p;
		}


		/// <summary>
		/// Converts a char to its code page 1252 byte by taking the first encoded byte, and returns
		/// 0 if the encoding yields no bytes. Example: 'A' gives 0x41.
		/// </summary>
		private byte CharToByte(char c)
		{
			var res = System.Text.Encoding.GetEncoding(1252).GetBytes(c.ToString());
			if (res == null || res.Length == 0)
				return 0;
			else
				return res[0];
		}


		/// <summary>
		/// Accepts a payload length only if it fits the TEXTLEN buffers and iPos + iLen stays
		/// within the file, where iPos is the position after the record header. Example: with
		/// iFileSize 100 and iPos 95, a length of 5 passes and a length of 6 fails.
		/// </summary>
		private bool IsValidDataLength(int iLen, int iPos, int iFileSize)
		{
			return iLen >= 0 && iLen <= TEXTLEN && iPos + iLen <= iFileSize;
		}


		/// <summary>
		/// Marks the import as warned, writes the format message to the protocol and returns -2 for
		/// FinishReadFile.
		/// </summary>
		private int ReportFormatError()
		{
			m_bWarnFound = true;
			string strText = SR.Resources.LoadString(SR.Resources.P6MSG_E_FILEFORMAT);
			fprintf(m_fpProt, "%s", strText);
			return -2;
		}


		/// <summary>
		/// Same conversion as CharToByte but returned as int, used for the two header bytes after
		/// the marker.
		/// </summary>
		int CharToInt(char c)
		{
			var res = System.Text.Encoding.GetEncoding(1252).GetBytes(c.ToString());
			if (res == null || res.Length == 0)
				return 0;
			else
				return res[0];
		}


		/// <summary>
		/// Accepts every transparent record and changes nothing.
		/// </summary>
		int SetDataGroup6(byte bDataType, char[] szData)
		{
			return 0;
		}


		/// <summary>
		/// Builds a fixed-width text value from the payload up to its first zero char, cut to
		/// TEXTMPLEN chars and padded with blanks up to TEXTMPLEN. Example: "abc" becomes "abc"
		/// followed by TEXTMPLEN - 3 blanks. The chars after TEXTMPLEN in the TEXTLEN buffer stay
		/// zero.
		/// </summary>
		int SetTextMPValue(int iRecNr, char[] szData)
		{
			char[] szDataOut = new char[TEXTLEN];
			int iSize;

			memset(szDataOut, 0, szDataOut.Length);

			iSize = strlen(szData);
			if (iSize > TEXTMPLEN)          // überlange MCL-Textparameter auf
				iSize = TEXTMPLEN;          // Länge TEXTMPLEN begrenzen   
			memcpy(szDataOut, szData, iSize);

			for (int i = iSize; i < TEXTMPLEN; i++)
				szDataOut[i] = ' ';   // Blank auffüllen

			// The data model's result becomes the caller's status, so a non-zero value makes the
			// caller log a value error.
			return m_pDMod.setTextMPValue(iRecNr, szDataOut);
		}


		/// <summary>
		/// Binds the settings document and its data model, and must precede ReadMclFile; it always
		/// returns 0.
		/// </summary>
		public int Setup(CP6SettingsDoc pSettingsDoc)
		{
			m_pSettingsDoc = pSettingsDoc;
			m_pDMod = pSettingsDoc.GetDataModel();

			return 0;
		}

	}
}
