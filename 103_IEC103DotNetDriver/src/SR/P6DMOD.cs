/*
 * Loads a device data model file (.sr1) and parameter files, keeps their tables in memory, and
 * answers questions about each MP by its record number. readDMod must run first. It fills the
 * descriptor, selection, configuration, menu, acknowledge and MMI-text tables, then builds the
 * per-MP value slots, logic tables and text-MP slots that most other methods index by record
 * number. readParameter matches parameter-file records to MPs by their X/Y address and converts
 * telegram values into internal values; writeParameter converts them back. The text methods turn
 * internal values into display strings, using descriptor flags, the DP type from getDPTyp and the
 * language in m_iSprache.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

using IEC103DotNetDriver.Module;

namespace IEC103DotNetDriver.SR
{
	#region datType2
	public class P6DMOD {
        /// <summary>
        /// Record count of m_pMPDescrTab. Every recNr-based method checks 0 &lt;= recNr &lt; this
        /// value, and m_pParamWert is created with the same length, so one record number addresses
        /// both arrays.
        /// </summary>
        private UInt16 m_wAnzMPDescr;              // Anzahl MP-Beschreibungen
        private UInt16 m_wAnzAuswahlTab;                    // Anzahl Auswahltabellen-Einträge
        private UInt16 m_wAnzKonfigTab;                     // Anzahl Konfigurationstabellen-Einträge
        private UInt16 m_wAnzMenuTab;                       // Anzahl Menü-Einträge
        private UInt16 m_wAnzQuitTab;                       // Anzahl Quittier-Einträge
        private UInt16 m_wAnzBitListTab;              // Anzahl Bitlist-Einträge
        private UInt16 m_wAnzMWListTab;               // Anzahl Messwertliste-Einträge
        private UInt16 m_wAnzMMITextTab;                    // Anzahl MMI-Texte
        private UInt16 m_wAnzMPLogikTab;                    // Anzahl der Logik-Tabellen
        private UInt16 m_wAnzMPControl;                     // Anzahl der Punkte mit Steuerrecht (Kap. 8)
        private UInt16 m_wAnzTextMPTab;                     // Anzahl der MP-Texte

        /// <summary>
        /// Descriptor records, one per MP, filled by readDMod from block type 10. An MP's record
        /// number is its position in this array, and every other table refers to MPs by that
        /// position.
        /// </summary>
        private TMPDescrTab[] m_pMPDescrTab;                // MP-Beschreibung
        /// <summary>
        /// Entries from block type 20. MPs of the selection types point into this table with a
        /// value between their TabStart and TabEnd. Telegram values are looked up through TlgrSend
        /// and TlgrRecv.
        /// </summary>
        private TAuswahlTab[] m_pAuswahlTab;                // Auswahltabelle
        /// <summary>
        /// Entries from block type 30. Each entry's Index field is the record number of an MP, and
        /// the configuration values and logic links point to MPs through it.
        /// </summary>
        private TKonfigTab[] m_pKonfigTab;                  // Konfigurationstabelle
        /// <summary>
        /// One table per logic MP (DP types 4, 5 and 9), in the order of m_pwLogikTabList. Each
        /// table holds anzItems parallel entries: configuration-table indices in aIndex and
        /// operators in aOp.
        /// </summary>
        private TLogikTab[] m_pLogikTab;                    // Tabelle der Logikverknüpfungen

        private TMenuTab[] m_pMenuTab;                      // Menütabelle
        private TQuitTab[] m_pQuitTab;                      // Quittiertabelle
        private TBitListTab[] m_pBitListTab;                // Bitlisttabelle
        private TMWListTab[] m_pMWListTab;                  // Messwertlisttabelle
        private TMMITextTab[] m_pMMITextTab;                // MMI-Texttabelle
        private TTextMPTab[] m_pTextMPTab;                    // Texte von MPs
        /// <summary>
        /// Current value and undef flag for each MP, in the same order as m_pMPDescrTab. readDMod
        /// creates the array, sets every value to its default and sets every undef flag to 1.
        /// </summary>
        private TParamWert[] m_pParamWert;           // Parameterwert

        /// <summary>
        /// Maps a logic-table position to the record number of its MP. It is filled in ascending
        /// record order, and getLogikTabIndex searches it linearly to turn a record number into
        /// that position.
        /// </summary>
        private UInt16[] m_pwLogikTabList = null;           // Liste der m_pLogikTab-Indices

        /// <summary>
        /// Header texts that readDMod takes from the device and file comments. m_szCountryCode
        /// selects the regional encoding for German texts and the language character in the
        /// expected file name.
        /// </summary>
        private char[] m_szDModVersion = new char[Parameters.ADRTEXTLEN + 1];   // Datenmodell-Version laut Formular DECL_DMOD
        private char[] m_szGeraeteTyp = new char[Parameters.ADRTEXTLEN + 1];   // Gerätetyp laut Formular DECL_DMOD
        private char[] m_szHersteller = new char[Parameters.ADRTEXTLEN + 1];   // Hersteller laut Formular DECL_DMOD
        private char[] m_szDModRev = new char[Parameters.ADRTEXTLEN + 1];   // Datenmodell-Revision laut Formular COMMENT_FILE
        private char[] m_szCountryCode = new char[Parameters.ADRTEXTLEN + 1];   // Ländercode laut Formular COMMENT_FILE
        private char[] m_szDModDatum = new char[Parameters.ADRTEXTLEN + 1];   // Datenmodell-Herstellungsdatum laut Formular COMMENT_FILE
        /// <summary>
        /// Shared work buffer of the set*Text methods. Each call overwrites it, so two of those
        /// calls must not run at the same time on one instance.
        /// </summary>
        private char[] m_szTemp = new char[Parameters.BUFSIZ];   // Arbeitspuffer für Texte

        /// <summary>
        /// Language used whenever a method receives a negative language argument. readDMod and
        /// setLanguage change it.
        /// </summary>
        private int m_iSprache;          // Texte in der Menüsprache holen
        /// <summary>
        /// Set by readDMod from the device type text. It chooses special rules in TeleSendToIntern
        /// and isGrpAktiv.
        /// </summary>
        private int m_iProductRange;     // Baureihe
        /// <summary>
        /// Record numbers that readDMod finds with getMPIndex from fixed X/Y addresses in
        /// Parameters, or -1 when no descriptor has that address. The value texts show these MPs'
        /// descriptions in place of a group reference.
        /// </summary>
        private int m_iIndexMPA_60_00;   // Index des MP, der die Fkt.Gruppe 60.00 freigibt.
        private int m_iIndexMPA_61_00;   // Index des MP, der die Fkt.Gruppe 61.00 freigibt.
        /// <summary>
        /// When true, service-info MPs count as hidden and are received only in the cases
        /// isMPToReceive lists. setHideServiceFlag changes it.
        /// </summary>
        private Boolean m_bHideServiceMP;// Ausblenden von SERVICE-INFO's

		/// <summary>
		/// Record number of the MP at address Parameters.XY_FREIGABE. readDMod looks it up for
		/// every product range except P20, where it stays -1.
		/// </summary>
		private int m_iIndexMPAChangeEnable; // Index des MP, der die Freigabe der Parameter enthält.

        /// <summary>
        /// Texts inside data model records are decoded with this fixed single-byte code page. One
        /// byte gives one character, so byte offsets and character counts in the records agree.
        /// </summary>
        public static Encoding GetReferenceEncoding()
        {
            return Encoding.GetEncoding(1252);
        }

        /// <summary>
        /// Parses the header country code and maps it through GetEncoding. German texts are passed
        /// through this encoding before they are returned.
        /// </summary>
        public Encoding GetRegionalLanguageEncoding()
        {
            return GetEncoding(atoi(m_szCountryCode));
        }

        /// <summary>
        /// Maps a numeric country code to a Windows code page, in the groups the case comments
        /// name. Unlisted codes get code page 0, which the .NET library treats as its default
        /// encoding.
        /// </summary>
        public static Encoding GetEncoding(int countryCode)
        {
            switch (countryCode)
            {
                // Latin1-Europe (1252)
                case 49:
                case 44:
                case 33:
                case 34:
                case 39:
                case 45:
                case 46:
                case 47:
                case 31:
                case 32:
                case 351:
                case 358:
                    return Encoding.GetEncoding(1252);

                // Latin 2 (Europa Central)
                case 36:
                case 40:
                case 48:
                case 385:
                case 386:
                case 420:
                    return Encoding.GetEncoding(1250);

                // Kyrillic (Russland & Co.)
                case 7:
                case 359:
                case 380:
                    return Encoding.GetEncoding(1251);

                // chinese
                case 86:
                    return Encoding.GetEncoding(950);
                    
                // Turkish
                case 90:
                    return Encoding.GetEncoding(1254);
                    
                // Greek
                case 30:
                    return Encoding.GetEncoding(1253);
                    
                default:
                    return Encoding.GetEncoding(0);
            }
        }

        /// <summary>
        /// Labels for the DP type numbers returned by getDPTyp, indexed by that number. 1 is an
        /// analog setting, 2 and 3 pick one entry of the selection or configuration table, 4, 5 and
        /// 9 are the logic types that own logic tables, 6 and 7 are event values, 8 is single
        /// resettable and 10 is the bit stream. writeMPDescr prints these labels.
        /// </summary>
        private string[] DPTypes = {
									"Unzulässiger Typ",
            "Analoger Einstellwert",
									"Auswahltabelle 1 aus n",
									"Konfigurationstabelle 1 aus n",
									"m aus n",
									"Programmierbare Logik",
									"Ereignismesswert, analog",
									"Ereignismesswert, Tabelle",
									"Einzelrückstellbar",
            "Programmierbare Logik für DNP",
            "Bitstream",
            "0"
								   };



		// Standardkonstruktor
		public P6DMOD()
		{
            // Defaults before any file is read: German texts, unknown product range, all three
            // special MP indices unknown (-1), and service MPs hidden.
            m_iSprache = Parameters.DMTEXT_DEUTSCH;
            m_iProductRange = Parameters.PRODUCTRANGE_UNKNOWN;
			m_iIndexMPAChangeEnable = -1;
            m_iIndexMPA_60_00 = -1;
            m_iIndexMPA_61_00 = -1;
            m_bHideServiceMP = true;
		}

		/*******************************************************************************

			getBasedDModName : Liest die Datei-Namenbasis des Datenmodells

			Rückgabewert: DLL-Fehlercode

			Parameter:
				szFilename		Dateiname des Datenmodells
				szDModName		Geladener Dateiname
				countryCode      Land-ID

		*******************************************************************************/
        public static int getBasedDModName(string szFileName, ref char[] szDModName, int countryCode = 0)
        // szFileName[1 .. 1024] muss belegt sein!
        // szDModName[1 .. 13] muss vom Aufrufer belegt sein.
		{
			// Builds the expected data model file name from a file's header. It reads version,
			// device type, revision and country code, forms the name with
			// makeHeaderInfoToDModName, then writes the language character into it. A non-zero
			// code from readParamInfo is returned unchanged.
			int r;
            char[] szDModVersion = new char[Parameters.SHORTBUFLEN];
            char[] szGeraeteTyp = new char[Parameters.SHORTBUFLEN];
            char[] szDModRev = new char[Parameters.SHORTBUFLEN];
            char[] szCountryCode = new char[Parameters.SHORTBUFLEN];

            // The result starts empty, so a failing header read leaves no stale name in the
            // caller's buffer.
            szDModName[0] = '\0';

            // Datenmodell lesen
            r = readParamInfo(szFileName, ref szDModVersion, ref szGeraeteTyp, ref szDModRev, ref szCountryCode);
            if (r != 0)
                return r;

            // The name still carries the placeholder '0' at index 6; setDModNameLanguage below
            // replaces it.
            makeHeaderInfoToDModName(szDModVersion, szGeraeteTyp, szDModRev, ref szDModName);// g804v23_.sr1 anlegen

            // A positive countryCode overrides the code stored in the file. For example,
            // countryCode 33 sits at index 2 of CountryCodesArray, so index 6 of the name becomes
            // '2'.
            int languageCode;
            // language-Code in den Dateinamen einbauen wenn gefordert
            if (countryCode > 0)
                languageCode = getLanguageCode(countryCode);
            else
                languageCode = getLanguageCode(Convert.ToInt32(new string(szCountryCode)));

            // An unknown country (-1 from getLanguageCode) falls back to language 0, the first
            // entry of CountryCodesArray.
            if (languageCode < 0)
                languageCode = 0;

            setDModNameLanguage(languageCode, ref szDModName);

			return 0;
		}

	    /// <summary>
	    /// Returns the record number of the MP whose selection switches this MP's function group,
	    /// as stored in the descriptor. An invalid recNr gives 0.
	    /// </summary>
	    internal UInt16 getSWKonfigMP(int recNr)
	    {
            if (recNr < 0 || recNr >= m_wAnzMPDescr)
                return 0;

            return (UInt16)m_pMPDescrTab[recNr].SWKonfigMP;
	    }

		/*******************************************************************************

			setDModNameLanguage : Language-Code an den Datenmodell-Namen anhängen

			Rückgabewert: 0 oder -1 bei Fehler

			Parameter:
				nCode           Language-Code
				szDModName		Datenmodell-Dateiname

				Diese Funktion setzt an Stelle 7 des Dateinamens eine Zeichen-Repräsentation
				des Languagecodes.
		
		*******************************************************************************/
        private static int setDModNameLanguage(int nCode, ref char[] szDModName)
		{
			// Works on the name without directory and extension, after trimming with
			// CBinFile.trimmingTable. It replaces the character at index 6 with
			// numberToChar(nCode) and rebuilds the path. For example, 'gab12303.v41' with nCode 12
			// becomes 'gab123c3.v41'.
			var filePath = new String(szDModName).Trim(CBinFile.trimmingTable);
			var pureFileName = Path.GetFileNameWithoutExtension(filePath);

            char[] charArray = pureFileName.ToCharArray();
			charArray[6] = numberToChar(nCode);
			String newFileName = new string(charArray);

			// A code outside 0..35 makes numberToChar return Char.MaxValue. The method then
			// returns -1 and leaves szDModName as it was.
			if (charArray.Length >= 6 && charArray[6] != Char.MaxValue)
			{
                var directory = Path.GetDirectoryName(filePath); //Directory only
                var ext = Path.GetExtension(filePath); //Voranstehendes Datei-Extension-Trennzeichen ist im Ergebnis berücksichtigt

				filePath = $"{directory}{newFileName}{ext}";

                // The new name is padded with '\0' up to the old buffer length, so the caller
                // keeps a buffer of the same size.
                szDModName = filePath.PadRight(szDModName.Length, '\0').ToCharArray();

				return 0;
			}

			return -1;
		}

        /// <summary>
        /// Linear search of CountryCodesArray. The position found is the language code that goes
        /// into file names through numberToChar: for example, 49 at position 0 gives '0' and 30 at
        /// position 23 gives 'n'. The loop stops at the trailing 0, so 0 itself and unknown codes
        /// give -1. Reordering the array would change the names expected for existing files.
        /// </summary>
        internal static int getLanguageCode(int nCountryCode)
        {
            int i;
            
            for(i = 0; CountryCodesArray[i] != 0; i++)
            {
                if (CountryCodesArray[i] == nCountryCode)
                    return i;
            }
            return -1;
        }

        /// <summary>
        /// Reverse of getLanguageCode: the language code is an array position. The last position
        /// holds the 0 that ends the array.
        /// </summary>
        internal static int getCountryCode(int nLanguageCode)
        {
            int size = CountryCodesArray.Length;
            if (nLanguageCode < size)
                return CountryCodesArray[nLanguageCode];
            else
                return -1;
        }

		/*******************************************************************************

			makeHeaderInfoToDModName : Erstellt den Datenmodell-Dateinamen

			Rückgabewert: keiner

			Parameter:
				szDModVersion		Datenmodell-Version
				szGeraeteTyp		Gerätetyp
				szDModRev			Datenmodell-Revision
				szDModName			erstellter Dateiname

		*******************************************************************************/
        public static void makeHeaderInfoToDModName(char[] szDModVersion, char[] szGeraeteTyp,  char[] szDModRev, ref char[] szDModName)
        {
            // Temporäre Character-Tabellen zum Erstellen des Dateinamens (.sr1)
            char[] tempName = new char[Parameters.SHORTBUFLEN];
            // Builds a 12-character lower-case name from these parts, in order: 'g'; device type
            // characters 0, 1, 3, 4 and 5 (index 2 is skipped); a '0' language placeholder; the
            // revision character; '.'; and three version characters. For example, device type 'AB
            // 123', revision '3' and version 'V41' give 'gab12303.v41'. The file name check in
            // readDMod relies on this layout.
            int i;

            // Konstruiert aus Daten aus der Datenmodell-Version, Gerätetyp und Datenmodell-Revision den Datenmodell-Namen
            tempName[0] = 'g';

            tempName[1] = szGeraeteTyp[0];
            tempName[2] = szGeraeteTyp[1];
            tempName[3] = szGeraeteTyp[3];
            tempName[4] = szGeraeteTyp[4];
            tempName[5] = szGeraeteTyp[5];
            tempName[6] = '0'; // Platzhalter für den Language-Code

            // A revision of 0, or one above 35 that fits no single character, is replaced by
            // Parameters.DMODREV. For example, revision '7' gives '7' and revision '12' gives 'c'.
            i = NativeMethods.atoi(szDModRev);
            if ((i == 0) || (numberToChar(i) == UInt16.MaxValue))
                i = Parameters.DMODREV;
            tempName[7] = numberToChar(i);

            tempName[8] = '.';
            tempName[9] = szDModVersion[0];
            tempName[10] = szDModVersion[1];
            tempName[11] = szDModVersion[2];
            
            // Terminator right after the 12 name characters.
            tempName[12] = '\0';

            // Lower case matches the lower-cased file name that readDMod builds before comparing.
            _strlwr(ref tempName);

            // A null target lets a caller run the construction without receiving the name.
            if (szDModName != null)
                NativeMethods.strcpy(szDModName, tempName);
        }

        /// <summary>
        /// Lower-cases through string.ToLower, which uses the current culture, and replaces the
        /// caller's array reference with a new array.
        /// </summary>
        private static void _strlwr(ref char[] szTempName)
        {
            string temp = new string(szTempName);
            temp = temp.ToLower();
            szTempName = temp.ToCharArray();
        }

        /*******************************************************************************

			numberToChar : Wandelt Integer- in Char-Wert um

			Rückgabewert: Resultierender Char-Wert

			Parameter:
				i		zu wandelnde Integer-Zahl

		*******************************************************************************/
        private static char numberToChar(int i)
		{
			// Maps 0..9 to '0'..'9' and 10..35 to 'a'..'z'; for example, 12 gives 'c'. Any other
			// number gives Char.MaxValue, which callers test as the error marker.
			if ((i < 0) || (i > 35))
				return Char.MaxValue;
			char c;
			// Ziffern 0..9 oder Buchstaben a..z
			if (i > 9)
				c = (char)(i + 97 - 10);
			else
				c = (char)(i + 48);

			return c;
		}

		/*******************************************************************************

			charToNumber : Wandelt Character in Integer-Wert um

			Rückgabewert: Ziffernmässige Repräsentation des Chars

			Parameter:
				ch		zu wandelnder Char

		*******************************************************************************/
        public static int charToNumber(char ch)
		{
			// Inverse of numberToChar, ignoring case. '7' gives 7, and 'C' and 'c' both give 12. A
			// character that is neither a letter nor a digit gives -1.
			if(!Char.IsLetterOrDigit(ch))
				return -1;
			int i = Char.ToLower(ch);
			if (i > 96)
				i -= 87;
			else
				i -= 48;

			return i;
		}

		/*******************************************************************************

			readParamInfo : Datenmodell-Headerdaten auslesen

			Rückgabewert: DLL-Fehlercode

			Parameter:
				szFilename		Dateiname des Datenmodells
				szDModVersion		Version des Datenmodells lt. Formular DECL_DMOD
				szGeraeteTyp		Gerätetyp lt Formular DECL_DMOD
				szDModStructRev		Revision der Datenmodell-Struktur lt. Formular DECL_DMOD
				szCountryCode		Ländercode lt. Formular COMMENT_FILE
				
		*******************************************************************************/
		public static int readParamInfo(string szFileName, ref char[] szDModVersion, ref char[] szGeraeteTyp,  ref char[] szDModStructRev,  ref char[] szCountryCode)
		{
			// Reads only the header of a data model file. Once the checksum passes, the first
			// Pascal string is skipped. The second is split as the device comment into version,
			// device type and structure revision. The third is split as the file comment for the
			// country code. Fields nobody needs go into one shared discard buffer.
			int r;

			char[] szTempBuf = new char[Parameters.BUFLEN];

			CBinFile cb = new CBinFile(szFileName);
			// A failing checksum returns its code before the file is opened.
			r = cb.checksum();
			if (r != 0)
				return r;

			if (cb.openFileRead() != 0) 
				return -1;

			cb.readPascalString(ref szTempBuf);

			cb.readPascalString(ref szTempBuf);
			char[] notUsedString = null;
			cb.splitDeviceComment(	szTempBuf, ref szDModVersion, ref notUsedString, ref notUsedString,
									ref notUsedString, ref notUsedString, ref notUsedString, ref szGeraeteTyp, 
									ref notUsedString, ref notUsedString, ref szDModStructRev);
 
			// Passing a null country buffer skips reading the third string.
			if (szCountryCode != null)
			{
				cb.readPascalString(ref szTempBuf);
				cb.splitFileComment(	szTempBuf, ref notUsedString, ref notUsedString, ref notUsedString, 
										ref notUsedString, ref szCountryCode);
			}
			cb.closeFile();

			return 0;
		}

		/*******************************************************************************

			getAnzMP : Anzahl geladener MPs zurückliefern

			Rückgabewert: Anzahl (int)

		*******************************************************************************/
		internal int getAnzMP()
		{
			// Number of descriptor records read by readDMod, and the upper bound for every record
			// number.
			return m_wAnzMPDescr;
		}

		/*******************************************************************************

			getValue : gibt Value des MP mit der Record-Nr. recNr zurück

			Rückgabewert: Wert des MP, 0 bei ungültiger Recordnummer

			Parameter:
				recNr		Recordnummer des MP
			
		*******************************************************************************/
		internal int getValue(int recNr)
		{
			// Returns the stored internal value whether or not its undef flag is set. Callers
			// check isValueDef separately.
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return 0;

            return m_pParamWert[recNr].wert;
		}

		/*******************************************************************************

			isValueDef : Liefert true, wenn der Wert des MP definiert ist.

			Rückgabewert: true/false

			Parameter:
				recNr		Recordnummer des MP
						
		*******************************************************************************/
		internal bool isValueDef(int recNr)
		{
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return false;

			// undef is a byte, and any non-zero value means undefined. readDMod starts every MP at
			// 1, and only a parameter file, setValue or setValueDef clears it.
			return !Convert.ToBoolean(m_pParamWert[recNr].undef);
		}

		internal bool isValueDef(UInt32 recNr)
		{
			return isValueDef((int)recNr);
		}

		/*******************************************************************************

			getAnzTextMPTab : Anzahl der TextMP-IDs in der entspr. Tabelle zurückgeben

			Rückgabewert: Anzahl (int)

		*******************************************************************************/
		internal int getAnzTextMPTab()
		{
			return m_wAnzTextMPTab;
		}

		/*******************************************************************************

			getTextMPTab : Liefert den Text des durch den Textindex ausgewählten MP

			Rückgabewert: DLL-Errorcode

			Parameter:
				index		Index in der Textmp-Tabelle
				szText		Puffer

		*******************************************************************************/
		internal int getTextMPTab(int index, ref char[] szText)
		{
			// Copies exactly TEXTMPLEN characters, so szText must have at least that many
			// elements.
			if ((index < 0) || (index >= m_wAnzTextMPTab) || (szText == null))
				return -1;
			Array.Copy(m_pTextMPTab[index].text, szText, Parameters.TEXTMPLEN);
			
			return 0;
		}

		internal int getAnzLogikTab()
	    {
			return m_wAnzMPLogikTab;
	    }

        /// <summary>
        /// Maps a record number to its position in m_pLogikTab. Only DP types 4, 5 and 9 own logic
        /// tables; every other type, and an invalid recNr, gives -1.
        /// </summary>
        internal int getLogikTabIndex(int recNr)
        {
            if (recNr < 0 || recNr >= m_wAnzMPDescr)
                return -1;

            int i, index;

            ushort wDPTyp = getDPTyp(recNr);
            if (wDPTyp != 5 && wDPTyp != 4 && wDPTyp != 9) 
                return -1;

            index = -1;
            // Linear search in m_pwLogikTabList. Every logic accessor pays for this search on each
            // call.
            for (i = 0; i < m_wAnzMPLogikTab; i++)
            {
                if (m_pwLogikTabList[i] == recNr)
                {
                    index = i;
                    break;
                }
            }

            return index;
        }

        /// <summary>
        /// Derives the DP type, an index into DPTypes, mainly from the descriptor's AdrTyp. For
        /// address types not listed, it falls back to RecvDT, the table bounds and VarTyp. The
        /// result decides conversion, checking and text output throughout the class.
        /// </summary>
        internal ushort getDPTyp(int recNr)
        {
            if (recNr < 0 || recNr >= m_wAnzMPDescr)
                return 0;

            ushort AdrTyp = m_pMPDescrTab[recNr].AdrTyp;

            switch (AdrTyp)
            {
                case 1:
                case 11:
                case 14:
                    return 1;
                case 2:
                case 3:
                case 5:
                case 6:
                case 7:
                case 8:
                case 10:
                case 12:
                case 13:
                    return 2;
                case 4:
                case 22:
                    return 3;
                case 19:
                    return 4;
                case 20:
                    return 5;
                case 9:
                // Event values: with no table range (both bounds 0xffff) the value is analog (6);
                // otherwise it indexes the selection table (7).
                case 17:
                    if ((getTabStart(recNr) == 0xffff) && (getTabEnd(recNr) == 0xffff))
                        return 6;
                    return 7;
                case 23:
                case 25:
                case 27:
                    return 8;
                // AdrTyp 40 gives DP type 11, the text MPs that readDMod links to m_pTextMPTab.
                case 40:
                    return 11;
                // AdrTyp 60 gives the bit stream type 10.
                case 60:
                    return 10;
                // Address types not listed above are decided in steps: RecvDT 4 reuses the
                // event-value rule, no table range means an analog setting, and otherwise VarTyp
                // decides. For example, VarTyp 8 gives the configuration type 3 and VarTyp 64 the
                // logic type 9.
                default:
                    {
                        // Nicht in der Sendetabelle Geführte
                        if (m_pMPDescrTab[recNr].RecvDT == 4)
                        {
                            if ((getTabStart(recNr) == 0xffff) && (getTabEnd(recNr) == 0xffff))
                                return 6;
                            else
                                return 7;
                        }
                        else if ((m_pMPDescrTab[recNr].TabStart == 0xffff) && (m_pMPDescrTab[recNr].TabEnd == 0xffff)) // Analogwert
                            return 1;
                        else    // Nach Typ
                        {
                            ushort wVarTyp = m_pMPDescrTab[recNr].VarTyp;
                            switch (wVarTyp)
                            {
                                case 1:
                                case 2:
                                    return 2;
                                case 8:
                                    return 3;
                                case 16:
                                    return 5;
                                case 32:
                                    return 4;
                                case 64:
                                    return 9;
                                default:
                                    return 0;       // UNDEF
                            }
                        }
                    }
            }
        }

		/*******************************************************************************

			getTabEnd : Liefert das Ende der Auswahltabelle des MP der Recordnummer recNr
			Bemerkung : Für Datentypen ohne Auswahltabelle wird 0xffff geliefert

			Rückgabewert: Tabellenende

			Parameter:
				recNr			Recordnummer des MP

		*******************************************************************************/
        internal int getTabEnd(int recNr)
        {
            // An invalid recNr gives 0xffff, the same value that marks 'no table' in a descriptor.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return 0xffff;

            return m_pMPDescrTab[recNr].TabEnd;
        }

		/*******************************************************************************

			getTabStart : Liefert den Start der Auswahltabelle des MP der Recordnummer recNr
			Bemerkung : Für Datentypen ohne Auswahltabelle wird 0xffff geliefert

			Rückgabewert: Tabellenstart

			Parameter:
				recNr			Recordnummer des MP

		*******************************************************************************/
		internal int getTabStart(int recNr)
		{
			// Same rules as getTabEnd, for the first index of the MP's table range.
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return 0xffff;

			return m_pMPDescrTab[recNr].TabStart;
		}

		/*******************************************************************************

			getAnzLogikVkn : Liefert die Anzahl der Logikverknüpfungen (Länge des Logikfeldes)
			des MP mit der Recordnummer recNr

			Bemerkung : Ist die Anzahl der Logikverkn. gleich 0, so wurde vorher noch nie eine 
					    Wert für den entsprechenden MP gesetzt.
			Rückgabewert: Anzahl, -1 bei Fehler

			Parameter:
				recNr		Recordnummer des MP
		*******************************************************************************/
		internal int getAnzLogikVkn(int recNr)
		{
			// Gives -1 both for an invalid or non-logic MP and for a logic MP whose table position
			// is missing. 0 means the table exists but holds no links, as after readDMod or
			// deleteLogikTab.
			int index = getLogikTabIndex(recNr);

			if (index < 0)
				return -1;

			return m_pLogikTab[index].anzItems;
		}

		/*******************************************************************************

			getLogikVkn : Liefert einen Eintrag der Logikverknüpfungstabelle

			Rückgabewert: Am entspr. Index in der Logiktabelle stehender Wert

			Parameter:
				recNr		Recordnummer des MP
				nr			Stelle in der Logiktabelle

		*******************************************************************************/
		internal UInt16 getLogikVkn(int recNr, int nr)
		{
			// Returns the configuration-table index of link nr. It gives 0xffff for a non-logic
			// MP, for nr at or past anzItems, and when the link arrays are null after
			// deleteLogikTab.
			int index = getLogikTabIndex(recNr), iAnz;
			if (index < 0)
				return 0xffff;

			iAnz = m_pLogikTab[index].anzItems;
			if (nr >= iAnz)
				return 0xffff;

			if (m_pLogikTab[index].aIndex == null || m_pLogikTab[index].aOp == null)
				return 0xffff;

			return m_pLogikTab[index].aIndex[nr];
		}

		/*******************************************************************************

			getLogikOp : Liefert einen Operator der Logiktabelle.

			Rückgabewert: Operator.

			Parameter:
				recNr		Recordnummer des MP
				nr			Stelle im Logikverknüpfungstabellen-Array

		*******************************************************************************/
		internal Byte getLogikOp(int recNr, int nr)
		{
			// Same checks as getLogikVkn, with 0xff as the error value. The operators stored here
			// are the single-bit values 2 to 128 that setLogikTab accepts.
			int index = getLogikTabIndex(recNr), iAnz;
			if (index < 0)
				return 0xff;

			iAnz = m_pLogikTab[index].anzItems;
			if (nr >= iAnz)
				return 0xff;

			if (m_pLogikTab[index].aIndex == null || m_pLogikTab[index].aOp == null)
				return 0xff;

			return m_pLogikTab[index].aOp[nr];
		}

		/*******************************************************************************

			readDMod : Datenmodell lesen

			Rückgabewert: DLL-Fehlercode

			Parameter:
					szName		Name des Datenmodells (.sr1-Datei)
					iSprache	Sprache zum Lesen der Texte
		*******************************************************************************/
		internal int readDMod(string szName, UInt16 iSprache)
		{
			// Reads with the file name check switched on.
			return readDMod(szName, iSprache, true);
		}

	    internal int readDMod(string szName, UInt16 iSprache, Boolean validateFileName)
	    {
	        // Loads a data model file into this instance, in this order: store the language, check
	        // the file name, verify the checksum, read and split the three header strings, check
	        // the name against the header, set the product range, read the table blocks, and
	        // finally derive the special MP indices, value slots, logic tables and text MPs.
	        // Returns 0 on success. Errors are -4 or -5 for a name that does not fit, -1 when the
	        // file cannot be opened, the checksum code, -3 for an allocation error and -6 for
	        // missing tables.
	        int h;
            int i, z1, iErr;
            Byte iType;
            UInt16 ziAnz, ziLength, iIndex, wLenCopy, wtz, wDPTyp;
	        char[] szTempBuf = new char[Parameters.BUFLEN];
	        char[] szZeitpunkt = new char[Parameters.TEXTLEN];
	        char[] szZCS = new char[Parameters.TEXTLEN];				
	        char[] szDateiZCS = new char[Parameters.TEXTLEN];
	        long lFileSize;				
	        string szFileName;
	        byte[] dataBuffer;

            m_iSprache = iSprache;

			CBinFile cb = new CBinFile();
			try
			{

				// Only the name part is checked, lower-cased, so the directory and the case of the
				// name do not matter.
				szFileName = Path.GetFileName(szName);
				szFileName = szFileName.ToLower();

				// Dateiname (.sr1) prüfen
				if (validateFileName == true)
				{
					// The name must look like the output of makeHeaderInfoToDModName: 12
					// characters, 'g' first and '.' at index 8. Its revision character at index 7
					// must decode to Parameters.DMODREV. For example, 'gab12303.v41' passes only
					// when DMODREV is 3.
					if ((szFileName.Length != 12) || (szFileName[0] != 'g') || (szFileName[8] != '.'))
						return -4;
					i = charToNumber(szFileName[7]);
					if (i != Parameters.DMODREV)
						return -4;
				}

                cb.setFileName(szName);
                // The checksum is verified before any parsing, so a damaged file returns its code
                // without touching the tables.
                h = cb.checksum();
                if (h != 0)
                    return h;

                // The size bounds the block loop below.
                lFileSize = cb.getFileSize();

                if (cb.openFileRead() != 0)
                    return -1;

                // Header lesen
                cb.readPascalString(ref szZeitpunkt); // Variante
                // The second and third strings carry the device comment and the file comment; the
                // first is read only to move past it.
                cb.readPascalString(ref szZCS); // 1.Kommentar + Checkinfo
                cb.readPascalString(ref szDateiZCS); // 2.Kommentar + Checkinfo

                char[] notUsedString = null;
                cb.splitDeviceComment(szZCS, ref m_szDModVersion, ref notUsedString, ref notUsedString, 
                                        ref notUsedString, ref notUsedString, ref notUsedString, ref m_szGeraeteTyp,
                                        ref notUsedString, ref m_szHersteller, ref notUsedString); // 1.Kommentar + Checkinfo
                cb.splitFileComment(szDateiZCS, ref m_szDModRev, ref notUsedString, ref m_szDModDatum, 
                                        ref notUsedString, ref m_szCountryCode); // 2.Kommentar + Checkinfo

                // Language code for the name check: the position of the header country code in
                // CountryCodesArray, or -1 when the code is unknown.
                h = getLanguageCode(atoi(m_szCountryCode));

                makeHeaderInfoToDModName(m_szDModVersion, m_szGeraeteTyp, m_szDModRev, ref szTempBuf); // g801v041.sr1 anlegen

                // With an unknown country (h = -1), numberToChar gives Char.MaxValue and
                // setDModNameLanguage returns -1, so the placeholder '0' stays. Only names with
                // '0' at index 6 then pass the check below.
                setDModNameLanguage(h, ref szTempBuf);

                if (validateFileName == true)
                {
                    // A name that differs from the header-built one, ignoring case, gives -5. This
                    // ties the file name to the file's contents.
                    if (string.Compare(szFileName, new string(szTempBuf), true) != 0)
                        return -5;
                }

                // Product range from the device type text. An 'X' or 'x' at index 1 makes index 4
                // decide ('2' gives P20, '3' gives P30); otherwise index 5 decides ('1' gives
                // PG89, '2' gives PG88). Any other character gives PRODUCTRANGE_UNKNOWN.
                if (m_szGeraeteTyp[1] == 'X' || m_szGeraeteTyp[1] == 'x')
                {
                    switch (m_szGeraeteTyp[4])
                    {
                        case '2':
                            m_iProductRange = Parameters.PRODUCTRANGE_P20;
                            break;
                        case '3':
                            m_iProductRange = Parameters.PRODUCTRANGE_P30;
                            break;
                        default:
                            m_iProductRange = Parameters.PRODUCTRANGE_UNKNOWN;
                            break;
                    }
                }
                else
                {
                    switch (m_szGeraeteTyp[5])
                    {
                        case '1':
                            m_iProductRange = Parameters.PRODUCTRANGE_PG89;
                            break;
                        case '2':
                            m_iProductRange = Parameters.PRODUCTRANGE_PG88;
                            break;
                        default:
                            m_iProductRange = Parameters.PRODUCTRANGE_UNKNOWN;
                            break;
                    }
                }
                // Five listed PG89 device types are narrowed to PRODUCTRANGE_PG89_8BIT. isGrpAktiv
                // and TeleSendToIntern treat both PG89 values alike.
                if (m_iProductRange == Parameters.PRODUCTRANGE_PG89)
                {
                    if
                        (
                            strcmp(m_szGeraeteTyp, "PK 341") == 0
                            || strcmp(m_szGeraeteTyp, "PS 421") == 0
                            || strcmp(m_szGeraeteTyp, "PS 431") == 0
                            || strcmp(m_szGeraeteTyp, "PS 451") == 0
                            || strcmp(m_szGeraeteTyp, "PU 321") == 0
                        )
                    {
                        m_iProductRange = Parameters.PRODUCTRANGE_PG89_8BIT;
                    }
                }

                // Shared record buffer. It starts at 512 bytes and is replaced by a larger one
                // when a block's record length exceeds it.
                wtz = 512;              // 512byte Lesepuffer anlegen
                dataBuffer = new byte[wtz];
                if (dataBuffer == null)
                    return -3;

                iErr = 0;
                // Each block starts with a type byte, a 16-bit record count and a 16-bit record
                // length. Each record is read whole into dataBuffer and parsed into the table for
                // that type.
                do
                {
                    cb.readBytes(out iType); // Datentyp auslesen
                    cb.readBytes(out ziAnz); // Anzahl auslesen
                    cb.readBytes(out ziLength); // Satzlaenge auslesen
                    switch (iType)
                    {
                        case 10:	// MP-Beschreibungen
                            // A second block of the same type would replace the earlier table and
                            // its count.
                            m_wAnzMPDescr = ziAnz;
                            m_pMPDescrTab = new TMPDescrTab[m_wAnzMPDescr];

                            // The buffer only grows, so one allocation serves every later block
                            // with records of equal or smaller length.
                            if (ziLength > wtz)
                            {
                                wtz = ziLength;
                                dataBuffer = new byte[wtz];
                            }

                            if ((m_pMPDescrTab == null) || (dataBuffer == null))
                                iErr = -3;
                            else
                            {
                                iIndex = TMPDescrTab.SizeOf;
                                wLenCopy = (ziLength > iIndex) ? iIndex : ziLength;

                                memset(m_pMPDescrTab, 0, m_wAnzMPDescr);
                                memset(dataBuffer, 0, wtz);
                                for (i = 0; i < m_wAnzMPDescr; i++)
                                {
                                    // Each read takes the full record length from the file, even
                                    // when the parser uses fewer bytes, so the file position lands
                                    // on the next record.
                                    cb.readBytes(ref dataBuffer, ziLength); // Eintrag 'i' auslesen in tempbuffer

                                    memmove(out m_pMPDescrTab[i], dataBuffer, wLenCopy); // komplettes Element 'i' holen
                                }
                            }
                            break;

                        case 20:	// Auswahltabellen
                            // Selection entries, read like the descriptors with their own record
                            // parser.
                            m_wAnzAuswahlTab = ziAnz;
                            m_pAuswahlTab = new TAuswahlTab[m_wAnzAuswahlTab];

                            if (ziLength > wtz)
                            {
                                wtz = ziLength;
                                dataBuffer = new byte[wtz];
                            }

                            if ((m_pAuswahlTab == null) || (dataBuffer == null))
                                iErr = -3;
                            else
                            {
                                iIndex = TAuswahlTab.SizeOf;
                                wLenCopy = (ziLength > iIndex) ? iIndex : ziLength;

                                memset(m_pAuswahlTab, 0, m_wAnzAuswahlTab);
                                memset(dataBuffer, 0, wtz);
                                for (i = 0; i < m_wAnzAuswahlTab; i++)
                                {
                                    cb.readBytes(ref dataBuffer, ziLength);

                                    memmove(out m_pAuswahlTab[i], dataBuffer, wLenCopy);
                                }
                            }
                            break;

                        case 30:	// Konfigurationstabellen
                            // Configuration entries: send and receive telegram values and the
                            // target MP's record number.
                            m_wAnzKonfigTab = ziAnz;
                            m_pKonfigTab = new TKonfigTab[m_wAnzKonfigTab];

                            if (ziLength > wtz)
                            {
                                wtz = ziLength;
                                dataBuffer = new byte[wtz];
                            }

                            if ((m_pKonfigTab == null) || (dataBuffer == null))
                                iErr = -3;
                            else
                            {
                                iIndex = TKonfigTab.SizeOf;
                                wLenCopy = (ziLength > iIndex) ? iIndex : ziLength;

                                memset(m_pKonfigTab, 0, m_wAnzKonfigTab);
                                memset(dataBuffer, 0, wtz);
                                for (i = 0; i < m_wAnzKonfigTab; i++)
                                {
                                    cb.readBytes(ref dataBuffer, ziLength);

                                    memmove(out m_pKonfigTab[i], dataBuffer, wLenCopy);
                                }
                            }
                            break;

                        case 40:	// Menütabelle
                            // Menu entries: chapter number, both texts and the MP record range
                            // they list.
                            m_wAnzMenuTab = ziAnz;
                            m_pMenuTab = new TMenuTab[m_wAnzMenuTab];

                            if (ziLength > wtz)
                            {
                                wtz = ziLength;
                                dataBuffer = new byte[wtz];
                            }

                            if ((m_pMenuTab == null) || (dataBuffer == null))
                                iErr = -3;
                            else
                            {
                                iIndex = TMenuTab.SizeOf;
                                wLenCopy = (ziLength > iIndex) ? iIndex : ziLength;

                                memset(m_pMenuTab, 0, m_wAnzMenuTab);
                                memset(dataBuffer, 0, wtz);
                                for (i = 0; i < m_wAnzMenuTab; i++)
                                {
                                    cb.readBytes(ref dataBuffer, ziLength);

                                    memmove(out m_pMenuTab[i], dataBuffer, wLenCopy);
                                }

                                // Zwischenraum in den Texten '\0' einfügen
                                memmove(m_pMenuTab[0].textDE, (20), m_pMenuTab[0].textDE, 0, 20);
                                m_pMenuTab[0].textDE[40] = '\0';

                                memmove(m_pMenuTab[0].textEN, (20), m_pMenuTab[0].textEN, 0, 20);
                                m_pMenuTab[0].textEN[40] = '\0';
                            }
                            break;

                        case 80:	// Quittiertabelle
                            // Acknowledge entries: an address word and an index word each.
                            m_wAnzQuitTab = ziAnz;
                            m_pQuitTab = new TQuitTab[m_wAnzQuitTab];

                            if (ziLength > wtz)
                            {
                                wtz = ziLength;
                                dataBuffer = new byte[wtz];
                            }

                            if ((m_pQuitTab == null) || (dataBuffer == null))
                                iErr = -3;
                            else
                            {
                                iIndex = TQuitTab.SizeOf;
                                wLenCopy = (ziLength > iIndex) ? iIndex : ziLength;

                                memset(m_pQuitTab, 0, m_wAnzQuitTab);
                                memset(dataBuffer, 0, wtz);
                                for (i = 0; i < m_wAnzQuitTab; i++)
                                {
                                    cb.readBytes(ref dataBuffer, ziLength);

                                    memmove(out m_pQuitTab[i], dataBuffer, wLenCopy);
                                }
                            }
                            break;

                        case 120:	// MMI-Texttabelle
                            // MMI texts give the fixed messages of the value texts and the
                            // operator names of getLogikOpText; their numbering follows the file.
                            m_wAnzMMITextTab = ziAnz;
                            m_pMMITextTab = new TMMITextTab[m_wAnzMMITextTab];

                            if (ziLength > wtz)
                            {
                                wtz = ziLength;
                                dataBuffer = new byte[wtz];
                            }

                            if ((m_pMMITextTab == null) || (dataBuffer == null))
                                iErr = -3;
                            else
                            {
                                iIndex = TMMITextTab.SizeOf;
                                wLenCopy = (ziLength > iIndex) ? iIndex : ziLength;

                                memset(m_pMMITextTab, 0, m_wAnzMMITextTab);
                                memset(dataBuffer, 0, wtz);
                                for (i = 0; i < m_wAnzMMITextTab; i++)
                                {
                                    cb.readBytes(ref dataBuffer, ziLength);

                                    memmove(out m_pMMITextTab[i], dataBuffer, wLenCopy);
                                }
                            }
                            break;

                        case 90:	// Bitlisttabelle
                            // Bit list entries: an index word and an identification byte each.
                            // This block may be absent.
                            m_wAnzBitListTab = ziAnz;
                            m_pBitListTab = new TBitListTab[m_wAnzBitListTab];

                            if (ziLength > wtz)
                            {
                                wtz = ziLength;
                                dataBuffer = new byte[wtz];
                            }

                            if ((m_pBitListTab == null) || (dataBuffer == null))
                                iErr = -3;
                            else
                            {
                                iIndex = TBitListTab.SizeOf;
                                wLenCopy = (ziLength > iIndex) ? iIndex : ziLength;

                                memset(m_pBitListTab, 0, m_wAnzBitListTab);
                                memset(dataBuffer, 0, wtz);
                                for (i = 0; i < m_wAnzBitListTab; i++)
                                {
                                    cb.readBytes(ref dataBuffer, ziLength);

                                    memmove(out m_pBitListTab[i], dataBuffer, wLenCopy);
                                }
                            }
                            break;

                        case 100:	// Messwertlisttabelle
                            // Measured-value list entries: an index word each. This block may be
                            // absent.
                            m_wAnzMWListTab = ziAnz;
                            m_pMWListTab = new TMWListTab[m_wAnzMWListTab];

                            if (ziLength > wtz)
                            {
                                wtz = ziLength;
                                dataBuffer = new byte[wtz];
                            }

                            if ((m_pMWListTab == null) || (dataBuffer == null))
                                iErr = -3;
                            else
                            {
                                iIndex = TMWListTab.SizeOf;
                                wLenCopy = (ziLength > iIndex) ? iIndex : ziLength;

                                memset(m_pMWListTab, 0, m_wAnzMWListTab);
                                memset(dataBuffer, 0, wtz);
                                for (i = 0; i < m_wAnzMWListTab; i++)
                                {
                                    cb.readBytes(ref dataBuffer, ziLength);

                                    memmove(out m_pMWListTab[i], dataBuffer, wLenCopy);
                                }
                            }
                            break;

                        default:	/* unbekannt, überspringen */
                            // Unknown block types are skipped as count times record length bytes,
                            // so extra block types in a file do not stop loading.
                            cb.setFilePos(ziAnz * ziLength);
                            break;
                    }
                }
                while (!(cb.getFileError()) && (cb.getFilePos() < lFileSize - 4) && (iErr == 0));

                if (dataBuffer != null)
                    dataBuffer = null;

                if (iErr != 0)
                    return iErr;

                // The descriptor, selection, configuration, menu, acknowledge and MMI-text blocks
                // are required. The bit list and measured-value list blocks may be absent, which
                // leaves their arrays null.
                if ((m_pMPDescrTab == null) || (m_pAuswahlTab == null) || (m_pKonfigTab == null) || (m_pMenuTab == null) ||
                    (m_pQuitTab == null) || (m_pMMITextTab == null))
                    return -6; // Speicher, Parameterset
                
                // Special MPs by fixed address; each stays -1 when no descriptor carries that
                // address. HIBYTE and LOBYTE split the 16-bit constant into the X and Y parts that
                // getMPIndex compares.
                if (m_iProductRange != Parameters.PRODUCTRANGE_P20)
                    m_iIndexMPAChangeEnable = getMPIndex(NativeMethods.HIBYTE(Parameters.XY_FREIGABE), NativeMethods.LOBYTE(Parameters.XY_FREIGABE));
                m_iIndexMPA_60_00 = getMPIndex(NativeMethods.HIBYTE(Parameters.XY_OHNEFKT1), NativeMethods.LOBYTE(Parameters.XY_OHNEFKT1));
                m_iIndexMPA_61_00 = getMPIndex(NativeMethods.HIBYTE(Parameters.XY_OHNEFKT2), NativeMethods.LOBYTE(Parameters.XY_OHNEFKT2));

                // Anzahl der MPs mit Steuerrecht (Kap 8) ermitteln
                m_wAnzMPControl = 0;
                // Counts visible MPs whose Control bit 0 is set. The count is not redone when
                // setHideServiceFlag later changes visibility.
                for (i = 0; i < m_wAnzMPDescr; i++)
                {
                    if (isMPControl(i) && !isMPHidden(i))
                        ++m_wAnzMPControl;
                }

                m_pParamWert = new TParamWert[m_wAnzMPDescr];

                if (m_pParamWert == null)
                    return -3;

                // Every MP starts at its default value with undef set, so values that a later
                // parameter file does not supply read as undefined.
                for (i = 0; i < m_wAnzMPDescr; i++)
                {
                    m_pParamWert[i] = new TParamWert();
                    // Parameter 'undef' Initialisierung
                    m_pParamWert[i].wert = (Int32)getDefaultValue(i);
                    m_pParamWert[i].undef = 1;
                }

                // Anzahl Logik-/Text-Tabellen
                m_wAnzMPLogikTab = 0;
                m_wAnzTextMPTab = 0;
                for (i = 0; i < m_wAnzMPDescr; i++)
                {
                    wDPTyp = this.getDPTyp(i);
                    switch (wDPTyp)
                    {
                        case 5:
                        case 4:
                        case 9:
                            ++m_wAnzMPLogikTab;
                            break;
                        case 11:
                            ++m_wAnzTextMPTab;
                            break;
                    }
                }

                m_pwLogikTabList = new UInt16[m_wAnzMPLogikTab];
                if (m_pwLogikTabList == null)
                    return -3;
                z1 = 0;
                // The second pass records the MP of each logic table in ascending record order.
                // Position z1 in m_pwLogikTabList becomes that MP's logic-table index.
                for (i = 0; i < m_wAnzMPDescr; i++)
                {
                    wDPTyp = this.getDPTyp(i);
                    switch (wDPTyp)
                    {
                        case 5:
                        case 4:
                        case 9:
                            if (z1 < m_wAnzMPLogikTab)
                            {
                                m_pwLogikTabList[z1] = (UInt16)i;
                                ++z1;
                            }
                            break;
                    }
                }

                // Anzahl Logik-Tabellen
                m_pLogikTab = new TLogikTab[m_wAnzMPLogikTab];
                if (m_pLogikTab == null)
                    return -3;
                // Logic tables start with no links; readParameter or createLogikTab fills them.
                for (i = 0; i < m_wAnzMPLogikTab; i++)
                {
                    m_pLogikTab[i] = new TLogikTab();
                    m_pLogikTab[i].anzItems = 0;
                    m_pLogikTab[i].aIndex = null;
                    m_pLogikTab[i].aOp = null;
                }

                // Text-MP's berücksichtigen
                m_pTextMPTab = new TTextMPTab[(int)m_wAnzTextMPTab];
                if (m_pTextMPTab == null)
                    return -3;
                z1 = 0;
                // Each text MP stores its text slot number as its value, with undef cleared; the
                // third text MP, for example, gets 2. Its first text is the English
                // selection-table text at the descriptor's GrundWert index, up to TEXTMPLEN
                // characters.
                for (i = 0; i < m_wAnzMPDescr; i++)
                {
                    if (getDPTyp(i) == 11)
                    {
                        m_pParamWert[i].wert = (Int32)z1;
                        m_pParamWert[i].undef = 0;
                        m_pTextMPTab[z1] = new TTextMPTab();
                        NativeMethods.strncpy(m_pTextMPTab[z1].text, this.getAuswahlTabText(m_pMPDescrTab[i].GrundWert, (int)Parameters.DMTEXT_ENGLISCH), Parameters.TEXTMPLEN);
                        ++z1;
                    }
                }
			}
			finally
			{
                // Runs on every return from the try block, including the early error returns, so
                // the file never stays open.
                cb.closeFile();
            }

            return 0;
        }

        private int strcmp(char[] strDestination, String strSource)
	    {
            return NativeMethods.strcmp(strDestination, strSource);
        }

        private int atoi(char[] value)
	    {
            return NativeMethods.atoi(value);
        }

		/*******************************************************************************

			getAnzAuswahlTab : Anzahl Auswahltabelleneinträge zurückliefern

			Rückgabewert: Anzahl  UInt16

		*******************************************************************************/
		internal UInt16 getAnzAuswahlTab()
		{
			return m_wAnzAuswahlTab;
		}

		/*******************************************************************************

			getAuswahlTabText : Auswahltabellentext zurückliefern

			Rückgabewert: Text als char[]
			Bemerkung : bei Misserfolg ist der zurückgelieferte String leer

			Parameter:
				index	Index in der Auswahltabelle
				iSprache Abrufsprache (falls Negativ wird immer die ausgewählte gewählt)

		*******************************************************************************/

        internal char[] getAuswahlTabText(UInt16 index, int iSprache)
		{
			// Widens the index and uses the int overload.
			return getAuswahlTabText((int)index, iSprache);
		}

		internal char[] getAuswahlTabText(int index, int iSprache)
	    {
	        // An index outside the table gives an empty array. A negative language means
	        // m_iSprache.
	        if ((index < 0) || (index >= m_wAnzAuswahlTab))
                return "".ToCharArray();
			if (iSprache < 0)
				iSprache = this.m_iSprache;

			// German text goes through NativeMethods' encoding-converting copy, with the regional
			// encoding of the header country code as target and code page 1252 as source. English
			// text is returned as stored, as the table's own array, so changes to the result
			// change the table.
			if (iSprache == Parameters.DMTEXT_DEUTSCH)
			{
                char[] DeText = new char[m_pAuswahlTab[index].TextDE.Length];
                NativeMethods.strcpyWithEncodingConversion(DeText, this.GetRegionalLanguageEncoding(), m_pAuswahlTab[index].TextDE, P6DMOD.GetReferenceEncoding());
                return DeText;
			}
            return m_pAuswahlTab[index].TextEN;
	    }

	    internal string getAuswahlTabText(int index)
	    {
	        // String form for the current language, passed through NativeMethods.TrimEndNullChar.
	        return NativeMethods.TrimEndNullChar(getAuswahlTabText((UInt16) index, -1));
	    }

		/*******************************************************************************

			setAuswahlTabText : setzt den Auswahltabellentext

			Rückgabewert: 0 oder -1 bei Fehler

			Parameter:
						index
						szText Text
						iSprache


		*******************************************************************************/
        internal int setAuswahlTabText(int index, string szText, int iSprache)
		{
			// Texts longer than TABTEXTLEN and invalid indices give -1. A negative language means
			// m_iSprache.
			if ((index < 0) || (index >= m_wAnzAuswahlTab) || (szText.Length > Parameters.TABTEXTLEN))
				return -1;

			if (iSprache < 0)
				iSprache = m_iSprache;

			// The text goes through the shared work buffer m_szTemp before being copied.
			NativeMethods.strcpy(m_szTemp, szText);
			while(m_szTemp.Length < Parameters.TABTEXTLEN)
                NativeMethods.strcat(ref m_szTemp, " ");

			// Only the German slot is written, TABTEXTLEN characters. Any other language returns 0
			// without a change.
			if (iSprache == Parameters.DMTEXT_DEUTSCH)
                NativeMethods.memmove(m_pAuswahlTab[index].TextDE, m_szTemp, Parameters.TABTEXTLEN);

			return 0;
		}

        /*******************************************************************************

            getDefaultValue : Liefert die Default-Einstellung eines MP zurück

            Rückgabewert: Defaultwert

            Parameter:
                recNr		 Recordnummer des MP

        *******************************************************************************/
        internal int getDefaultValue(int recNr)
        {
            // Default used for initial values and for rejected values. Address types 31 to 37
            // start at their table start index; all others use the stored GrundWert.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return 0;

            ushort AdrType = m_pMPDescrTab[recNr].AdrTyp;

            if (AdrType >= 31 && AdrType <= 37)
                return (int)m_pMPDescrTab[recNr].TabStart;

            int Wert;
            if (getMPATyp(recNr) == 4)
                Wert = Convert.ToInt32(m_pMPDescrTab[recNr].GrundWert);
            else
                Wert = m_pMPDescrTab[recNr].GrundWert;

            return Wert;
        }

        /****************************************************************/
        /*		 setDefaultValue                                      */
        /*                                                              */
        /* Diese Funktion setzt den Defaultwert eines MPs.              */
        /*                                                              */
        /****************************************************************/
        internal int setDefaultValue(int recNr, int lwert)
        {
            // Stores only the low 16 bits: 70000 is stored as 4464, and -1 as 65535.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return -1;

            m_pMPDescrTab[recNr].GrundWert = (UInt16)lwert;

            return 0;
        }

        /*******************************************************************************

            getMPATyp :	gibt den Variablentyp des MP zurück

            Rückgabewert: Variablentyp, 0 falls unbekannt

            Parameter:
                recNr		 Recordnummer des MP

        *******************************************************************************/
        internal UInt16 getMPATyp(int recNr)
        {
            // Accepts only the single-bit VarTyp values 1 to 128 and returns them unchanged; a
            // combination such as 3 gives 0. getMin, getMax and the conversions treat 1 as
            // unsigned 16-bit, 2 as signed 16-bit and 4 as 32-bit.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return 0;

            switch (m_pMPDescrTab[recNr].VarTyp)
            {
                case 1:
                    return 1;
                case 2:
                    return 2;
                case 4:
                    return 4;
                case 8:
                    return 8;
                case 16:
                    return 16;
                case 32:
                    return 32;
                case 64:
                    return 64;
                case 128:
                    return 128;
                default:
                    return 0;
            }
        }

		/*******************************************************************************

			isMPHidden : Liefert true, wenn der MP nicht angezeigt wird.
			Bemerkung: Ab P6 kann auch ein Master.MP unsichtbar sein, was jedoch
			seinen Zustand nicht beeinflußt.

			Rückgabewert: TrueFalse (BOOL)

			Parameter:
				recNr		Recordnummer des MP

		*******************************************************************************/
	    public Boolean isMPHidden(int recNr)
	    {
	        // An MP is hidden when any of these holds: bit 4096 is set in its KF1HiWord; its
	        // special number is 23 or 24; it is a service-info MP while m_bHideServiceMP is set;
	        // or the MP named by its SWKonfigMP has bit 4096 set. The MP's value is not consulted;
	        // isMPHiddenByMaster covers hiding by value.
	        UInt16 masterRecNr;
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return false;
			// unsichtbar?

            // eindeutiges Unsichtbarkeitssymbol
			if ((m_pMPDescrTab[recNr].KF1HiWord & 4096) != 0)
				return true;

            // letzte 2 WDH-Eintraege ausschliessen
			if (getSondNr(recNr) == 23)
				return true;
			if (getSondNr(recNr) == 24)
				return true;

			if (m_bHideServiceMP && isMPServiceInfo(recNr))
				return true;

			// Wird der Punkt von der Software ausgeblendet?
			masterRecNr = m_pMPDescrTab[recNr].SWKonfigMP;
			// SWKonfigMP 0xffff, or any other number outside the table, skips the master check.
			if (masterRecNr < m_wAnzMPDescr)
			{
				if ((m_pMPDescrTab[masterRecNr].KF1HiWord & 4096) != 0)
					return true;
			}

			return false;
	    }

        private Boolean isMPServiceInfo(int recNr)
        {
            UInt16 Flags;
            if (recNr < 0 || recNr >= m_wAnzMPDescr)
                return false;

            // Service info is bit 64 of the descriptor's Flags.
            Flags = m_pMPDescrTab[recNr].Flags;

            if (Convert.ToBoolean(Flags & 64))
                return true;

            return false;
        }

        internal Boolean isMPReadOnly(int recNr)
        {
            UInt16 AttribReadWrite;

            if (recNr < 0 || recNr >= m_wAnzMPDescr)
                return false;

            // Read-only is bit 0 of AttribReadWrite.
            AttribReadWrite = m_pMPDescrTab[recNr].AttribReadWrite;

            if (Convert.ToBoolean(AttribReadWrite & 1))
                return true;

            return false;
        }

        internal Boolean isMPReadOnlyFPC(int recNr)
        {
            UInt16 AttribReadWrite;

            if (recNr < 0 || recNr >= m_wAnzMPDescr)
                return false;

            // Bit 15 (32768) of AttribReadWrite, checked apart from the plain read-only bit.
            // isMPToSend excludes MPs with either bit set.
            AttribReadWrite = m_pMPDescrTab[recNr].AttribReadWrite;

            if (Convert.ToBoolean(AttribReadWrite & 32768))
                return true;

            return false;
        }

        internal UInt16 getSondNr(int recNr)
        {
            // An invalid recNr gives 0xffff, which matches none of the special numbers tested
            // elsewhere. The value texts rely on this when they look at recNr + 1 past the last
            // record.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return 0xffff;

            return m_pMPDescrTab[recNr].SondNr;
        }

		/*******************************************************************************

			isMPControl : Liefert true, wenn der MP Steuerrecht hat.

			Rückgabewert: TrueFalse (BOOL)

			Parameter:
				recNr		Recordnummer des MP

		*******************************************************************************/
        internal Boolean isMPControl(int recNr)
        {
            UInt16 Control;

            // Bit 0 of Control. readDMod counts the visible MPs with this bit into
            // m_wAnzMPControl.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return false;

            Control = m_pMPDescrTab[recNr].Control;

            if (Convert.ToBoolean(Control & 1))
                return true;

            return false;
        }

		/*******************************************************************************

			getMPIndex : Liefert den Index des MP der VOB-Adresse vobX und vobY

			Rückgabewert: Index des MP oder -1 falls nichts gefunden wurde

			Parameter:
				vobX		VOB-X-Adresse
				vobY		VOB-Y-Adresse

		*******************************************************************************/
		public int getMPIndex(Byte vobX, Byte vobY)
		{
			// Full search starting at record 0.
			return getMPIndex(vobX, vobY, 0);
		}

		private int getMPIndex(Byte vobX, Byte vobY, int lastMPIndex)
		{
			// Searches from lastMPIndex to the end, then from 0 up to lastMPIndex, and returns the
			// first descriptor with both addresses. readParameter passes the previous hit plus
			// one, so a file in record order finds each MP at the first try. For example, with a
			// previous hit at 41 the search starts at 42 and wraps only when the address lies
			// before it. A start of -1 + 1, or any start out of range, begins at 0.
			if ((lastMPIndex < 0) || (lastMPIndex >= m_wAnzMPDescr))
				lastMPIndex = 0;

			for (int i = lastMPIndex; i < m_wAnzMPDescr; i++)
			{
				if ( (m_pMPDescrTab[i].VobX == vobX) && (m_pMPDescrTab[i].VobY == vobY) )
					return i;
			}

            for (int i = 0; i < lastMPIndex; i++)
            {
                if ((m_pMPDescrTab[i].VobX == vobX) && (m_pMPDescrTab[i].VobY == vobY))
                    return i;
            }

			return -1;
		}

        /// <summary>
        /// Copies array and assignes the copy member.
        /// </summary>
        private void memmove(out TMWListTab nTab, byte[] pByteBuf, ushort wLenCopy)
        {
            nTab = new TMWListTab();
            int idx = 0;
            // Only the first word of the record is parsed.
            nTab.wIndex = GetWordValue(pByteBuf, ref idx);
        }

        /// <summary>
        /// Copies array and assignes the copy member.
        /// </summary>
        private void memmove(out TBitListTab nTab, byte[] pByteBuf, ushort wLenCopy)
        {
            nTab = new TBitListTab();
            int idx = 0;
            nTab.wIndex = GetWordValue(pByteBuf, ref idx);
            // Index word followed by the identification byte.
            nTab.byteKennung = GetByteValue(pByteBuf, ref idx);
        }

        /// <summary>
        /// Copies array and assignes the copy member.
        /// </summary>
        private void memmove(out TMMITextTab nTab, byte[] pByteBuf, ushort wLenCopy)
        {
            nTab = new TMMITextTab();
            int idx = 0;
            // Both texts at their fixed lengths, German first; the lengths come from the array
            // sizes that TMMITextTab creates.
            nTab.textDE = GetCharArray(pByteBuf, ref idx, nTab.textDE.Length);
            nTab.textEN = GetCharArray(pByteBuf, ref idx, nTab.textEN.Length);
        }

        /// <summary>
        /// Copies array and assignes the copy member.
        /// </summary>
        private void memmove(out TQuitTab nTab, byte[] pByteBuf, ushort wLenCopy)
        {
            nTab = new TQuitTab();
            int idx = 0;
            // Address word, then index word.
            nTab.wAdr = GetWordValue(pByteBuf, ref idx);
            nTab.wIndex = GetWordValue(pByteBuf, ref idx);
        }

        /// <summary>
        /// Copies array.
        /// </summary>
        private void memmove(char[] arrayDst, int idxDst, char[] arraySrc, int idxSrc, int length)
        {
            // Copies length characters from arraySrc at idxSrc to arrayDst at idxDst. Array.Copy
            // handles overlapping ranges in one array as if through a temporary copy, which the
            // in-place copy of menu entry 0 needs.
            Array.Copy(arraySrc, idxSrc, arrayDst, idxDst, length);
        }

        /// <summary>
        /// Copies array and assignes the copy member.
        /// </summary>
        private void memmove(out TMenuTab nTab, byte[] pByteBuf, ushort wLenCopy)
        {
            nTab = new TMenuTab();
            int idx = 0;
            // Menu record layout in file order: chapter number, German text, English text, then
            // the first-MP, last-MP and menu-id words. The text lengths come from the array sizes
            // that TMenuTab creates.
            nTab.kapNr = GetCharArray(pByteBuf, ref idx, nTab.kapNr.Length);
            nTab.textDE = GetCharArray(pByteBuf, ref idx, nTab.textDE.Length);
            nTab.textEN = GetCharArray(pByteBuf, ref idx, nTab.textEN.Length);
            nTab.firstMP = GetWordValue(pByteBuf, ref idx);
            nTab.lastMP = GetWordValue(pByteBuf, ref idx);
            nTab.menuId = GetWordValue(pByteBuf, ref idx);
        }

        /// <summary>
        /// Copies array and assignes the copy member.
        /// </summary>
        private void memmove(out TKonfigTab nTab, byte[] pByteBuf, ushort wLenCopy)
        {
            nTab = new TKonfigTab();
            int idx = 0;
            // Configuration record layout: send telegram value, receive telegram value, and the
            // record number of the target MP.
            nTab.TlgrSend = GetWordValue(pByteBuf, ref idx);
            nTab.TlgrRecv = GetWordValue(pByteBuf, ref idx);
            nTab.Index = GetWordValue(pByteBuf, ref idx);
        }

        /// <summary>
        /// Copies array and assignes the copy member.
        /// </summary>
        private void memmove(out TAuswahlTab nTab, byte[] pByteBuf, ushort wLenCopy)
        {
            nTab = new TAuswahlTab();
            int idx = 0;
            // Selection record layout in file order: send and receive telegram values, MP text,
            // German text, internal send and receive values, English text.
            nTab.TlgrSend = GetWordValue(pByteBuf, ref idx);
            nTab.TlgrRecv = GetWordValue(pByteBuf, ref idx);
            nTab.MPText = GetCharArray(pByteBuf, ref idx, nTab.MPText.Length);
            nTab.TextDE = GetCharArray(pByteBuf, ref idx, nTab.TextDE.Length);
            nTab.IntSend = GetWordValue(pByteBuf, ref idx);
            nTab.IntRecv = GetWordValue(pByteBuf, ref idx);
            nTab.TextEN = GetCharArray(pByteBuf, ref idx, nTab.TextEN.Length);
        }

        /// <summary>
        /// Copies array and assignes the copy member.
        /// </summary>
        private void memmove(out TMPDescrTab nTab, byte[] pByteBuf, ushort wLenCopy)
        {
            nTab = new TMPDescrTab();
            // Field order here is the descriptor record layout in the file. Each GetByteValue
            // advances one byte, each GetWordValue two, and each GetCharArray the length of the
            // array that TMPDescrTab creates. The writing overload below must keep the same order,
            // because setDefaultValueExt parses a record with this method and writes it back with
            // that one.
            int offset = 0;

            nTab.INFin = GetByteValue(pByteBuf, ref offset);
            nTab.TYPin = GetByteValue(pByteBuf, ref offset);

            nTab.INFout = GetByteValue(pByteBuf, ref offset);
            nTab.TYPout = GetByteValue(pByteBuf, ref offset);

            nTab.VobX = GetByteValue(pByteBuf, ref offset);
            nTab.VobY = GetByteValue(pByteBuf, ref offset);

            nTab.KF1HiWord = GetWordValue(pByteBuf, ref offset);
            nTab.KF1LoWord = GetWordValue(pByteBuf, ref offset);

            nTab.Nachkomma = GetByteValue(pByteBuf, ref offset);
            nTab.GrundWert = GetWordValue(pByteBuf, ref offset);

            nTab.GrpTextDE = GetCharArray(pByteBuf, ref offset, nTab.GrpTextDE.Length);
            nTab.Min = GetWordValue(pByteBuf, ref offset);
            nTab.Max = GetWordValue(pByteBuf, ref offset);

            nTab.VobOff = GetWordValue(pByteBuf, ref offset);
            nTab.VobMult = GetWordValue(pByteBuf, ref offset);
            nTab.TlgrOff = GetWordValue(pByteBuf, ref offset);
            nTab.TlgrMult = GetWordValue(pByteBuf, ref offset);
            nTab.RecvAT = GetByteValue(pByteBuf, ref offset);
            nTab.RecvDT = GetByteValue(pByteBuf, ref offset);
            nTab.SendDT = GetByteValue(pByteBuf, ref offset);
            nTab.ReadDT = GetByteValue(pByteBuf, ref offset);
            nTab.VobMultInc = GetWordValue(pByteBuf, ref offset);

            nTab.Control = GetByteValue(pByteBuf, ref offset);
            nTab.ReserveFlags = GetWordValue(pByteBuf, ref offset);

            nTab.VarTyp = GetByteValue(pByteBuf, ref offset);
            nTab.AttribReadWrite = GetWordValue(pByteBuf, ref offset);

            nTab.MaxMausN = GetByteValue(pByteBuf, ref offset);
            nTab.SondNr = GetWordValue(pByteBuf, ref offset);

            nTab.SponTyp = GetByteValue(pByteBuf, ref offset);
            nTab.MldgDT = GetByteValue(pByteBuf, ref offset);
            nTab.MldgAT = GetByteValue(pByteBuf, ref offset);
            nTab.SendAT = GetByteValue(pByteBuf, ref offset);
            nTab.TlgrTyp = GetByteValue(pByteBuf, ref offset);

            nTab.KF2HiWord = GetWordValue(pByteBuf, ref offset);
            nTab.KF2LoWord = GetWordValue(pByteBuf, ref offset);

            nTab.GrpTextEN = GetCharArray(pByteBuf, ref offset, nTab.GrpTextEN.Length);

            nTab.EinheitDE = GetCharArray(pByteBuf, ref offset, nTab.EinheitDE.Length);
            nTab.EinheitEN = GetCharArray(pByteBuf, ref offset, nTab.EinheitEN.Length);

            nTab.MarkeTyp = GetByteValue(pByteBuf, ref offset);
            nTab.MarkeInf = GetByteValue(pByteBuf, ref offset);

            nTab.VarPuf = GetByteValue(pByteBuf, ref offset);
            nTab.AdrTyp = GetByteValue(pByteBuf, ref offset);

            nTab.Flags = GetWordValue(pByteBuf, ref offset);

            nTab.TabStart = GetWordValue(pByteBuf, ref offset);
            nTab.TabEnd = GetWordValue(pByteBuf, ref offset);
            nTab.VarIndex = GetWordValue(pByteBuf, ref offset);

            nTab.XFlagIndex = GetWordValue(pByteBuf, ref offset);
            nTab.ParSatzIndex = GetWordValue(pByteBuf, ref offset);
            nTab.QuitIndex = GetWordValue(pByteBuf, ref offset);
            nTab.UrsMP = GetWordValue(pByteBuf, ref offset);

            nTab.MasterMP = GetWordValue(pByteBuf, ref offset);
            nTab.SWKonfigMP = GetWordValue(pByteBuf, ref offset);
            nTab.SonderMP = GetWordValue(pByteBuf, ref offset);
            nTab.MasterMPinv = GetWordValue(pByteBuf, ref offset);
        }

        //character handling functions

        /// <summary>
        /// Copies the member into the array.
        /// </summary>
        private void memmove(byte[] pByteBuf, TMPDescrTab nTab, ushort wLenCopy)
        {
            // Serialises a descriptor in exactly the order the reading overload parses it. A field
            // added to one overload must be added to the other at the same place.
            int offset = 0;

            SetByteValue(pByteBuf, nTab.INFin, ref offset);
            SetByteValue(pByteBuf, nTab.TYPin, ref offset);

            SetByteValue(pByteBuf, nTab.INFout, ref offset);
            SetByteValue(pByteBuf, nTab.TYPout, ref offset);

            SetByteValue(pByteBuf, nTab.VobX, ref offset);
            SetByteValue(pByteBuf, nTab.VobY, ref offset);

            SetWordValue(pByteBuf, nTab.KF1HiWord, ref offset);
            SetWordValue(pByteBuf, nTab.KF1LoWord, ref offset);

            SetByteValue(pByteBuf, nTab.Nachkomma, ref offset);
            SetWordValue(pByteBuf, nTab.GrundWert, ref offset);

            SetCharsValue(pByteBuf, nTab.GrpTextDE, ref offset);

            SetWordValue(pByteBuf, nTab.Min, ref offset);
            SetWordValue(pByteBuf, nTab.Max, ref offset);

            SetWordValue(pByteBuf, nTab.VobOff, ref offset);
            SetWordValue(pByteBuf, nTab.VobMult, ref offset);
            SetWordValue(pByteBuf, nTab.TlgrOff, ref offset);
            SetWordValue(pByteBuf, nTab.TlgrMult, ref offset);
            SetByteValue(pByteBuf, nTab.RecvAT, ref offset);
            SetByteValue(pByteBuf, nTab.RecvDT, ref offset);
            SetByteValue(pByteBuf, nTab.SendDT, ref offset);
            SetByteValue(pByteBuf, nTab.ReadDT, ref offset);
            SetWordValue(pByteBuf, nTab.VobMultInc, ref offset);

            SetByteValue(pByteBuf, nTab.Control, ref offset);
            SetWordValue(pByteBuf, nTab.ReserveFlags, ref offset);

            SetByteValue(pByteBuf, nTab.VarTyp, ref offset);
            SetWordValue(pByteBuf, nTab.AttribReadWrite, ref offset);

            SetByteValue(pByteBuf, nTab.MaxMausN, ref offset);
            SetWordValue(pByteBuf, nTab.SondNr, ref offset);

            SetByteValue(pByteBuf, nTab.SponTyp, ref offset);
            SetByteValue(pByteBuf, nTab.MldgDT, ref offset);
            SetByteValue(pByteBuf, nTab.MldgAT, ref offset);
            SetByteValue(pByteBuf, nTab.SendAT, ref offset);
            SetByteValue(pByteBuf, nTab.TlgrTyp, ref offset);

            SetWordValue(pByteBuf, nTab.KF2HiWord, ref offset);
            SetWordValue(pByteBuf, nTab.KF2LoWord, ref offset);

            SetCharsValue(pByteBuf, nTab.GrpTextEN, ref offset);

            SetCharsValue(pByteBuf, nTab.EinheitDE, ref offset);
            SetCharsValue(pByteBuf, nTab.EinheitEN, ref offset);

            SetByteValue(pByteBuf, nTab.MarkeTyp, ref offset);
            SetByteValue(pByteBuf, nTab.MarkeInf, ref offset);

            SetByteValue(pByteBuf, nTab.VarPuf, ref offset);
            SetByteValue(pByteBuf, nTab.AdrTyp, ref offset);

            SetWordValue(pByteBuf, nTab.Flags, ref offset);

            SetWordValue(pByteBuf, nTab.TabStart, ref offset);
            SetWordValue(pByteBuf, nTab.TabEnd, ref offset);
            SetWordValue(pByteBuf, nTab.VarIndex, ref offset);

            SetWordValue(pByteBuf, nTab.XFlagIndex, ref offset);
            SetWordValue(pByteBuf, nTab.ParSatzIndex, ref offset);
            SetWordValue(pByteBuf, nTab.QuitIndex, ref offset);
            SetWordValue(pByteBuf, nTab.UrsMP, ref offset);

            SetWordValue(pByteBuf, nTab.MasterMP, ref offset);
            SetWordValue(pByteBuf, nTab.SWKonfigMP, ref offset);
            SetWordValue(pByteBuf, nTab.SonderMP, ref offset);
            SetWordValue(pByteBuf, nTab.MasterMPinv, ref offset);
        }

        /// <summary>
        /// Copies array.
        /// </summary>
        private void memmove(byte[] dst, byte[] src, int length)
        {
            // Copies the first length bytes of src into dst; both arrays must have at least length
            // bytes.
            Array.Copy(src, dst, length);
        }

        /// <summary>
        /// Gets char array.
        /// </summary>
        public static char[] GetCharArray(byte[] pByteBuf, ref int idx, int arraySize)
        {
            // Decodes arraySize bytes from idx with code page 1252, which gives one character per
            // byte. When the buffer holds fewer bytes, the exception is caught and a '\0'-filled
            // array of arraySize comes back. idx advances by arraySize in both cases, so later
            // fields keep their offsets.
            char[] value = new char[arraySize];
            try
            {
                value = GetReferenceEncoding().GetString(pByteBuf, idx, arraySize).ToCharArray();
            }
            catch (Exception)
            {
                value = new char[arraySize];
            }
            finally 
            {
                idx += arraySize;
            }
            
            return value;
        }

        /// <summary>
        /// Gets byte value.
        /// </summary>
        public static byte GetByteValue(byte[] pByteBuf, ref int idx)
        {
            // Reading past the end of the buffer gives 0, and idx still advances by one.
            byte value = 0;
            try
            {
                value = pByteBuf[idx];
            }
            catch (Exception)
            {
                value = 0;
            }
            finally
            {
                idx += 1;
            }

            return value;
        }

        /// <summary>
        /// Gets word value.
        /// </summary>
        public static ushort GetWordValue(byte[] pByteBuf, ref int idx)
        {
            // Reads two bytes in the machine's byte order through BitConverter, which is
            // little-endian on common platforms. With fewer than 2 bytes left the result is 0, and
            // idx still advances by 2.
            ushort value = 0;
            try
            {
                value = BitConverter.ToUInt16(pByteBuf, idx);
            }
            catch (Exception)
            {
                value = 0;
            }
            finally
            {
                idx += 2;
            }

            return value;
        }

        /// <summary>
        /// Sets word value.
        /// </summary>
        public static void SetWordValue(byte[] destTable, ushort valueToInsert, ref int idx)
        {
            // Writes the two bytes from BitConverter.GetBytes. A write past the end of destTable
            // is dropped, but the finally block still advances idx by 2 after the return in the
            // catch.
            int length = 2;
            try
            {
                byte[] bytesToInsert = BitConverter.GetBytes(valueToInsert);
                length = bytesToInsert.Length;
                Array.Copy(bytesToInsert, 0, destTable, idx, bytesToInsert.Length);
            }
            catch (Exception)
            {
                return;
            }
            finally
            {
                idx += length;
            }
        }

        /// <summary>
        /// Sets byte value.
        /// </summary>
        public static void SetByteValue(byte[] destTable, byte valueToInsert, ref int idx)
        {
            // A write past the end is dropped; idx advances by one either way.
            try
            {
                destTable[idx] = valueToInsert;
            }
            catch (Exception)
            {
                return;
            }
            finally
            {
                idx += 1;
            }
            
        }

        /// <summary>
        /// Sets char[] value.
        /// </summary>
        public static void SetCharsValue(byte[] destTable, char[] valuesToInsert, ref int idx)
        {
            // If encoding or copying fails, idx advances by the character count instead of the
            // encoded length.
            int length = valuesToInsert.Length;
            try
            {
                // One byte per char with code page 1252; the offset advances by the encoded length.
                byte[] bytesToInsert = GetReferenceEncoding().GetBytes(valuesToInsert);
                length = bytesToInsert.Length;
                Array.Copy(bytesToInsert, 0, destTable, idx, bytesToInsert.Length);
            }
            catch (Exception)
            {
                return;
            }
            finally
            {
                idx += length;
            }
        }

        private void memset(Array tab, int value, int length)
        {
            NativeMethods.memset(tab, value, length);
        }

        internal int getProductRange()
        {
            return m_iProductRange;
        }

        /// <summary>
        /// Changes which MPs isMPHidden and isMPToReceive treat as hidden, starting with the next
        /// call. Counts made in readDMod are not redone.
        /// </summary>
        internal void setHideServiceFlag(Boolean bHideServiceMP)
        {
            m_bHideServiceMP = bHideServiceMP;
        }

        internal int readParameter(string szName, char[] szZ1, char[] szZ2, char[] szZ3, string szProtFileName, string szTextErrorValue, string szTextErrorMPA, string szTextLogicError1, string szTextLogicError2, string szTextLogicError3, string szTextLogicError4)
        {
            // Reads into the instance's own value and logic arrays.
            return readParameter(szName, szZ1, szZ2, szZ3, m_pParamWert, m_pLogikTab, szProtFileName, szTextErrorValue, szTextErrorMPA, szTextLogicError1, szTextLogicError2, szTextLogicError3, szTextLogicError4);
        }

        private int readParameter(string szParamFileName, char[] szZ1, char[] szZ2, char[] szZ3, TParamWert[] pWert, TLogikTab[] pLogik, string szProtFileName, string szTextErrorValue, string szTextErrorMPA, string szTextLogicError1, string szTextLogicError2, string szTextLogicError3, string szTextLogicError4)
        {
            // Reads a parameter file into pWert and pLogik. It checks that a data model is loaded,
            // then the checksum, the device type and the file revision, then walks blocks of type
            // 2, 5, 100 and 200 and matches each record to an MP by its X/Y address. When a
            // protocol file name is given, rejected values and unknown addresses are logged there.
            // Returns 1 when at least one protocol line was written and 0 otherwise. Negative
            // codes: -6 no data model, -3 null arrays, -2 checksum, -1 open or size failure, -5
            // other device type, -4 unsupported revision or type-2 data in revision 1.1.
            ushort wArtII;
            ushort wAnzI;
            ushort wLenI;
            ushort wLen;
            ushort wDPTyp;
            int err;
            int lWert = 0;
            int i;
            int j;
            int y;
            int z;
            int lNegator;
            int ü;
            int lFileSize;
            bool bArtI;
            bool bAltigkeit = false;
            bool bSichtbarOnly;
            bool ok;
            bool bRestart;

            char[] tempBuf = new char[Parameters.BUFLEN]; // 2000
            char[] CComment = new char[Parameters.SHORTBUFLEN]; // 32
            char[] CDevice = new char[Parameters.SHORTBUFLEN]; // 32
            char[] CCheck = new char[Parameters.SHORTBUFLEN]; // 32
            char[] szText1 = new char[Parameters.TEXTLEN]; // 80
            char[] szText2 = new char[Parameters.TEXTLEN]; // 80
            char[] szText3 = new char[Parameters.TEXTLEN]; // 80

            TDatenart2 TP2 = new TDatenart2();
            Datenart2AltType TP2Alt = new Datenart2AltType();
            TDatenart5 TP5 = new TDatenart5();
            TDatenart100Kopf TP100 = new TDatenart100Kopf();
            TDatenart100Verkn TVK = new TDatenart100Verkn();
            TDatenart200 TMT = new TDatenart200();

            CBinFile cb = new CBinFile();
            StreamWriter file = null;

            // Stays false, so protocol lines are written only for MPs that isMPHidden does not
            // hide.
            bSichtbarOnly = false;

            if (m_pMPDescrTab == null)
                return -6;

            if ((pWert == null) || (pLogik == null))
                return -3;

            // Set once a type-2 value shows that the file uses the older record layout. It
            // survives the restart below.
            bArtI = false;

            do // Neustart, falls die Datei im alten Format eingelesen werden muss
            {
                // Each pass reopens the file and reads it from the start.
                bRestart = false;

                cb.setFileName(szParamFileName);
                err = cb.checksum();
                // Any checksum error is reported as -2, whereas readDMod passes the code through.
                if (err != 0)
                    return -2;

                // The size, cast to int, bounds the block loop of this pass.
                lFileSize = (int)cb.getFileSize();

                if (lFileSize < 0)
                    return -1;
                
                if (cb.openFileRead() != 0)
                    return -1;

                // Once the file is open, the finally block closes it on every exit from this pass.
                try
                {
                    cb.readPascalString(ref szText1);
                    cb.readPascalString(ref szText2);
                    cb.readPascalString(ref szText3);
                    // The three header lines go to the caller's buffers when those are given.
                    if (szZ1 != null)
                        NativeMethods.strcpy(szZ1, szText1);
                    if (szZ2 != null)
                        NativeMethods.strcpy(szZ2, szText2);
                    if (szZ3 != null)
                        NativeMethods.strcpy(szZ3, szText3);

                    char[] notUsedString = null;
                    cb.splitDeviceComment(szText2, ref CComment, ref notUsedString, ref notUsedString, ref notUsedString, ref notUsedString, 
                        ref notUsedString, ref CDevice, ref notUsedString, ref notUsedString, ref CCheck);
                    // The device type in the second header line must equal the loaded model's
                    // device type, ignoring case.
                    if (NativeMethods._stricmp(CDevice, getGeraeteTyp()) != 0)
                        return -5;

                    cb.splitFileComment(szText3, ref tempBuf, ref notUsedString, ref notUsedString, ref notUsedString, ref notUsedString);
                    // Revision number from the first field of the third header line. Only
                    // PARDATREV_10 and PARDATREV_11 are accepted.
                    ü = atoi(tempBuf);
                    if ((ü != Parameters.PARDATREV_10) && (ü != Parameters.PARDATREV_11))
                        return -4;

					// Closes the protocol file of a previous pass so that the restart can create
					// it again.
					if (file != null)
						NativeMethods.fclose(file);

                    // FileMode.Create truncates an existing protocol file, so a restarted read
                    // writes its protocol afresh.
                    if (szProtFileName != null && szProtFileName.Length > 0)
                        file = new StreamWriter(System.IO.File.Open(szProtFileName, FileMode.Create));
					else
                        file = null;

                    // Reset for each pass, so only the final pass decides the return value.
                    bAltigkeit = false;

                    if (file != null)
						file.Write("{0}\n\n", szProtFileName);

                    do
                    {
                        // Block header: type, count and record length, 16 bits each.
                        cb.readBytes(out wArtII);
                        cb.readBytes(out wAnzI);
                        cb.readBytes(out wLenI);

                        switch (wArtII)
                        {
                            case 2: // Daten des Typs 2
                                if (ü == Parameters.PARDATREV_11) // Pardat 1.1 enthaelt keine Datentypen 2
                                    return -4;

                                wLen = TDatenart2.SizeOf;

                                // If the records are shorter than the expected layout, the whole
                                // block is skipped unread.
                                if (wLenI >= wLen)
                                {
                                    lNegator = -1;
                                    for (i = 0; i < wAnzI; i++)
                                    {
                                        // Reads the known part of the record, then skips the
                                        // remaining wLenI - wLen bytes, so longer records still
                                        // line up.
                                        cb.readBytes(out TP2, (int)wLen);
                                        cb.setFilePos(wLenI - wLen);
                                        // The search starts after the previous hit. After a miss
                                        // lNegator is -1, so the next search starts at record 0.
                                        lNegator = getMPIndex(TP2.vobX, TP2.vobY, lNegator + 1);
                                        if (lNegator != -1)
                                        {
                                            // In the old layout the value and undef flag sit at
                                            // other offsets. The record is copied into
                                            // Datenart2AltType and both are taken from there.
                                            if (bArtI) // Daten im alten Format
                                            {
                                                NativeMethods.memmove(TP2Alt, TP2, wLenI);
                                                TP2.wert = TP2Alt.wert;
                                                TP2.undef = TP2Alt.undef;
                                            }
                                            // Only value types with a telegram conversion are
                                            // taken here. Logic and text MPs get their data from
                                            // blocks 100 and 200 and are ignored in this block.
                                            switch (getDPTyp(lNegator))
                                            {
                                                case 1:
                                                case 2:
                                                case 3:
                                                case 6:
                                                case 7:
                                                case 8:
                                                case 10:
                                                    // A converted value is stored together with the
                                                    // file's undef flag.
                                                    if (TeleSendToIntern(lNegator, TP2.wert, ref lWert) == 0)
                                                    {
                                                        pWert[lNegator].wert = lWert;
                                                        pWert[lNegator].undef = TP2.undef;
                                                    }
                                                    else if (!bArtI && m_iProductRange != Parameters.PRODUCTRANGE_P20 && ü == Parameters.PARDATREV_10 &&
                                                        TP2.vobX == NativeMethods.HIBYTE(Parameters.XY_FREIGABE) && TP2.vobY == NativeMethods.LOBYTE(Parameters.XY_FREIGABE) && TP2.wert >= 256)
                                                    {
                                                        // Datei im alten Format erneut von vorne einlesen
                                                        bArtI = true;
                                                        bRestart = true;
                                                    }
                                                    else
                                                    {
                                                        // Otherwise the MP becomes undefined with its
                                                        // default value, and the rejected telegram value is
                                                        // logged if the MP is visible.
                                                        setValueUndef(lNegator);
                                                        if (file != null)
                                                        {
                                                            if (bSichtbarOnly || (!isMPHidden(lNegator)))
                                                            {
                                                                bAltigkeit = true;
                                                                file.Write("{0:d3}.{1:d3}: {2} ({3})\n", TP2.vobX, TP2.vobY, szTextErrorValue, TP2.wert);
                                                            }
                                                        }
                                                    }
                                                    break;
                                                default:
                                                    break;
                                            }
                                            // Leaves the record loop. The check after the switch
                                            // then ends the block loop, and the outer loop starts
                                            // again.
                                            if (bRestart)
                                                break;
                                        }
                                        else
                                        {
                                            // Addresses with no matching MP are logged whether
                                            // visible or not.
                                            if (file != null)
                                            {
                                                bAltigkeit = true;
                                                file.Write("{0:d3}.{1:d3}: {2}\n", TP2.vobX, TP2.vobY, szTextErrorMPA);
                                            }
                                        }
                                    }
                                }
                                else
                                    cb.setFilePos(wAnzI * wLenI);
                                break;
                            case 5: // Daten des Typs 5
                                // Type 5 is read like type 2 but without the old-layout handling.
                                // writeParameter writes all values in this block type.
                                wLen = TDatenart5.SizeOf;

                                if (wLenI >= wLen)
                                {
                                    lNegator = -1;

                                    for (i = 0; i < wAnzI; i++)
                                    {
                                        cb.readBytes(out TP5, (int)wLen);
                                        cb.setFilePos(wLenI - wLen);
                                        lNegator = getMPIndex(TP5.vobX, TP5.vobY, lNegator + 1);
                                        if (lNegator != -1)
                                        {
                                            switch (getDPTyp(lNegator))
                                            {
                                                case 1:
                                                case 2:
                                                case 3:
                                                case 6:
                                                case 7:
                                                case 8:
                                                case 10:
                                                    if (TeleSendToIntern(lNegator, TP5.wert, ref lWert) == 0)
                                                    {
                                                        pWert[lNegator].wert = lWert;
                                                        pWert[lNegator].undef = TP5.undef;
                                                    }
                                                    else
                                                    {
                                                        setValueUndef(lNegator);
                                                        if (file != null)
                                                        {
                                                            if (bSichtbarOnly || (!isMPHidden(lNegator)))
                                                            {
                                                                bAltigkeit = true;
                                                                file.Write("{0:d3}.{1:d3}: {2} ({3})\n", TP5.vobX, TP5.vobY, szTextErrorValue, TP5.wert);
                                                            }
                                                        }
                                                    }
                                                    break;
                                                default:
                                                    break;
                                            }
                                        }
                                        else
                                        {
                                            if (file != null)
                                            {
                                                bAltigkeit = true;
                                                file.Write("{0:d3}.{1:d3}: {2}\n", TP5.vobX, TP5.vobY, szTextErrorMPA);
                                            }
                                        }
                                    }
                                }
                                else
                                    cb.setFilePos(wAnzI * wLenI);
                                break;
                            case 100: // Datentyp des Typs 100 (Logik-Tabellen)
                                // Logic blocks have no fixed record length. Each record is a
                                // header followed by anz link records, read back to back without
                                // padding skips.
                                if (wLenI >= 4)
                                {
                                    lNegator = -1;
                                    for (i = 0; i < wAnzI; i++)
                                    {
                                        cb.readBytes(out TP100, TDatenart100Kopf.SizeOf);
                                        lNegator = getMPIndex(TP100.vobX, TP100.vobY, lNegator + 1);
                                        if (lNegator != -1)
                                        {
                                            // The undef flag is taken before the links are
                                            // checked; a failure below makes the MP undefined
                                            // again.
                                            pWert[lNegator].undef = TP100.undef;
                                            ok = true;

                                            // Logik-MP's wird der aktuelle Index 'z' mitgegeben
                                            z = this.getLogikTabIndex(lNegator);

                                            // Allocates anz links. More links than MaxMausN, or a
                                            // non-logic MP, gives an error; the links are then
                                            // still read but dropped.
                                            err = createLogikTab(lNegator, (UInt16)TP100.anz, pLogik);
                                            if (err != 0)
                                            {
                                                setValueUndef(lNegator);
                                                deleteLogikTab(lNegator, pLogik);
                                            }

                                            // For VarTyp 64 any first operator is kept as read.
                                            bool bAttribMaskedSet = (getMPATyp(lNegator) == 64);
                                            for (j = 0; j < TP100.anz; j++)
                                            {
                                                cb.readBytes(out TVK, TDatenart100Verkn.SizeOf);

                                                // Ohne angelegte Logiktabelle nur weiterlesen
                                                if (err != 0)
                                                    continue;

                                                // The first operator must be OR (2) or NOT (32), as
                                                // getLogikOpText names them. Any other first
                                                // operator is replaced and a protocol line is built:
                                                // a first OR NOT (64) or AND NOT (128) becomes NOT
                                                // (32), and a first AND (4) becomes OR (2).
                                                if ((j == 0 && (TVK.op == 2 || TVK.op == 32)) || bAttribMaskedSet || j > 0)
                                                    pLogik[z].aOp[j] = TVK.op;
                                                else
                                                {
                                                    string szTemp;
                                                    string szTextError = String.Empty;

                                                    // Protocol line: the MP's address and texts, then
                                                    // the caller's error texts joined with spaces. The
                                                    // line ends with the fourth text, or with a fixed
                                                    // marker when none of the four texts is given.
                                                    szTemp = getMPAGrpText(lNegator);
                                                    szTemp += ": ";
                                                    if (szTextLogicError1 != null)
                                                        szTextError = szTextLogicError1;
                                                    szTemp += szTextError;

                                                    if (TVK.op == 64 || TVK.op == 128)
                                                    {
                                                        pLogik[z].aOp[j] = 32;
                                                        if (szTextLogicError2 != null)
                                                            szTextError = szTextLogicError2;
                                                        szTemp = szTemp + " " + szTextError;
                                                    }
                                                    else
                                                    {
                                                        pLogik[z].aOp[j] = 2;
                                                        if (szTextLogicError3 != null)
                                                            szTextError = szTextLogicError3;
                                                        szTemp = szTemp + " " + szTextError;
                                                    }

                                                    if (szTextLogicError4 != null)
                                                        szTextError = szTextLogicError4;
                                                    if (szTextLogicError1 == null && szTextLogicError2 == null && szTextLogicError3 == null && szTextLogicError4 == null)
                                                        szTextError = " --- ERROR ---";

                                                    szTemp = szTemp + " " + szTextError;

                                                    if (file != null)
                                                    {
                                                        if (bSichtbarOnly || (!isMPHidden(lNegator)))
                                                        {
                                                            bAltigkeit = true;
                                                            file.Write("{0}\n", szTemp);
                                                        }
                                                    }
                                                }
                                                // The link value is a telegram value. It maps to the
                                                // configuration-table index whose TlgrSend equals
                                                // it, searched within the MP's TabStart..TabEnd
                                                // range.
                                                y = TeleSendToKonfigTabIndex(lNegator, TVK.wert);
                                                if (y != -1)
                                                {
                                                    pLogik[z].aIndex[j] = (ushort)y;
                                                }
                                                else
                                                {
                                                    // One unmatched link makes the whole logic table
                                                    // invalid after the loop.
                                                    ok = false;
                                                    if (file != null)
                                                    {
                                                        if (bSichtbarOnly || (!isMPHidden(lNegator)))
                                                        {
                                                            bAltigkeit = true;
                                                            file.Write("{0:d3}.{1:d3}: {2} ({3})\n", TP100.vobX, TP100.vobY, szTextErrorValue, TVK.wert);
                                                        }
                                                    }
                                                }
                                            }
                                            // When any link failed, the MP becomes undefined and
                                            // its links are discarded.
                                            if (ok == false)
                                            {
                                                setValueUndef(lNegator);
                                                deleteLogikTab(lNegator, pLogik);
                                            }
                                        }
                                        else
                                        {
                                            if (file != null)
                                            {
                                                bAltigkeit = true;
                                                file.Write("{0:d3}.{1:d3}: {2}\n", TP100.vobX, TP100.vobY, szTextErrorMPA);
                                            }
                                        }
                                    }
                                }
                                else
                                    cb.setFilePos(wAnzI * wLenI);
                                break;

                            case 200: // Datentyp des Typs 200 (MP-Texteinträge) 
                                // Text records are matched like value records. Only MPs of DP type
                                // 11 take the text, and unknown addresses are not logged in this
                                // block.
                                wLen = TDatenart200.SizeOf;

                                if (wLenI >= wLen)
                                {
                                    lNegator = -1;
                                    for (i = 0; i < wAnzI; i++)
                                    {
                                        cb.readBytes(out TMT, wLen);
                                        cb.setFilePos(wLenI - wLen);
                                        lNegator = getMPIndex(TMT.vobX, TMT.vobY, lNegator + 1);
                                        if (lNegator != -1)
                                        {
                                            wDPTyp = getDPTyp(lNegator);
                                            if (wDPTyp == 11)
                                            {
                                                if (this.setTextMPValue(lNegator, TMT.text) == 0)
                                                    pWert[lNegator].undef = TMT.undef;
                                                else
                                                    setValueUndef(lNegator);
                                            }
                                        }
                                    }
                                }
                                else
                                    cb.setFilePos(wAnzI * wLenI);
                                break;
                            default: // unbekannt, überspringen
                                // Unknown blocks are skipped as count times record length bytes.
                                cb.setFilePos(wAnzI * wLenI);
                                break;
                        }

                        // A pending restart leaves the block loop at once; the rest of the file is
                        // read in the next pass.
                        if (bRestart)
                            break;
                    }
                    while (!(cb.getFileError()) && (cb.getFilePos() < lFileSize - 4));
                }
                finally
                {
                    if (cb != null)
                        cb.closeFile();
                }
            } while (bRestart);

            if (file != null)
                NativeMethods.fclose(file);

            // Without a protocol file bAltigkeit stays false, so rejected values then still give
            // 0.
            if (bAltigkeit)
                return 1;
            else
                return 0;
        }

		// reset und set der Eigenschaft undef für Text-MPs
		internal int setTextMPValue(int recNr, char[] szText)
		{
			// Also changes the undef flag.
			return setTextMPValue(recNr, szText, true);
		}

		internal int setTextMPValue(int recNr, char[] szText, bool forceValueDef)
		{
			// Copies TEXTMPLEN characters into the text slot of a text MP. With forceValueDef, the
			// undef flag is cleared on success and set for a null text. For a non-text MP or an
			// invalid record the method returns -1 and changes nothing.
			int lIndex = getTextMPIndex(recNr);

			if (lIndex >= 0)
			{
				if (szText != null)
				{
					NativeMethods.memcpy(m_pTextMPTab[lIndex].text, szText, Parameters.TEXTMPLEN);
					if (forceValueDef)
						setValueDef(recNr);
                    return 0;
				}
				else
				{
					if (forceValueDef)
						setValueUndef(recNr);
					return -1;
				}
			}

			return -1;	// Fehler
		}

		private int getTextMPIndex(int recNr)
		{
			// A text MP's value holds its slot number, set in readDMod. Only the low 16 bits
			// count, and the slot must exist in m_pTextMPTab.
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return -1;

			if (getDPTyp(recNr) != 11)
				return -1;

			ushort lIndex = NativeMethods.LOWORD(m_pParamWert[recNr].wert);
			if ((m_pTextMPTab != null) && (lIndex < m_wAnzTextMPTab))
				return (int)lIndex;

			return -1;
		}

        /*******************************************************************************

            TeleSendToIntern :	Konvertiert Intern aus Telewert

            Rückgabewert: DLL-Fehlercode

            Parameter: 
                recNr		 Recordnummer des MP
                lSendWert	 Übergebener Wert
                lInternWert	 Rückgabe-Wert

        *******************************************************************************/
        private int TeleSendToIntern(int recNr, int lSendWert, ref int lInternWert)
        {
            // Converts a telegram value from a parameter file into the internal value of recNr, by
            // DP type, and returns 0. On failure lInternWert becomes 0xFFFF and -1 is returned.
            ushort wDPTyp = getDPTyp(recNr);
            bool bValid;
            int lIndex;
            ushort wSubIndex;
            float fWert;

            switch (wDPTyp)
            {
                // Analog settings and single resettable values: the telegram marker 32767 becomes
                // the internal not-measured value 49153 (0xC001), and 49154 stays the overflow
                // value (0xC002). Each marker applies only when the descriptor allows it.
                case 1:
                case 8:
                    if (isAllowedMPNotMeasured(recNr) && NativeMethods.LOWORD(lSendWert) == 32767)
                    {
                        lInternWert = 49153;
                        return 0;
                    }
                    if (isAllowedMPOverflow(recNr) && NativeMethods.LOWORD(lSendWert) == 49154)
                    {
                        lInternWert = 49154;
                        return 0;
                    }

                    // Sign handling follows VarTyp. Type 1 keeps the low 16 bits unsigned and type
                    // 2 sign-extends them, so 65526 gives 65526 for type 1 and -10 for type 2.
                    switch (getMPATyp(recNr))
                    {
                        case 1:
                            lInternWert = (int)(ushort)lSendWert;
                            break;
                        case 2:
                            lInternWert = (int)(short)lSendWert;
                            break;
                        case 4:
                            lInternWert = (int)lSendWert;
                            break;
                        default:
                            lInternWert = lSendWert;
                            break;
                    }
                    
                    // The blocked value 65535 is accepted without a range check when allowed.
                    // Read-only MPs are accepted as they are.
                    if (isAllowedMPBlocked(recNr) && NativeMethods.LOWORD(lInternWert) == 65535)
                        bValid = true;
                    else if (!isMPReadOnly(recNr))
                    {
                        double dVOB;
                        
                        // Step size in internal units. getInkrement gives the display step and
                        // vobToIntern scales it: Nachkomma 2, VobMult 100, VobOff 0 and no master
                        // give 0.01, then 1.
                        dVOB = this.vobToIntern(recNr, getInkrement(recNr));
                        // Range and step check against getMin..getMax with no decimals. -1 means
                        // out of range and -2 means off the step grid.
                        int error = checkDoubleValue(lInternWert, getMin(recNr), getMax(recNr), dVOB, 0);
                        

                        if (m_iProductRange == Parameters.PRODUCTRANGE_PG89_8BIT || m_iProductRange == Parameters.PRODUCTRANGE_PG89)
                        //Wenn ProductRange PG89, bzw. Pg89 in 8bit Darstellung arbeitet, werden VOB-Fehler ignoriert.
                        {
                            // Only -3 is cleared for these ranges; range and step errors still
                            // reject the value.
                            if (error == -3)
                            {
                                error = 0;
                            }
                        }

                        bValid = error == 0;
                        
                    }
                    else
                        bValid = true;
                    
                    break;

                case 2:
                    // Selection type: the telegram value is looked up as TlgrSend within the MP's
                    // selection range, and the matching index becomes the internal value.
                    wSubIndex = (ushort)lSendWert;
                    lIndex = TeleSendToTextTabIndex(recNr, wSubIndex);
                    if (lIndex >= 0)
                    {
                        lInternWert = (int)lIndex;
                        bValid = true;
                    }
                    else
                        bValid = false;
                    break;

                case 3:
                    // Configuration type: the same lookup in the configuration table.
                    wSubIndex = (ushort)lSendWert;
                    lIndex = TeleSendToKonfigTabIndex(recNr, wSubIndex);
                    if (lIndex >= 0)
                    {
                        lInternWert = (int)lIndex;
                        bValid = true;
                    }
                    else
                        bValid = false;
                    break;

                case 4:
                case 5:
                case 9:
                    // Logic types never convert here; their data comes from type-100 blocks.
                    bValid = false;
                    break;

                // Spontan-Wert
                case 6:
                    // Event values carry a float bit pattern in the 32-bit value. Only the
                    // not-measured float 32767 is translated; any other pattern is stored
                    // unchanged.
                    NativeMethods.memcpy(out fWert, lSendWert, 4);
                    if (isAllowedMPNotMeasured(recNr) && fWert == 32767f)
                        lInternWert = 49153;
                    else
                        lInternWert = lSendWert;
                    bValid = true;
                    break;
                case 7:
                    NativeMethods.memcpy(out fWert, lSendWert, 4);
                    // Table event values: the float is truncated to an integer (3.0 gives 3) and
                    // looked up as TlgrSend.
                    wSubIndex = (ushort)fWert;

                    lIndex = TeleSendToTextTabIndex(recNr, wSubIndex);
                    if (lIndex >= 0)
                    {
                        lInternWert = (int)lIndex;
                        bValid = true;
                    }
                    else
                    {
                        bValid = false;
                    }
                    break;

                case 10:
                    // Bit streams keep only the low 16 bits.
                    lInternWert = (ushort)lSendWert;	// Wert wird weitergeleitet
                    bValid = true;
                    break;

                default:
                    bValid = false;
                    break;
            }
            

            if (bValid)
                return 0;

            // in diesen Fällen Fehlerwert zuweisen
            lInternWert = 0xFFFF;
            return -1;
        }

        /*******************************************************************************

            TeleSendToKonfigTabIndex : Liefert den Index der Konfigurationstabelle

            Rückgabewert: Index in der Konfigtabelle, (-1) = Fehler
        
            Parameter :
                recNr		 Recordnummer des MP
                wert		Wert, der gesucht werden soll.

        *******************************************************************************/
        private int TeleSendToKonfigTabIndex(int recNr, ushort wert)
        {
            // Linear search over the MP's TabStart..TabEnd range for a configuration entry with
            // this TlgrSend; the first match wins.
            for (int i = getTabStart(recNr); i <= getTabEnd(recNr); i++)
            {
                if (getKonfigTabTlgrSend(i) == wert)
                    return i;
            }

            return -1;
        }

        /*******************************************************************************

            TeleSendToTextTabIndex : Liefert den Index der Auswahltabelle	

            Rückgabewert: Fehler oder Indexwert

            Parameter : 
                recNr		 Recordnummer des MP
                wert		 zu suchender Wert

        *******************************************************************************/
        private int TeleSendToTextTabIndex(int recNr, ushort wert)
        {
            // Same search in the selection table, used for the selection and table event types.
            for (int i = getTabStart(recNr); i <= getTabEnd(recNr); i++)
            {
                if (getAuswahlTabTlgrSend(i) == wert)
                    return i;
            }

            return -1;
        }

        /*******************************************************************************

            getAuswahlTabTlgrSend : Liefert den Tlgr.-Wert der Auswahltabelle

            Rückgabewert: Ushort

            Parameter :
                index      Index in der Auswahltabelle
        *******************************************************************************/
        public ushort getAuswahlTabTlgrSend(int index)
        {
            // An index outside the table gives 0xffff.
            if ((index < 0) || (index >= m_wAnzAuswahlTab))
                return 0xffff;

            return m_pAuswahlTab[index].TlgrSend;
        }

        /*******************************************************************************

            getKonfigTabTlgrSend : Liefert den Tlgr.-Wert der Konfigurationstabelle

            Rückgabewert: Tlgr.-Wert
            Bemerkung : bei Fehler -> 0xffff

            Parameter:
                index      index in die Konfigtabelle
        *******************************************************************************/
        private UInt16 getKonfigTabTlgrSend(int index)
        {
            // An index outside the configuration table gives 0xffff.
            if ((index < 0) || (index >= m_wAnzKonfigTab))
                return 0xffff;

            return m_pKonfigTab[index].TlgrSend;
        }

        /*******************************************************************************

            getMPAGrpText : Liefert den Text der VOB-Adresse, der Funktionsgruppe und der
                            Bezeichnung eines MPs zurück

            Rückgabewert: string

            Parameter:
                recNr		 Recordnummer des MP

        *******************************************************************************/
        internal string getMPAGrpText(int recNr)
        {
            // Uses the current language.
            return getMPAGrpText(recNr, -1);
        }

        internal string getMPAGrpText(int recNr, int iSprache)
        {
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return "";

            if (iSprache < 0)
                iSprache = m_iSprache;

            // Joins the address as 'XXX.YYY', the function group padded on the left to 5
            // characters, and the description padded on the left to 20. readParameter uses it in
            // protocol lines.
            return $"{getMPAText(recNr)} {getFktGrpText(recNr, iSprache),5}  {getDescrText(recNr, iSprache),20}";
        }

		/*******************************************************************************

			getDescrText/setDescrText : Liefert/setzt den Bezeichnertext des MP

			Rückgabewert: Text des MP

			Parameter:
						recNr		 Recordnummer des MP

		*******************************************************************************/
		internal string getDescrText(int recNr)
		{
			return getDescrText(recNr, -1);
		}

		internal string getDescrText(int recNr, int iSprache)
	    {
	        char[] descrText = new char[Parameters.ADRTEXTLEN + 1];

	        if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return "";

			if (iSprache < 0)
				iSprache = m_iSprache;

			// The description is read from the same GrpTextDE or GrpTextEN field that holds the
			// function group text, with FKTGRPTEXTLEN passed to the NativeMethods copy.
			// setDescrText writes the German description at offset 5 of GrpTextDE, behind the
			// group part.
			if (iSprache == Parameters.DMTEXT_DEUTSCH)
                NativeMethods.strcpyWithEncodingConversion(descrText, 0, GetRegionalLanguageEncoding(), m_pMPDescrTab[recNr].GrpTextDE, Parameters.FKTGRPTEXTLEN, P6DMOD.GetReferenceEncoding());
            else
                NativeMethods.strcpy(descrText, 0, m_pMPDescrTab[recNr].GrpTextEN, Parameters.FKTGRPTEXTLEN);

			return NativeMethods.TrimEndNullChar(descrText);
	    }


		internal int setDescrText(int recNr, string szText, int iSprache)
		{
			// Texts longer than ADRTEXTLEN give -1. Only the German field is written: ADRTEXTLEN
			// characters starting at offset 5, so the function group in front of it stays.
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr) || (szText.Length > Parameters.ADRTEXTLEN))
				return -1;

			if (iSprache < 0)
				iSprache = m_iSprache;

			NativeMethods.strcpy(m_szTemp, szText);
			while(m_szTemp.Length < Parameters.ADRTEXTLEN)
                NativeMethods.strcat(ref m_szTemp, " ");
			if (iSprache == Parameters.DMTEXT_DEUTSCH)
				NativeMethods.memmove(m_pMPDescrTab[recNr].GrpTextDE, (5), m_szTemp, 0, Parameters.ADRTEXTLEN); // GrpTextDE um 5 verschoben
			return 0;
		}

		/*******************************************************************************

			getFktGrpText/setFktGrpText : Liefert/setzt den Namen (kurzer Bezeichnertext) 
										der Funktionsgruppe des MPs

			Rückgabewert: Text der Fkt.-Grp.

			Parameter:
						recNr		 Recordnummer des MP

		*******************************************************************************/
        internal string getFktGrpText(int recNr)
        {
            return getFktGrpText(recNr, -1);
        }

        internal string getFktGrpText(uint mp, int language)
        {
            return getFktGrpText(Convert.ToInt32(mp), language);
        }

        internal string getFktGrpText(int recNr, int iSprache)
	    {
			char[] fktGrpText = new char[Parameters.FKTGRPTEXTLEN + 1];

			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return "";

			if (iSprache < 0)
				iSprache = m_iSprache;

			// Copies at most FKTGRPTEXTLEN characters from the start of the group field and forces
			// a terminator after them.
			if (iSprache == Parameters.DMTEXT_DEUTSCH)
                NativeMethods.strncpyWithEncodingConversion(fktGrpText, GetRegionalLanguageEncoding(), m_pMPDescrTab[recNr].GrpTextDE, GetReferenceEncoding(), Parameters.FKTGRPTEXTLEN);
            else
                NativeMethods.strncpy(fktGrpText, m_pMPDescrTab[recNr].GrpTextEN, Parameters.FKTGRPTEXTLEN);

            fktGrpText[Parameters.FKTGRPTEXTLEN] = '\0';

            return NativeMethods.TrimEndNullChar(fktGrpText);
        }


		internal int setFktGrpText(int recNr, string szText, int iSprache)
		{
		// Writes FKTGRPTEXTLEN characters at offset 0 of GrpTextDE, the part that getFktGrpText
		// reads. Only the German field changes.
		if ((recNr < 0) || (recNr >= m_wAnzMPDescr) || (szText.Length > Parameters.FKTGRPTEXTLEN))
				return -1;

		if( iSprache < 0 )
				iSprache = m_iSprache;

		NativeMethods.strcpy(m_szTemp, szText);
		while(m_szTemp.Length < Parameters.FKTGRPTEXTLEN)
                NativeMethods.strcat(ref m_szTemp, " ");
		if( iSprache == Parameters.DMTEXT_DEUTSCH )
				NativeMethods.memmove(m_pMPDescrTab[recNr].GrpTextDE, m_szTemp, Parameters.FKTGRPTEXTLEN);
		return 0;
		}

		/*******************************************************************************

			getMPAText : Liefert den Text zur MPA-(VOB-)Adresse des MP zurück

			Rückgabewert: MPA-Adresse im üblichen Anzeigeformat

			Parameter:
						recNr		 Recordnummer des MP

		*******************************************************************************/
        internal string getMPAText(int recNr)
        {
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return "";

            // Zero-padded three-digit parts: X 12 and Y 5 give '012.005'.
            return $"{getVobX(recNr):d3}.{getVobY(recNr):d3}";
        }

		/*******************************************************************************

			getVobY : Liefert die VOB-Y-Adresse des MP mit der Record-Nr. recNr

			Rückgabewert: VOB-Y-Adresse des MP

			Parameter:
						recNr		 Recordnummer des MP

		*******************************************************************************/
        internal Byte getVobY(int recNr)
        {
            // 0xff marks an invalid record number.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return 0xff;

            return m_pMPDescrTab[recNr].VobY;
        }

		/*******************************************************************************

			getVobX : Liefert die VOB-X-Adresse des MP mit der Record-Nr. recNr

			Rückgabewert: VOB-X-Adresse des MP

			Parameter:
						recNr		 Recordnummer des MP

		*******************************************************************************/
		internal Byte getVobX(int recNr)
		{
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return 0xff;

			return m_pMPDescrTab[recNr].VobX;
		}

		/*******************************************************************************

			deleteLogikTab : Löscht die Logiktabelle des MP 

			Rückgabewert: DLL-Fehlercode

			Parameter:
						recNr		 Recordnummer des MP

		*******************************************************************************/
		private int deleteLogikTab(int recNr, TLogikTab[] pLogik)
		{
			// Drops the link arrays and sets the count to 0. A null pLogik means the member
			// tables. MPs without a logic table give -1.
			int lIndex = getLogikTabIndex(recNr);

			if (lIndex < 0)
				return -1; // Logiktabelle wurde noch nie angelegt

            TLogikTab[] pTempLogik;

            if (pLogik == null)
                pTempLogik = m_pLogikTab;
            else
                pTempLogik = pLogik;
			
			if (pTempLogik[lIndex].aIndex != null)
				pTempLogik[lIndex].aIndex = null;

			if (pTempLogik[lIndex].aOp != null)
				pTempLogik[lIndex].aOp = null;

			pTempLogik[lIndex].anzItems = 0;

			return 0;
		}

		/********************************************************************************/
		/*		 createLogikTab                                                     */
		/*                                                                            */
		/* Diese Funktion erzeugt die Logiktabelle eines MPs mit dem Datentyp         */ 
		/* 'Programmierbare Logik' zur Aufnahme der Verknüpfungswerte.                */
		/*                                                                            */
		/* Parameter:                                                                 */
		/*  recNr     Recordnummer des MP                                             */
		/*  wAnz     Anzahl der Logikverknüpfungen (Länge des Logikfeldes)            */
		/*                                                                            */
		/* Rückgabewert:                                                              */
		/*  0        Kein Fehler                                                      */
		/*  -1       Keine Logiktabelle für den MP                                    */
		/*  -3       Kann keinen Speicher für die Tabelle erlangen                    */
		/*  -4       Zu viele Verknüpfungen, wegen der Beschränkung M aus N.          */
		/*                                                                            */
		/********************************************************************************/
		internal int createLogikTab(int recNr, UInt16 wAnz, TLogikTab[] pLogik)
		{
			// Replaces the MP's links with wAnz empty entries, in pLogik or, when that is null, in
			// m_pLogikTab. The position is the same in both arrays, because it comes from
			// getLogikTabIndex.
			int lIndex = getLogikTabIndex(recNr);

			if (lIndex < 0)
				return -1; // Fehler


		  	// The link count is capped by the descriptor's MaxMausN. For example, wAnz 3 with
		  	// MaxMausN 2 gives -4 and leaves the old table in place.
		  	if (wAnz > getMaxMausN(recNr))
				return -4; // Zu viele Verknüpfungen
            

            TLogikTab[] pTempLogik;

            if (pLogik == null)
                pTempLogik = m_pLogikTab;
            else
                pTempLogik = pLogik;

			// Existing links are dropped before the new arrays are created.
			if ((pTempLogik[lIndex].aIndex != null) || (pTempLogik[lIndex].aOp != null))
				this.deleteLogikTab(recNr, pTempLogik);

            pTempLogik[lIndex].anzItems = wAnz;
            pTempLogik[lIndex].aIndex = new UInt16[wAnz];
            pTempLogik[lIndex].aOp = new Byte[wAnz];

			if ((pTempLogik[lIndex].aIndex == null) || (pTempLogik[lIndex].aOp == null))
			{
                pTempLogik[lIndex].anzItems = 0;
                return -3; // Fehler
			}

			return 0;
		}

		////////////////////////////////////////////////////////////////////////////////

		internal int createLogikTab(int recNr, UInt16 wAnz)
		{
			TLogikTab[] p = null;
			// Works on the member logic tables.
			return createLogikTab(recNr, wAnz, p);
		}

		/*******************************************************************************

			getMaxMausN : Liefert den max. M-Wert

			Rückgabewert: maximale Anzahl M aus N

			Parameter:
						recNr		 Recordnummer des MP

		*******************************************************************************/
		internal UInt16 getMaxMausN(int recNr)
		{
			// No range check is made, so recNr must be valid.
			return m_pMPDescrTab[recNr].MaxMausN;
		}

		/*******************************************************************************

			setValueDef : Setzt das Element "undef" des MP auf falsch

			Rückgabewert:

			Parameter:
						recNr		 Recordnummer des MP

		*******************************************************************************/
		internal void setValueDef(int recNr)
		{
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return;
			
			// Clears only the flag; the value stays as it is.
			m_pParamWert[recNr].undef = Convert.ToByte(false);
		}

		/*******************************************************************************

			setValueUndef : setzt das Element "undef" auf wahr und den Wert selbst auf
			den Grundwert

			Rückgabewert:

			Parameter: 
						recNr		 Recordnummer des MP
													
		*******************************************************************************/
		internal void setValueUndef(int recNr)
		{
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return;

			// Marks the MP undefined. For value types the value is also reset to GrundWert. Logic
			// and text MPs keep their value, because a text MP's value is its text slot number and
			// a logic MP's content lives in m_pLogikTab.
			m_pParamWert[recNr].undef = Convert.ToByte(true);

            ushort wDPTyp = getDPTyp(recNr);
			if ((wDPTyp != 5) && (wDPTyp != 4) &&
				(wDPTyp != 9) && (wDPTyp != 11)) // Keine Logik- und Texttabellen
			{
				m_pParamWert[recNr].wert = (int)m_pMPDescrTab[recNr].GrundWert;
			}
		}

		/*******************************************************************************

			setValue : setzt den Wert des entsprechenden MP

			Rückgabewert: DLL-Fehlercode

			Parameter:
						recNr		 Recordnummer des MP
						lWert		Übergebener Wert

		*******************************************************************************/
		internal int setValue(int recNr, int lWert)
		{
			return setValue(recNr, lWert, true);
		}

		internal int setValue(int recNr, int lWert, bool forceValueDef)
		{
			// Checks lWert against the MP's rules and stores it. A rejected value is replaced by
			// getDefaultValue. forceValueDef controls whether the undef flag follows the outcome.
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return -1;

			bool bWertigkeit = true;
			ushort wDPTyp = getDPTyp(recNr);
			switch(wDPTyp)
			{
				case 1:
				case 6:
                case 8:
					// Analog types: allowed marker values (blocked 65535, overflow 49154, not
					// measured 49153, compared on the low 16 bits) skip the range check. Event
					// values (6) and VarTyp 4 skip it as well. Any other value must lie in
					// getMin..getMax, so 150 with range 0..100 is rejected.
					if (!isAllowedMPBlocked(recNr) || NativeMethods.LOWORD(lWert) != 65535)
						if (!isAllowedMPOverflow(recNr) || NativeMethods.LOWORD(lWert) != 49154)
							if (!isAllowedMPNotMeasured(recNr) || NativeMethods.LOWORD(lWert) != 49153)
								if (wDPTyp != 6 && getMPATyp(recNr) != 4)
										if ((lWert < getMin(recNr)) || (lWert > getMax(recNr)))
											bWertigkeit = false;
					break;
				case 2:
				case 3:
				case 7:
					// Table types: the value is a table index and must lie within
					// TabStart..TabEnd.
					if ((lWert < m_pMPDescrTab[recNr].TabStart) || (lWert > m_pMPDescrTab[recNr].TabEnd))
						bWertigkeit = false;
					break;

				// Logic, bit stream and text types accept any value here.
				case 4:
				case 5:
				case 9:
					break;

				case 10:
					break;

				case 11:
					break;
			}
			if (bWertigkeit)
			{
				m_pParamWert[recNr].wert = lWert;
				if (forceValueDef)
					setValueDef(recNr);

				return 0;
			}

			// Bei unzulässigem Wert auf den Defaultwert setzen.
			m_pParamWert[recNr].wert = (int)getDefaultValue(recNr);
			if (forceValueDef)
				setValueUndef(recNr);

			return -1;
		}

		/*******************************************************************************

			checkDoubleValue : Prüft einen double-Wert auf Bereich und Schrittweite

			Rückgabewert: 0 = ok, -1 = außerhalb des Bereichs, -2 = Schrittweite falsch,
						  -3 = ungültige Parameter

			Parameter:
						dWert		 double-Wert
						dMin		 minimaler Wert
						dMax		 maximaler Wert
						dInc		 Inkrement
						iNachkomma	 Nachkomma-Stellen

		*******************************************************************************/
		internal int checkDoubleValue(double dWert, double dMin, double dMax, double dInc, int iNachkomma)
		{
			// Rounds dWert to iNachkomma decimals and returns -1 outside dMin..dMax. It returns -2
			// when (dWert - dMin) / dInc exceeds its rounded value by more than 10 to the minus
			// iNachkomma. With iNachkomma 1, dMin 0, dMax 100 and dInc 5, dWert 12 gives 2.4 - 2 =
			// 0.4 > 0.1 and so -2, while 15 gives 3 and 0.
			double dFakt = NativeMethods.pow(10d, iNachkomma);
			bool bBereich;

			// Rundungsfehler von Doubles führen zu nicht vorhersehbaren Verhalten -> runden
			dWert = round(dWert, iNachkomma); 
			
			if (Math.Abs(dInc) < -float.MaxValue || iNachkomma < 0 || Math.Abs(dFakt) < -float.MaxValue) // Division durch 0
				return -3;

			if ( (dWert >= dMin) && (dWert <= dMax) )
				bBereich = true;
			else
				bBereich = false;

			if (bBereich == false)
				return -1;

			double dSend = (dWert - dMin) / dInc;
			if ( (dSend - round(dSend, 0)) > (1/dFakt) )
				return -2;

			return 0;
		}

        /*******************************************************************************

			getMax : Liefert den maximal zulässigen Wert

			Rückgabewert: maximaler Wert

			Parameter:
						recNr		 Recordnummer des MP

		*******************************************************************************/
        internal int getMax(int recNr)
        {
            // VarTyp 2 sign-extends the stored 16-bit bound, so 65526 becomes -10; other types use
            // the bound unsigned.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return 0;

            ushort VarTyp = getMPATyp(recNr);
            int lMax;

            switch (VarTyp)
            {
                case 2:
                    lMax = (short)m_pMPDescrTab[recNr].Max;
                    break;
                case 4:
                    lMax = Convert.ToInt32(m_pMPDescrTab[recNr].Max);
                    break;
                default:
                    lMax = (int)m_pMPDescrTab[recNr].Max;
                    break;
            }

            return lMax;
        }

        /*******************************************************************************

			getMin : Liefert den minimal zulässigen Wert

			Rückgabewert: minimaler Wert

			Parameter:
						recNr		 Recordnummer des MP

		*******************************************************************************/
        internal int getMin(int recNr)
        {
            // Same rule as getMax, applied to the lower bound.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return 0;

            ushort VarTyp = getMPATyp(recNr);
            int lMin;

            switch (VarTyp)
            {
                case 2:
                    lMin = (short)m_pMPDescrTab[recNr].Min;
                    break;
                case 4:
                    lMin = Convert.ToInt32(m_pMPDescrTab[recNr].Min);
                    break;
                default:
                    lMin = (int)m_pMPDescrTab[recNr].Min;
                    break;
            }

            return lMin;
        }

        /*******************************************************************************

			vobToIntern : Rechnet den VOB-Fließkommawert in den Integer-Wert um

			Rückgabewert: Wert als int

			Parameter:
						recNr		 Recordnummer des MP

		*******************************************************************************/
        internal int vobToIntern(int recNr, double fval)
        {
            // Converts a display value to internal units in five steps: multiply by the master
            // factor, subtract VobOff, scale by 10000 / VobMult, round half away from zero, and
            // narrow by VarTyp. With master factor 1, VobOff 0 and VobMult 100, 1.5 gives 150. No
            // range check is made, so recNr must be valid.
            ushort VarTyp = getMPATyp(recNr);

            // Wert vom Master abh. machen
            double dVal = fval * getMasterVob(recNr);

            dVal = 10000 * (dVal - m_pMPDescrTab[recNr].VobOff) / m_pMPDescrTab[recNr].VobMult;

            // Rundung nötig wegen Rundungsfehlern von Doubles
            dVal = round(dVal, 0);

            switch (VarTyp)
            {
                case 1:	// Unsigned 16-Bit
                    return (ushort)dVal;
                case 2:	// Signed 16-Bit
                    return (short)dVal;
                case 4:
                    return Convert.ToInt32((uint)dVal);
                default:
                    return Convert.ToInt32(dVal);
            }
        }

		private double round(double d, int iNachkomma)
		{
			// Rounds at iNachkomma decimals, passed on as unsigned.
			return round(d, (uint)iNachkomma);
		}

		private double round(double d, uint iNachkomma)
		{
			double dTemp;
            // Rounds half away from zero: at 0 decimals 2.5 gives 3, -2.5 gives -3 and 2.4 gives
            // 2.
            double dFakt = NativeMethods.pow(10d, iNachkomma);

            dTemp = d * dFakt;

            double n = dTemp - Math.Truncate(dTemp);

            if (n >= (double)0.0)
            {
                if (n >= (double)0.5)
                    dTemp = Math.Ceiling(dTemp); /* round up  */
                else
                    dTemp = Math.Floor(dTemp);
            }
            else
            {
                if (n <= (double)(-0.5))
                    dTemp = Math.Floor(dTemp);  /* round up  */
                else
                    dTemp = Math.Ceiling(dTemp);
            }

            return dTemp / dFakt;
        }

		internal double getInkrement(int recNr)
		{
			// Display step: 10 to the minus Nachkomma, divided by the master factor. Nachkomma 1
			// with master factor 2 gives 0.05.
			return NativeMethods.pow(10d, -m_pMPDescrTab[recNr].Nachkomma) / getMasterVob(recNr);
		}

		private double getMasterVob(int recNr)
		{
			// Master factor for MPs whose MasterMP names another MP. It is the IntSend value of
			// the master's selected selection entry, times the master's VobMult / 10000, plus its
			// VobOff; IntSend 2, VobMult 10000 and VobOff 0 give 2. Without a master, or when the
			// master has no valid selection, the factor is 1.
			ushort Index = getMasterIndex(recNr);
			if (Index != 0xffff)
			{
				int lAuswahlIndex = getIndex(Index);
				if (lAuswahlIndex >= 0)
				{
					double dVob = this.getAuswahlTabIntSend(lAuswahlIndex) * m_pMPDescrTab[Index].VobMult / 10000d;
					dVob = dVob + (double)m_pMPDescrTab[Index].VobOff;
					return dVob;
				}
                return 1;
			}

		    return 1;

		}

		/*******************************************************************************

			getAuswahlTabIntSend : Liefert den IntSend-Wert der Auswahltabelle

			Rückgabewert: der IntSend Wert

			Parameter:
						index

		*******************************************************************************/
		private UInt16 getAuswahlTabIntSend(int index)
		{
			// An index outside the table gives 0xffff.
			if ((index < 0) || (index >= m_wAnzAuswahlTab))
				return 0xffff;

			return m_pAuswahlTab[index].IntSend;
		}

		/*******************************************************************************

			getIndex : Liefert den Index in der Auswahl-/Konfigtabelle des Parameterwerts.

			Rückgabewert: Index (bzw. -1 oder -2)

			Parameter: recNr	 Recordnummer des MP
	
		*******************************************************************************/
		internal int getIndex(int recNr)
		{
			// Table index held by a table-type MP (2, 3, 7 or 11): the low 16 bits of its value.
			// Types without a table give -1, and a value outside TabStart..TabEnd gives -2.
			ushort wDPTyp = this.getDPTyp(recNr);

			switch (wDPTyp)
			{
				case 0:
				case 1:
				case 4:
				case 5:
				case 9:
				case 6:
				case 8:
				case 10:
				return -1;
			}

            ushort wIndex = NativeMethods.LOWORD(m_pParamWert[recNr].wert);
			if ((wIndex < getTabStart(recNr)) || (wIndex > getTabEnd(recNr)))
				return -2;
			return (int)wIndex;
		}

		/*******************************************************************************

			getMasterIndex: Liefert den Index des Masterwert-Parameters, bzw. 0xFFFF falls nicht vorhanden

			Rückgabewert: Index

			Parameter: recNr     Recordnummer des MP
	
		*******************************************************************************/
		private ushort getMasterIndex(int recNr)
		{
			// 0xffff means no master, both for an invalid record and as stored.
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return 0xffff;

			return m_pMPDescrTab[recNr].MasterMP;
		}

		/*******************************************************************************

			isAllowedMPBlocked : Liefert true, wenn der MP den Wert 0xFFFF (Sperrwert) akzeptiert

			Rückgabewert: TrueFalse (BOOL)

			Parameter:
						recNr		Recordnummer des MP

		*******************************************************************************/
		internal bool isAllowedMPBlocked(int recNr)
		{
			// Bit 16 of Flags. No range check is made, so recNr must be valid.
			if ((m_pMPDescrTab[recNr].Flags & 16) != 0)
				return true;

			return false;
		}

		/*******************************************************************************

			isAllowedMPOverflow : Liefert true, wenn der MP den Wert 0xC002 (Überlaufwert) senden darf

			Rückgabewert: TrueFalse (BOOL)

			Parameter:
						recNr		Recordnummer des MP
	
		*******************************************************************************/
		internal bool isAllowedMPOverflow(int recNr)
		{
			// Bit 512 of KF1HiWord. No range check is made.
			if ((m_pMPDescrTab[recNr].KF1HiWord & 512) != 0)
				return true;

			return false;
		}

		/*******************************************************************************

			isAllowedMPNotMeasured : Liefert true, wenn der MP den Wert 0xC001 (Nicht Gemessen) senden darf

			Rückgabewert: TrueFalse (BOOL)

			Parameter:
						recNr		Recordnummer des MP

		*******************************************************************************/
		internal bool isAllowedMPNotMeasured(int recNr)
		{
			// Bit 1024 of KF1HiWord. No range check is made.
			if ((m_pMPDescrTab[recNr].KF1HiWord & 1024) != 0)
				return true;

			return false;
		}

		/// <summary>
		/// Liefert den Text des Geraetetyp 
		/// </summary>
		internal char[] getGeraeteTyp()
		{
			// Returns the member buffer itself, so changes by the caller change the instance.
			return m_szGeraeteTyp;
		}

        internal bool isMPToDisplay(int recNr)
        {
            // An MP is displayed only if all of these hold: its group is active, it is hidden
            // neither by flags nor by its invisibility master, and its special number is not 701,
            // 702 or 703. Those three numbers are the records that the value texts show as part of
            // a 700 record.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return false;

            if (!this.isGrpAktiv(recNr))
                return false;

            if (this.isMPHidden(recNr))
                return false;

            if (this.isMPHiddenByMaster(recNr))
                return false;

            if (this.getSondNr(recNr) == 701)
                return false;
            if (this.getSondNr(recNr) == 702)
                return false;
            if (this.getSondNr(recNr) == 703)
                return false;

            return true;
        }

        internal bool isMPToReceive(int recNr, bool ignoreInactiveGroup = false, bool ignoreVisibilityCheck = false)
        {
            ushort wSondNr;
            // Decides whether a value is read from the device. Write-only MPs never are.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return false;

            if (this.isMPWriteOnly(recNr))
                return false;

            // Service-info MPs bypass the group and visibility checks. Special numbers 99, 96,
            // 802, 803 and 805 are always received, because they are the follow-up records the
            // value texts read after 98, 97, 801 and 804. Other service MPs are received only
            // while service MPs are shown, or when the MP is an invisibility master (special
            // number 199).
            if (this.isMPServiceInfo(recNr))
            {
                wSondNr = m_pMPDescrTab[recNr].SondNr;
                if (wSondNr == 99 || wSondNr == 96 || wSondNr == 802 || wSondNr == 803 || wSondNr == 805)
                    return true;
                if (!m_bHideServiceMP)
                    return true;
                if (isMPMasterInv(recNr))
                    return true;
                return false;
            }

            // The two flags let a caller skip the group check and the master-visibility check.
            // Hiding by flags applies either way.
            if (!ignoreInactiveGroup && !this.isGrpAktiv(recNr))
                return false;

            if (this.isMPHidden(recNr))
                return false;

            if (!ignoreVisibilityCheck && this.isMPHiddenByMaster(recNr))
                return false;

            return true;
        }

        internal bool isMPMasterInv(int recNr)
        {
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return false;

            // Special number 199 marks an MP that other MPs name in MasterMPinv.
            if ((m_pMPDescrTab[recNr].SondNr == 199))
                return true;

            return false;
        }

        internal bool isMPToSend(int recNr)
        {
            // An MP is sent only if all of these hold: its group is active, it is visible by flags
            // and by master, and neither read-only bit is set.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return false;

            if (!this.isGrpAktiv(recNr))
                return false;

            if (this.isMPHidden(recNr))
                return false;

            if (this.isMPHiddenByMaster(recNr))
                return false;

            if (this.isMPReadOnly(recNr) || this.isMPReadOnlyFPC(recNr))
            {
                return false;
            }

            return true;
        }

		/*******************************************************************************
			isMPWriteOnly : Liefert true, wenn der MP nur beschrieben werden kann

			Rückgabewert: TrueFalse (BOOL)

			Parameter:
						recNr		Recordnummer des MP

		*******************************************************************************/
		internal bool isMPWriteOnly(int recNr)
		{
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return false;

            // Write-only is bit 1 (value 2) of AttribReadWrite.
            ushort AttribReadWrite = m_pMPDescrTab[recNr].AttribReadWrite;

			if( (AttribReadWrite & 2) != 0 )
				return true;

			return false;
		}

		/********************************************************************************/
		/*	isMPHiddenByMaster                                                */
		/*                                                                            */
		/* Liefert TRUE, wenn der MP nicht angezeigt wird, weil es einen Master-MP gibt,
		/* der einen Unsichtbar-Wert hat.                                                */
		/********************************************************************************/
		private bool isMPHiddenByMaster(int recNr)
		{
            UInt16 recMasterNr;
            // Hidden when the MP named in MasterMPinv holds the first entry of its table range,
            // that is, when the low 16 bits of its current value equal its TabStart. A master with
            // TabStart 40 hides at value 40 and shows at 41. 0xffff, or any other number outside
            // the table, means no master.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return false;

			// Existiert ein Master-MP mit unsichtbarem Wert?
			recMasterNr = getMasterInvIndex(recNr);

            if (recMasterNr < m_wAnzMPDescr && (UInt16)m_pParamWert[recMasterNr].wert == m_pMPDescrTab[recMasterNr].TabStart)
                return true;

			return false;
		}

		/********************************************************************************/
		/*	getMasterInvIndex          		         		        			        */
		/*                                                                            */
		/* Liefert den Index auf den unsichtbaren Master-MP zurück.                   */
		/********************************************************************************/
        internal UInt16 getMasterInvIndex(int recNr)
		{
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return 0xffff;

			return m_pMPDescrTab[recNr].MasterMPinv;
		}

		internal bool isGrpAktiv(int recNr)
		{
            // Writes diagnostic trace lines when called before a data model is loaded.
            if (m_pMPDescrTab == null)
            {
                System.Diagnostics.Trace.WriteLine("P6DMOD.m_pMPDescrTab is null");
                System.Diagnostics.Trace.WriteLine("P6DMOD.m_wAnzMPDescr: " + m_wAnzMPDescr.ToString());
                System.Diagnostics.Trace.WriteLine("recNr: " + recNr.ToString());
            }

			// The group depends on the current selection of the MP named by SWKonfigMP. 65535
			// means the MP has no such MP, so its group is always active.
			int wConfigMP = m_pMPDescrTab[recNr].SWKonfigMP;
            if (wConfigMP == 65535)
                return true;

            // Table index of that MP's current value, or -1/-2 when it has none or the value is
            // out of range.
            wConfigMP = getIndex(wConfigMP);

            // PG89 ranges: the group is inactive while the switching MP holds its first table
            // entry. Other ranges: it is inactive while the selected entry's TlgrSend is 1. A -1
            // or -2 from getIndex never equals a TabStart and gives 0xffff from
            // getAuswahlTabTlgrSend, so the group then counts as active.
            if (m_iProductRange == Parameters.PRODUCTRANGE_PG89_8BIT || m_iProductRange == Parameters.PRODUCTRANGE_PG89)
            {
                if (m_pMPDescrTab[(int)m_pMPDescrTab[recNr].SWKonfigMP].TabStart == wConfigMP)
                    return false;
            }
            else
            {
                if (getAuswahlTabTlgrSend(wConfigMP) == 1)
                    return false;
            }

            return true;
		}

		internal int writeMPDescr(string szFilename)
		{
			int i;

			// Appends a readable dump of every descriptor to szFilename, one block of labelled
			// lines per record. The values come from the same getters the driver uses, so the dump
			// shows derived values such as the DP type label and the effective number of decimals.
			StreamWriter file = new System.IO.StreamWriter(szFilename, true);

			if (file == null)
				return -1;

			file.Write("Anzahl Matrixpunkte  : {0}\n", getAnzMP());
			file.Write("\n\n");

			for (i = 0; i < m_wAnzMPDescr; i++)
			{
				file.Write("Record-Nr.           :   {0}\n",   i);
				file.Write("Adresse:             :   {0:d3}.{1:d3}\n", getVobX(i), getVobY(i));
				file.Write("Fkt.Gruppe           :   {0}\n", getFktGrpText(i));
				file.Write("Text                 :   {0}\n", getDescrText(i));
				file.Write("Einheit              :   {0}\n", getEinheit(i));

				file.Write("DP-Typ               :   {0}\n", this.DPTypes[Convert.ToInt32(getDPTyp(i))]);
				file.Write("Adressen-Typ         :   {0}\n", m_pMPDescrTab[i].AdrTyp);
				file.Write("Min. Wert            :   {0}\n", getMin(i));
				file.Write("Max. Wert            :   {0}\n", getMax(i));
				file.Write("Nachkomma            :   {0}\n",  getNachkomma(i));
				file.Write("Tab. Start           :   {0}\n", getTabStart(i));
				file.Write("Tab. Ende            :   {0}\n", getTabEnd(i));
				file.Write("Grundeinstellung     :   {0}\n", getDefaultValue(i));

				file.Write("INFin                :   {0}\n", this.getINFin(i));
				file.Write("TYPin                :   {0}\n", this.getTYPin(i));
				file.Write("INFout               :   {0}\n", this.getINFout(i));
				file.Write("TYPout               :   {0}\n", this.getTYPout(i));
				file.Write("VOB-Offset           :   {0}\n", m_pMPDescrTab[i].VobOff);
				file.Write("VOB-Mult.            :   {0}\n", m_pMPDescrTab[i].VobMult);
				file.Write("Tlgr-Offset          :   {0}\n", m_pMPDescrTab[i].TlgrOff);
				file.Write("Tlgr-Mult.           :   {0}\n", m_pMPDescrTab[i].TlgrMult);
				file.Write("VOB-Mult-Inc         :   {0}\n", m_pMPDescrTab[i].VobMultInc);
				file.Write("Leittechnik-Flags    :   0x{0}\n", m_pMPDescrTab[i].Control.ToString("X8"));
				file.Write("Reserve-Flags        :   {0}\n", m_pMPDescrTab[i].ReserveFlags);
				file.Write("Variablentyp         :   {0}\n",m_pMPDescrTab[i].VarTyp);

				file.Write("Anz. M aus N         :   {0}\n", this.getMaxMausN(i));
				file.Write("Sonderbehandlungs-Nr :   {0}\n", getSondNr(i));
				file.Write("Telegramm-Typ        :   {0}\n", m_pMPDescrTab[i].TlgrTyp);
				file.Write("Recv DT              :   {0}\n", this.getRecvDT(i));
				file.Write("Recv AT              :   {0}\n", this.getRecvAT(i));
				file.Write("Strg DT              :   {0}\n", this.getSendDT(i));
				file.Write("Strg AT              :   {0}\n", this.getSendAT(i));
				file.Write("Marke Typ            :   {0}\n",  m_pMPDescrTab[i].MarkeTyp);
				file.Write("Marke Inf            :   {0}\n",  m_pMPDescrTab[i].MarkeInf);
				file.Write("Attribut Read/Write  :   0x{0}\n", m_pMPDescrTab[i].AttribReadWrite.ToString("X4"));
				file.Write("KF1HiWord            :   0x{0}\n", m_pMPDescrTab[i].KF1HiWord.ToString("X4"));
				file.Write("KF1LoWord            :   0x{0}\n", m_pMPDescrTab[i].KF1LoWord.ToString("X4"));
				file.Write("KF2HiWord            :   0x{0}\n", m_pMPDescrTab[i].KF2HiWord.ToString("X4"));
				file.Write("KF2LoWord            :   0x{0}\n", m_pMPDescrTab[i].KF2LoWord.ToString("X4"));
				file.Write("Flags                :   0x{0} {0}\n", m_pMPDescrTab[i].Flags.ToString("X4"), getFlagString(i));

				file.Write("Parametersatz-Index  :   {0}\n",  m_pMPDescrTab[i].ParSatzIndex);
				file.Write("Index in Quittiertab.:   {0}\n",  m_pMPDescrTab[i].QuitIndex);
				file.Write("Ursachen-MP          :   {0}\n",  m_pMPDescrTab[i].UrsMP);
				file.Write("Master-MP            :   {0}\n",  getMasterIndex(i));
				file.Write("SW-Konfig-MP         :   {0}\n",  m_pMPDescrTab[i].SWKonfigMP);
				file.Write("Sonder-MP            :   {0}\n",  m_pMPDescrTab[i].SonderMP);
				file.Write("Unsichtbar-Master-MP :   {0}\n",  getMasterInvIndex(i));
				file.Write("\n");
			}

            NativeMethods.fclose(file);

			return 0;
		}

        private string getFlagString(int i)
        {
            return "<not implemented>";
        }

		/*******************************************************************************

			getEinheit : Liefert den Einheitstext entsprechend des Datenmodells.
                    Bei MPs vom Sondertyp "Zeit" wird der Text ab dem letzten ':'
                    abgeschnitten, sofern savingDataModel nicht gesetzt ist.

			Rückgabewert: Einheitstext

			Parameter:
						recNr		Recordnummer des MP

		*******************************************************************************/
        internal string getEinheit(int i)
        {
            // Current language, display form.
            return getEinheit(i, -1);
        }

        internal string getEinheit(int recNr, int iSprache)
        {
            return getEinheit(recNr, iSprache, false);
        }

        internal string getEinheit(int recNr, int iSprache, bool savingDataModel)
        {
            char[] szTempBuf = new char[Parameters.EINHEITTEXTLEN + 1];
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return "";

            if (iSprache < 0)
                iSprache = m_iSprache;

            // German units go through the encoding-converting copy; English ones are copied as
            // stored.
            if (iSprache == Parameters.DMTEXT_DEUTSCH)
                NativeMethods.strcpyWithEncodingConversion(szTempBuf, GetRegionalLanguageEncoding(), m_pMPDescrTab[recNr].EinheitDE, GetReferenceEncoding());
            else
                NativeMethods.strcpy(szTempBuf, m_pMPDescrTab[recNr].EinheitEN);

            // For time MPs (special number 31), unless the model is being saved, the position of
            // the last ':' is passed to NativeMethods.FillCharArrayWithZeros, so the unit is cut
            // there as the header describes.
            if (!savingDataModel)
            {
                if (this.isMPTime(recNr))
                {
                    var lastOccuranceIndex = new string(szTempBuf).LastIndexOf(':',szTempBuf.Length - 1);
                    NativeMethods.FillCharArrayWithZeros(ref szTempBuf, lastOccuranceIndex);
                }
            }
            return NativeMethods.TrimEndNullChar(szTempBuf);
        }
        
		/*******************************************************************************

			setEinheit : setzt den Einheitstext entsprechend des Datenmodells

			Rückgabewert: 0, -1: Index ungültig bzw. Text zu lang
			Parameter:
						recNr		Recordnummer des MP
						szText      Zu setzender Text

		*******************************************************************************/
		internal int setEinheit(int recNr, string szText, int iSprache)
		{
			// Texts longer than EINHEITTEXTLEN give -1. Only German is written: EINHEITTEXTLEN
			// characters, then a terminator at index EINHEITTEXTLEN, so EinheitDE needs one more
			// element.
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr) || szText.Length > Parameters.EINHEITTEXTLEN)
				return -1;

			if (iSprache < 0)
				iSprache = m_iSprache;

			NativeMethods.strcpy(m_szTemp, szText.ToCharArray());
			while(m_szTemp.Length < Parameters.EINHEITTEXTLEN)
                NativeMethods.strcat(ref m_szTemp, " ");

			if (iSprache == Parameters.DMTEXT_DEUTSCH)
			{
				NativeMethods.memmove(m_pMPDescrTab[recNr].EinheitDE, m_szTemp, Parameters.EINHEITTEXTLEN);
				m_pMPDescrTab[recNr].EinheitDE[Parameters.EINHEITTEXTLEN] = '\0';
			}

			return 0;
		}

        private string getTYPout(int i)
        {
            return "<not implemented>";
        }

        private string getINFout(int i)
        {
            return "<not implemented>";
        }

        private string getTYPin(int i)
        {
            return "<not implemented>";
        }

        private string getINFin(int i)
        {
            return "<not implemented>";
        }

        internal int getNachkomma(int recNr)
        {
            // Without a master, the stored Nachkomma applies. With a master, the decimals come
            // from the effective step as ceil(|log10(fraction)|): a step of 0.01 gives 2, a step
            // of 2.5 gives 1 and a whole-number step gives 0.
            if (getMasterIndex(recNr) == 0xffff)
                return m_pMPDescrTab[recNr].Nachkomma;
            else
            {
                double inkrement = getInkrement(recNr);
                int nachkomma = 0;

                double d = inkrement - (int)inkrement;
                if (d > 0)
                {
                    nachkomma = (int)Math.Ceiling(Math.Abs(Math.Log10(d)));
                }

                return nachkomma;
            }
        }

        private string getSendAT(int i)
        {
            return "<not implemented>";
        }

        private string getSendDT(int i)
        {
            return "<not implemented>";
        }

        private string getRecvAT(int i)
        {
            return "<not implemented>";
        }

        private string getRecvDT(int i)
        {
            return "<not implemented>";
        }

		/*******************************************************************************

			getAnzMenuTab : Liefert die Anzahl der Einträge der Menütabelle

			Rückgabewert: Anzahl der Menüs

		*******************************************************************************/
		public UInt16 getAnzMenuTab()
		{
			// Count from the menu block; menu indices run below it.
			return m_wAnzMenuTab;
		}

		/*******************************************************************************

			getMenuText/setMenuText : Liefert/setzt den Menütext eines Menüpunktes

			Rückgabewert: Text des Menüeintrags

			Parameter:

		*******************************************************************************/
	    internal char[] getMenuText(uint index)
	    {
	        return getMenuText(index, -1);
	    }

        internal char[] getMenuText(uint index, int iSprache)
	    {
			// An index beyond the table gives an empty array. German text goes through the
			// encoding-converting copy, English through strcpy, each with MENUEKURZTEXTLEN as the
			// length argument. The buffer has MENUETEXTLEN + 1 elements.
			char[] menuetext = new char[Parameters.MENUETEXTLEN+1];

			if (index >= m_wAnzMenuTab)
				return string.Empty.ToCharArray();

			if (iSprache < 0)
				iSprache = this.m_iSprache;

			if (iSprache == Parameters.DMTEXT_DEUTSCH)
                NativeMethods.strcpyWithEncodingConversion(menuetext, GetRegionalLanguageEncoding(), m_pMenuTab[(int)index].textDE, GetReferenceEncoding(), Parameters.MENUEKURZTEXTLEN);
			else
                NativeMethods.strcpy(menuetext, m_pMenuTab[(int)index].textEN, Parameters.MENUEKURZTEXTLEN);

			return menuetext;
	    }

		internal int setMenuText(int index, string szText, int iSprache)
		{
			// Writes MENUETEXTLEN characters at offset 20 of the German text, behind the short
			// text that setMenuTextK writes at offset 0. Only German is written.
			if ((index < 0) || index >= m_wAnzMenuTab || (szText.Length > Parameters.MENUETEXTLEN))
				return -1;

			if (iSprache < 0)
				iSprache = this.m_iSprache;

			NativeMethods.strcpy(m_szTemp, szText);
			while(m_szTemp.Length < Parameters.MENUETEXTLEN)
                NativeMethods.strcat(ref m_szTemp, " ");

			if (iSprache == Parameters.DMTEXT_DEUTSCH)
				NativeMethods.memmove(m_pMenuTab[index].textDE, (20), m_szTemp, 0, Parameters.MENUETEXTLEN);

			return 0;
		}

		/*******************************************************************************

			getMenuItemParent : Liefert den übergeordneten Menüpunkt

			Rückgabewert: Index eines übergeordneteten Datenmodell-Menüpunktes

			Parameter:
				index	Array-Element, zu dem der Vorgänger gesucht werden soll

		*******************************************************************************/
		internal UInt32 getMenuItemParent(UInt32 index)
		{
			int iNr;
			// Entry 0 is its own parent and gives 0.
			if (index == 0)
				return 0;

			int iIndex = -1;
			int e1, e2, e3, e4;
			int f1, f2, f3, f4;

			// A parent that is not found, and any index out of range, gives 65535: -1 cast to
			// UInt16.
			if (index >= m_wAnzMenuTab)
				return unchecked((UInt16)iIndex);

			// Diesen Eintrag auseinanderpulen
			getMenuNr(m_pMenuTab[index].kapNr, out e1, out e2, out e3, out e4);

			// Alle Einträge durchgehen und den übergeordneten Eintrag suchen
			for (iNr = 0; iNr < m_wAnzMenuTab; iNr++)
			{
				// Diesen Eintrag auch auseinanderpulen
				getMenuNr(m_pMenuTab[iNr].kapNr, out f1, out f2, out f3, out f4);

				if (e4 != 0)
				{
					if ( (f1 == e1) && (f2 == e2) && (f3 == e3) && (f4 == 0) )
					{
						// Identisch in den ersten drei Ziffern
						iIndex = iNr;
						break;
					}
					continue;
				}
				if (e3 != 0)
				{
					if ( (f1 == e1) && (f2 == e2) && (f3 == 0) && (f4 == 0) )
					{
						// In den ersten zwei Ziffern identisch
						iIndex = iNr;
						break;
					}
					continue;
				}
				if (e2 != 0)
				{
					if ( (f1 == e1) && (f2 == 0) && (f3 == 0) && (f4 == 0) )
					{
						// In der ersten Ziffer identisch
						iIndex = iNr;
						break;
					}
					continue;
				}
				// A top-level entry gets entry 0 as its parent.
				if (e1 != 0)
				{
					// Dann ist es auf alle Fälle der erste Eintrag
					iIndex = 0;
					break;
				}
			}

			return unchecked((UInt16)iIndex);
		}

		/*******************************************************************************

			getMenuTextK/setMenuTextK : Liefert/setzt den Kurztext eines Menüpunktes

			Rückgabewert: Menutext

			Parameter:

		*******************************************************************************/
        internal char[] getMenuTextK(uint index, int iSprache)
	    {
			// Short menu text: at most MENUEKURZTEXTLEN characters from the start of the text,
			// with a forced terminator. Unlike getMenuText, this copy does not convert encodings.
			char[] menuetext = new char[Parameters.MENUEKURZTEXTLEN+1];

			if (index >= m_wAnzMenuTab)
				return string.Empty.ToCharArray();

			if( iSprache < 0 )
				iSprache = this.m_iSprache;
            
			if( iSprache == Parameters.DMTEXT_DEUTSCH )
                NativeMethods.strncpy(menuetext, m_pMenuTab[(int)index].textDE, Parameters.MENUEKURZTEXTLEN);
            else
                NativeMethods.strncpy(menuetext, m_pMenuTab[(int)index].textEN, Parameters.MENUEKURZTEXTLEN);


            menuetext[Parameters.MENUEKURZTEXTLEN] = '\0';

            return menuetext;
	    }

		internal int setMenuTextK(int index, string szText, int iSprache)
		{
			// Writes MENUEKURZTEXTLEN characters at offset 0 of the German text only.
			if ((index < 0) || index >= m_wAnzMenuTab || (szText.Length > Parameters.MENUEKURZTEXTLEN))
				return -1;

			if( iSprache < 0 )
				iSprache = m_iSprache;

			NativeMethods.strcpy(m_szTemp, szText);
			while(m_szTemp.Length < Parameters.MENUEKURZTEXTLEN)
                NativeMethods.strcat(ref m_szTemp, " ");

			if( iSprache == Parameters.DMTEXT_DEUTSCH )
				NativeMethods.memmove(m_pMenuTab[index].textDE, m_szTemp, Parameters.MENUEKURZTEXTLEN);
			return 0;
		}

        private void getMenuNr(char[] szKapNr, out int e1, out int e2, out int e3, out int e4)
        {
            // Splits an 8-character chapter number into four two-digit numbers: '01020300' gives
            // 1, 2, 3, 0. Any other length gives all zeros, for which getMenuItemParent finds no
            // parent.
            char[] temp = new char[3];

            // Kapitelbeschreibung auseinanderpulen
            e1 = e2 = e3 = e4 = 0;

            if (NativeMethods.strlen(szKapNr) != 8)
                return;

            temp[0] = szKapNr[0];
            temp[1] = szKapNr[1];
            temp[2] = '\0';
            e1 = NativeMethods.atoi(temp);

            temp[0] = szKapNr[2];
            temp[1] = szKapNr[3];
            temp[2] = '\0';
            e2 = atoi(temp);

            temp[0] = szKapNr[4];
            temp[1] = szKapNr[5];
            temp[2] = '\0';
            e3 = atoi(temp);

            temp[0] = szKapNr[6];
            temp[1] = szKapNr[7];
            temp[2] = '\0';
            e4 = atoi(temp);
        }

        internal uint getMenuFirstMP(uint index)
		{
			// First record of the MP range listed under this menu entry; getMPMenuId searches
			// these ranges. An invalid index gives 0xffff.
			if (index >= m_wAnzMenuTab)
				return 0xffff;

			return m_pMenuTab[index].firstMP;
		}

        internal uint getMenuLastMP(uint index)
		{
			// Last record of that range, with the same error value.
			if (index >= m_wAnzMenuTab)
				return 0xffff;

			return m_pMenuTab[index].lastMP;
		}

		/*******************************************************************************

			isMPDate : Liefert true, wenn der Punkt ein Datum enthält

			Rückgabewert: true/false

		*******************************************************************************/
		internal bool isMPDate(int recNr)
		{
			// Bit 64 of KF1LoWord. The value texts then decode the value as a date.
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return false;

            if (Convert.ToBoolean(m_pMPDescrTab[recNr].KF1LoWord & 64))
				return true;

			return false;
		}

		internal bool isMPDate(UInt32 recNr)
		{
			return isMPDate((int) recNr);
		}

		/*******************************************************************************

			isMPTime : Liefert true, wenn der Punkt eine Zeit enthält

			Rückgabewert: true/false
		*******************************************************************************/
		internal bool isMPTime(int recNr)
		{
			// Special number 31. The value texts then show hours and minutes, and getEinheit cuts
			// the unit at its last ':'.
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return false;

			if (m_pMPDescrTab[recNr].SondNr == 31)
				return true;

			return false;
		}

		internal bool isMPTime(UInt32 recNr)
		{
			return isMPTime((int) recNr);
		}

		/// <summary>
		/// Rechnet den internen Wert in den VOB-Wert um
		/// </summary>
		/// <param name="recNr"></param>
		/// <param name="lWert"></param>
		/// <returns></returns>
        internal double internToVob(int recNr, int lWert)
        {
            // Reverse of vobToIntern, for display. The value is read by VarTyp as unsigned 16,
            // signed 16 or unsigned 32 bits. It is multiplied by VobMult / 10000 + VobOff, divided
            // by the master factor and rounded to getNachkomma decimals. With VobMult 100, VobOff
            // 0, master factor 1 and 1 decimal, 150 gives 1.5.
            short sTemp;
            ushort usTemp;
            uint ulTemp;
            double dTemp;
            double dMaster;

			// Wert vom Master abh. machen
			dMaster = getMasterVob(recNr);
			dTemp = (double)m_pMPDescrTab[recNr].VobMult / 10000 + (double)m_pMPDescrTab[recNr].VobOff;

            switch (getMPATyp(recNr))
            {
                case 1:
                    usTemp = NativeMethods.LOWORD(lWert);
                    dTemp = dTemp * usTemp;
                    break;

                case 2:
                    sTemp = (short)(NativeMethods.LOWORD(lWert));
                    dTemp = dTemp * sTemp;
                    break;

                case 4:
                    ulTemp = (uint)lWert;
                    dTemp = dTemp * (double)ulTemp;
                    break;

                default:
                    dTemp = dTemp * lWert;
                    break;
            }

            return round(dTemp / dMaster, getNachkomma(recNr));
        }

		// liefert den MP-Text eines Eintrags der Auswahltabelle
		internal char[] getAuswahlTabMPText(int index)
		{
			// A valid index returns the table's own array.
			if ((index < 0) || (index >= m_wAnzAuswahlTab))
				return "".ToCharArray();

			return m_pAuswahlTab[index].MPText;
		}

		// liefert den Index des Messpunkts 60.00
		internal int getIndexMPA_60_00()
		{
			// Stays -1 until readDMod finds an MP at that address.
			return m_iIndexMPA_60_00;
		}

		internal int getIndexMPA_61_00()
		{
			return m_iIndexMPA_61_00;
		}

        /*******************************************************************************

            getKonfigTabIndex : Holt den Index aus der Konfigurationstabelle.

            Rückgabewert: Index

            Parameter:
                index		 Index in der Konfigurationstabelle

        *******************************************************************************/
        internal ushort getKonfigTabIndex(int index)
        {
            // Record number of the MP that a configuration entry points to. An invalid index gives
            // 0xffff, which the text getters then treat as an invalid record.
            if ((index < 0) || (index >= m_wAnzKonfigTab))
                return 0xffff;

            return m_pKonfigTab[index].Index;
        }

		/*******************************************************************************

			getLogikOpText : Konvertiert einen Logikoperator in einen Text

			Rückgabewert: String mit Operator

			Parameter:
						wOp		Logical Operator
						wDPTyp		Datenpunkttyp

		*******************************************************************************/
        internal string getLogikOpText(byte wOp, ushort wDPTyp)
        {
            // Names an operator for display. For DP type 5 with more than 45 MMI texts, the names
            // come from MMI texts 41 to 45 in the current language, the parentheses stay literal,
            // and trailing spaces are cut. With fewer texts, fixed English words are used: 2 OR, 4
            // AND, 8 '(', 16 ')', 32 NOT, 64 OR NOT, 128 AND NOT. Other types return an empty
            // string.
            char[] szTempBuf = new char[Parameters.MMITEXTLEN + 1];

            if (wDPTyp == 5)
            {
                if (getAnzMMIText() > 45)
                {
                    switch (wOp)
                    {
                        case 2:
                            NativeMethods.strcpy(szTempBuf, getMMIText((ushort)42));
                            break;
                        case 4:
                            NativeMethods.strcpy(szTempBuf, getMMIText((ushort)44));
                            break;
                        case 8:
                            NativeMethods.strcpy(szTempBuf, "(");
                            break;
                        case 16:
                            NativeMethods.strcpy(szTempBuf, ")");
                            break;
                        case 32:
                            NativeMethods.strcpy(szTempBuf, getMMIText((ushort)41));
                            break;
                        case 64:
                            NativeMethods.strcpy(szTempBuf, getMMIText((ushort)43));
                            break;
                        case 128:
                            NativeMethods.strcpy(szTempBuf, getMMIText((ushort)45));
                            break;
                        default:
                            NativeMethods.strcpy(szTempBuf, "UNDEF");
                            break;
                    }

                    // Cuts trailing spaces from the fixed-width MMI text one character at a time.
                    int n;
                    // abschließende Leerzeichen entfernen
                    do
                    {
                        n = NativeMethods.strlen(szTempBuf) - 1;
                        if (szTempBuf[n] != ' ')
                            break;

                        szTempBuf[n] = '\0';
                    }
                    while (n > 0);
                    return new string(szTempBuf);
                }
                else
                {
                    switch (wOp)
                    {
                        case 2:
                            return "OR";
                        case 4:
                            return "AND";
                        case 8:
                            return "(";
                        case 16:
                            return ")";
                        case 32:
                            return "NOT";
                        case 64:
                            return "OR NOT";
                        case 128:
                            return "AND NOT";
                        default:
                            return "UNDEF";
                    }
                }
            }
            else if (wDPTyp == 4)
            {
                // Type 4 knows only OR (2) and NOT (32).
                if (getAnzMMIText() > 45)
                {
                    switch (wOp)
                    {
                        case 2:
                            NativeMethods.strcpy(szTempBuf, getMMIText((ushort)42));
                            break;
                        case 32:
                            NativeMethods.strcpy(szTempBuf, getMMIText((ushort)41));
                            break;
                        default:
                            NativeMethods.strcpy(szTempBuf, "UNDEF");
                            break;
                    }

                    int n;
                    // abschließende Leerzeichen entfernen
                    do
                    {
                        n = NativeMethods.strlen(szTempBuf) - 1;
                        if (szTempBuf[n] != ' ')
                            break;

                        szTempBuf[n] = '\0';
                    }
                    while (n > 0);
                    return new string(szTempBuf);
                }
                else
                {
                    switch (wOp)
                    {
                        case 2:
                            return "OR";
                        case 32:
                            return "NOT";
                        default:
                            return "UNDEF";
                    }
                }
            }
            else if (wDPTyp == 9)	// STATUSWORD
            {
                // Type 9 always uses MMI texts 34 to 38, without the count check.
                switch (wOp)
                {
                    case 8:
                        NativeMethods.strcpy(szTempBuf, this.getMMIText((ushort)34));
                        break;
                    case 32:
                        NativeMethods.strcpy(szTempBuf, this.getMMIText((ushort)35));
                        break;
                    case 2:
                        NativeMethods.strcpy(szTempBuf, this.getMMIText((ushort)36));
                        break;
                    case 64:
                        NativeMethods.strcpy(szTempBuf, this.getMMIText((ushort)37));
                        break;
                    case 4:
                        NativeMethods.strcpy(szTempBuf, this.getMMIText((ushort)38));
                        break;
                    default:
                        NativeMethods.strcpy(szTempBuf, "UNDEF");
                        break;
                }

                int n;
                // abschließende Leerzeichen entfernen
                do
                {
                    n = NativeMethods.strlen(szTempBuf) - 1;
                    if (szTempBuf[n] != ' ')
                        break;

                    szTempBuf[n] = '\0';
                }
                while (n > 0);
                return new string(szTempBuf);
            }

            return "";
        }

		/*******************************************************************************

			getMMIText : Ermittelt den MMI-Text, abhängig von der eingestellten Sprache

			Rückgabewert: MMI-Text

			Parameter: 
						index		Index des gewünschten Textes
						iSprache	Sprache

		*******************************************************************************/
        internal char[] getMMIText(ushort index)
        {
            return getMMIText(index, -1);
        }
        internal char[] getMMIText(ushort index, int iSprache)
	    {
			// An index past the table gives an empty array. German texts go through the
			// encoding-converting copy and English ones are copied as stored, MMITEXTLEN
			// characters plus a terminator either way.
			char[] menuetext = new char[Parameters.MMITEXTLEN+1];

			if (index >= m_wAnzMMITextTab)
				return "".ToCharArray();

			if( iSprache < 0 )
				iSprache = this.m_iSprache;

			if( iSprache == Parameters.DMTEXT_DEUTSCH )
                NativeMethods.memcpyWithEncodingConversion(menuetext, GetRegionalLanguageEncoding(), m_pMMITextTab[(int)index].textDE, GetReferenceEncoding(), Parameters.MMITEXTLEN);
            else
                NativeMethods.memcpy(menuetext, m_pMMITextTab[(int)index].textEN, Parameters.MMITEXTLEN);

            menuetext[Parameters.MMITEXTLEN] = '\0';

            return menuetext;
	    }

		/*******************************************************************************

			getAnzMMIText : Liefert die Anzahl der Textstrings der Tabelle	

			Rückgabewert: der Wert
		*******************************************************************************/
		internal UInt16 getAnzMMIText()
		{
			return m_wAnzMMITextTab;
		}

		/*******************************************************************************

			getTextMPValue : liefert den Text eines Text-MP

			Bemerkung : Der Puffer muss bereits eine Länge von mindestens
			TEXTMPLEN haben.

			Rückgabewert: 0 oder -1 bei Misserfolg

			Parameter:
				recNr	Recordnummer des MP	
			szText	char[]  Ausgabepuffer

		*******************************************************************************/
		internal int getTextMPValue(int recNr, char[] szText)
		{
			// Copies TEXTMPLEN characters of a text MP's text. For other MPs the buffer is filled
			// with character code 32 (space) and -1 is returned. szText must hold at least
			// TEXTMPLEN characters.
			if (szText == null)
				return -1;

			int lIndex = this.getTextMPIndex(recNr);

			if (lIndex < 0)
			{
                memset(szText, 32, Parameters.TEXTMPLEN);
                return -1;
			}

            NativeMethods.memcpy(szText, m_pTextMPTab[lIndex].text, Parameters.TEXTMPLEN);

            return 0;
		}

		/*******************************************************************************

			getMPWertTextUndef : Liefert den ausgewerteten Werttext des MPs,
								 unabhängig vom undef-Flag.

			Rückgabewert: Wertetext

			Parameter:
						recNr		Recordnummer des MP		
						pWert		Parameterwert	
						pLogik		Logiktabelle
						iSprache	Sprache

		*******************************************************************************/
        internal char[] getMPWertTextUndef(int recNr, ref TParamWert pWert, ref TLogikTab pLogik, int iSprache)
	    {
            // Same formatting as getMPWertText, but the undef flag is ignored and the unit is
            // always appended. pWert and pLogik, when not null, replace the stored value and the
            // stored logic table.
            char[] szValueText = new char[Parameters.TEXTLEN];
            szValueText[0] = '\0';

            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return szValueText;

            if (iSprache < 0)
                iSprache = m_iSprache;

	        ushort wIndex;
	        ushort wSubIndex;
            ushort wDPTyp;
            int lIndex;
            int wTemp;

            int wPIndex = this.getLogikTabIndex(recNr);

            int wert;
            if (pWert != null)
                wert = pWert.wert;
            else
                wert = m_pParamWert[recNr].wert;

            float f;
            double dValue;
            TLogikTab logik;
            if (pLogik != null)
                logik = pLogik;
            else
            {
                if (wPIndex < 0)
                    logik = null;
                else
                    logik = m_pLogikTab[wPIndex];
            }

            // A date packs day, month and year into 16 bits: day = w % 31 + 1, month = w / 31 % 12
            // + 1, year = w / 372 + 97, wrapped past 99. So 1200 gives 23.03.00.
            if (isMPDate(recNr))
            {
                wSubIndex = NativeMethods.LOWORD(wert);
                uint d = (uint)(wSubIndex % 31 + 1);
                uint m = (uint)(wSubIndex / 31 % 12 + 1);
                uint y = (uint)(wSubIndex / 372 + 97);

                if (y > 99)
                    y -= 100;

                NativeMethods.sprintf(ref szValueText, "%02d.%02d.%02d ", d, m, y);
                NativeMethods.strcat(ref szValueText, getEinheit(recNr, iSprache));
                return szValueText;
            }
            else if (isMPTime(recNr))
            {
                // Time is stored as minutes of the day: 754 gives 12:34.
                wSubIndex = NativeMethods.LOWORD(wert);
                uint h;
                uint m;
                m = wSubIndex % 60u;
                h = wSubIndex / 60u;
                NativeMethods.sprintf(ref szValueText, "%02d:%02d    ", h, m);
                NativeMethods.strcat(ref szValueText, getEinheit(recNr, iSprache));
                return szValueText;
            }
            else if (getSondNr(recNr) == 98)
            {
                wIndex = NativeMethods.LOWORD(wert);
                ushort v;
                if (getSondNr(recNr + 1) == 99)
                    v = NativeMethods.LOWORD(getValue(recNr + 1));
                else
                {
                    wIndex = 0;
                    v = 0;
                }

                szValueText = $"{v / 1000:0}.{v % 1000:000}{wIndex / 10:000}.{wIndex % 10:0}".ToCharArray();
                return szValueText;
            }
            else if (getSondNr(recNr) == 97)
            {
                wIndex = NativeMethods.LOWORD(wert);
                ushort v;
                if (getSondNr(recNr + 1) == 96)
                    v = NativeMethods.LOWORD(getValue(recNr + 1));
                else
                {
                    wIndex = 0;
                    v = 0;
                }


                szValueText = $"{wIndex:0000}{v:0000}".ToCharArray();
                return szValueText;
            }
            else if (getSondNr(recNr) == 700)
            {
                ushort wInvis1 = 0;
                ushort wInvis2 = 0;
                ushort wInvis3 = 0;
                wIndex = NativeMethods.LOWORD(wert);
                if (getSondNr(recNr + 1) == 701)
                    wInvis1 = NativeMethods.LOWORD(getValue(recNr + 1));
                if (getSondNr(recNr + 2) == 702)
                    wInvis2 = NativeMethods.LOWORD(getValue(recNr + 2));
                if (getSondNr(recNr + 3) == 703)
                    wInvis3 = NativeMethods.LOWORD(getValue(recNr + 3));
                szValueText = $"{wIndex}.{wInvis1}.{wInvis2}.{wInvis3}".ToCharArray();
                return szValueText;
            }
            else if (getSondNr(recNr) == 801)
            {
                NativeMethods.memset(szValueText, 0, NativeMethods.SizeOf(szValueText));
                wIndex = NativeMethods.LOWORD(wert);
                szValueText[0] = (char)NativeMethods.HIBYTE(wIndex);
                szValueText[1] = (char)NativeMethods.LOBYTE(wIndex);
                if (getSondNr(recNr + 1) == 802)
                {
                    wIndex = NativeMethods.LOWORD(getValue(recNr + 1));
                    szValueText[2] = (char)NativeMethods.HIBYTE(wIndex);
                    szValueText[3] = (char)NativeMethods.LOBYTE(wIndex);
                }
                if (getSondNr(recNr + 2) == 803)
                {
                    wIndex = NativeMethods.LOWORD(getValue(recNr + 2));
                    szValueText[4] = (char)NativeMethods.HIBYTE(wIndex);
                    szValueText[5] = (char)NativeMethods.LOBYTE(wIndex);
                }
                return szValueText;
            }
            else if (getSondNr(recNr) == 804)
            {
                NativeMethods.memset(szValueText, 0, NativeMethods.SizeOf(szValueText));
                wIndex = NativeMethods.LOWORD(wert);
                szValueText[0] = (char)NativeMethods.HIBYTE(wIndex);
                szValueText[1] = (char)NativeMethods.LOBYTE(wIndex);
                if (getSondNr(recNr + 1) == 805)
                {
                    wIndex = NativeMethods.LOWORD(getValue(recNr + 1));
                    szValueText[2] = (char)NativeMethods.HIBYTE(wIndex);
                    szValueText[3] = (char)NativeMethods.LOBYTE(wIndex);
                }
                return szValueText;
            }
            else if (getSondNr(recNr) == 806)
            {
                NativeMethods.memset(szValueText, 0, NativeMethods.SizeOf(szValueText));
                wIndex = NativeMethods.LOWORD(wert);
                NativeMethods.strcpy(szValueText, (wIndex / 10).ToString());
                szValueText[1] = '.';
                szValueText[2] = Convert.ToChar(wIndex % 10 + Convert.ToByte('A'));
                return szValueText;
            }

            wDPTyp = getDPTyp(recNr);
            switch (wDPTyp)
            {
                case 1:
                case 8:
                    {
                        // Marker values show MMI texts 1 (blocked), 3 (overflow) and 2 (not
                        // measured) when the descriptor allows them. Other values are converted by
                        // internToVob and printed with getNachkomma decimals, followed by the
                        // unit.
                        wIndex = NativeMethods.LOWORD(wert);
                        if ((wIndex == 65535) && isAllowedMPBlocked(recNr))
                        {
                            NativeMethods.strcpy(szValueText, getMMIText((ushort)1, iSprache));
                            return szValueText;
                        }
                        else if ((wIndex == 49154) && isAllowedMPOverflow(recNr))
                        {
                            NativeMethods.strcpy(szValueText, getMMIText((ushort)3, iSprache));
                            return szValueText;
                        }
                        else if ((wIndex == 49153) && isAllowedMPNotMeasured(recNr))
                        {
                            NativeMethods.strcpy(szValueText, getMMIText((ushort)2, iSprache));
                            return szValueText;
                        }
                        wTemp = getNachkomma(recNr);
                        dValue = internToVob(recNr, wert);
                        NativeMethods.sprintf(szValueText, "%-.*f ", wTemp, dValue);

                        NativeMethods.strcat(ref szValueText, getEinheit(recNr, iSprache));

                        return szValueText;
                    }
                case 2:
                case 7:
                    {
                        // Selection types show the selected entry's text, or MMI text 0 for an
                        // index outside the range.
                        wIndex = NativeMethods.LOWORD(wert);
                        if ((wIndex < getTabStart(recNr)) || (wIndex > getTabEnd(recNr)))
                            NativeMethods.strcpy(szValueText, getMMIText((ushort)0, iSprache));
                        else
                            NativeMethods.strcpy(szValueText, getAuswahlTabText(wIndex, iSprache));

                        return szValueText;
                    }
                case 3:
                    {
                        wIndex = NativeMethods.LOWORD(wert);
                        if ((wIndex < getTabStart(recNr)) || (wIndex > getTabEnd(recNr)))
                        {
                            NativeMethods.strcpy(szValueText, getMMIText((ushort)0, iSprache));
                            return szValueText;
                        }

                        // Konfiggruppe anzeigen, insb. Verweis auf MP 60.00 unterdrücken
                        lIndex = this.getKonfigTabIndex(wIndex);
                        if (lIndex == this.getIndexMPA_60_00())
                        {
                            szValueText = $"{getTextMPA_60_00(iSprache), 20}".ToCharArray();
                            return szValueText;
                        }
                        else if (lIndex == this.getIndexMPA_61_00())
                        {
                            szValueText = $"{getTextMPA_61_00(iSprache), 20}".ToCharArray();
                            return szValueText;
                        }

                        szValueText = $"{getFktGrpText(lIndex, iSprache), 5} {getDescrText(lIndex, iSprache), 20}".ToCharArray();
                        return szValueText;
                    }
                case 4:
                case 5:
                case 9:
                    // Logic types show the MP of the first link and add ' -->' when more links
                    // follow. Without links, the description of MP 60.00 is shown.
                    if (logik != null && logik.anzItems > 0 && logik.aIndex != null)
                    {
                        lIndex = logik.aIndex[0];
                        lIndex = this.getKonfigTabIndex(lIndex);
                        NativeMethods.sprintf(ref szValueText, "%5s %20s", getFktGrpText(lIndex), getDescrText(lIndex));

                        if (logik.anzItems > 1)
                            NativeMethods.strcat(ref szValueText, " -->");
                    }
                    else
                        NativeMethods.strcpy(szValueText, this.getTextMPA_60_00());

                    return szValueText;
                case 6:
                    // Event values hold float bits, printed with the MP's decimals.
                    if (isAllowedMPNotMeasured(recNr) && NativeMethods.LOWORD(wert) == 49153)
                        NativeMethods.strcpy(szValueText, getMMIText((ushort)2));
                    else
                    {
                        NativeMethods.memcpy(out f, wert, 4);
                        wTemp = getNachkomma(recNr);
                        NativeMethods.sprintf(szValueText, "%-.*f ", wTemp, (double)f);
                        NativeMethods.strcat(ref szValueText, getEinheit(recNr));
                    }
                    return szValueText;
                case 10:
                    {
                        wSubIndex = NativeMethods.LOWORD(wert);
                        NativeMethods.memset(szValueText, 0, NativeMethods.SizeOf(szValueText));
                        {
                            // Bit streams: bit s stands for selection entry TabStart + s. The
                            // first set bit's text is shown, and ' -->' is added when another bit
                            // is set. With TabStart 20, TabEnd 23 and value 6 (bits 1 and 2),
                            // entry 21's text is shown with ' -->'. With no bit set, the 60.00
                            // description is shown.
                            int e = getTabEnd(recNr) - getTabStart(recNr) + 1;
                            for (int s = 0; s < e; ++s)
                            {
                                ushort wBit = (ushort)(1 << s);
                                if (Convert.ToBoolean(wSubIndex & wBit))
                                {
                                    if (NativeMethods.strlen(szValueText) == 0)
                                        NativeMethods.strcpy(szValueText, getAuswahlTabText(s + getTabStart(recNr)));
                                    else
                                    {
                                        NativeMethods.strcat(ref szValueText, " -->");
                                        break;
                                    }
                                }
                            }
                        }

                        if (NativeMethods.strlen(szValueText) == 0)
                            NativeMethods.strcpy(szValueText, getTextMPA_60_00());

                        return szValueText;
                    }
                case 11:
                    // Text MPs show their text, or MMI text 0 when the slot is missing.
                    NativeMethods.memset(szValueText, 0, NativeMethods.SizeOf(szValueText));
                    if (getTextMPValue(recNr, szValueText) < 0)
                        NativeMethods.strcpy(szValueText, getMMIText((ushort)0));
                    return szValueText;

                default:
                    NativeMethods.strcpy(szValueText, getMMIText((ushort)0));
                    return szValueText;
            }
        }

        private string getTextMPA_61_00(int iSprache)
        {
            // Description of the MP that readDMod found at 61.00. An index of -1 gives an empty
            // string.
            if (iSprache < 0)
                iSprache = this.m_iSprache;

            return getDescrText(this.m_iIndexMPA_61_00, iSprache);
        }

        private string getTextMPA_61_00()
        {
            return getTextMPA_61_00(-1);
        }

        private string getTextMPA_60_00(int iSprache)
        {
            // Description of the MP that readDMod found at 60.00, with the same handling of -1.
            if (iSprache < 0)
                iSprache = this.m_iSprache;

            return getDescrText(this.m_iIndexMPA_60_00, iSprache);
        }

        private string getTextMPA_60_00()
        {
            return getTextMPA_60_00(-1);
        }

		/*******************************************************************************

			isMPSoftKonfig : Liefert true, wenn der MP Software-Konfigurierbar ist.

			Rückgabewert: TrueFalse (BOOL)

			Parameter:
						recNr		Recordnummer des MP

		*******************************************************************************/
		internal bool isMPSoftKonfig(int recNr)
		{
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return false;

			// Special number 20.
			if (m_pMPDescrTab[recNr].SondNr == 20)
				return true;

			return false;
		}

        internal int isGrpUsed(char[] szGrp)
        {
            // Returns the first MP that refers to a function group by name. That is either a
            // configuration MP whose selected entry points to an MP with that group text, or a
            // logic MP with such a link. A selected index of 0 or below is skipped. Returns -1
            // when nothing refers to the group.
            int i, iAnzMW;
            int iKonfigIndex;
            ushort wErg;

            for (i = 0; i < m_wAnzMPDescr; i++)
            {
                switch (getDPTyp(i))
                {
                    case 3:
                        iKonfigIndex = this.getIndex(i);
                        if (iKonfigIndex <= 0)
                            continue;
                        wErg = this.getKonfigTabIndex(iKonfigIndex);
                        if (strcmp(szGrp, getFktGrpText(wErg)) != 0)
                            continue;
                        return i;
                    case 4:
                    case 5:
                    case 9:
                        iAnzMW = this.getAnzLogikVkn(i);
                        for (int j = 0; j < iAnzMW; j++)
                        {
                            wErg = this.getLogikVkn(i, j);
                            wErg = getKonfigTabIndex(wErg);
                            if (strcmp(szGrp, getFktGrpText(wErg)) == 0)
                                return i;
                        }
                        break;
                    default:
                        break;
                }
            }

            return -1;
        }

        internal int isFuncUsed(int iMasterInvIndex)
        {
            // Same search as isGrpUsed, but compares the referenced MP's MasterMPinv with
            // iMasterInvIndex.
            int i, j, iAnzMW, iKonfigIndex;
            ushort wErg;

            for (i = 0; i < m_wAnzMPDescr; i++)
            {
                switch (getDPTyp(i))
                {
                    case 3:
                        iKonfigIndex = this.getIndex(i);
                        if (iKonfigIndex <= 0)
                            continue;
                        wErg = this.getKonfigTabIndex(iKonfigIndex);
                        if (iMasterInvIndex != getMasterInvIndex(wErg))
                            continue;
                        return i;
                    case 4:
                    case 5:
                    case 9:
                        iAnzMW = this.getAnzLogikVkn(i);
                        for (j = 0; j < iAnzMW; j++)
                        {
                            wErg = this.getLogikVkn(i, j);
                            wErg = getKonfigTabIndex(wErg);
                            if (iMasterInvIndex == getMasterInvIndex(wErg))
                                return i;
                        }
                        break;
                    default:
                        break;
                }
            }

            return -1;
        }

		/*******************************************************************************

			getEinschaltMP : Liefert die MP-Recordnummer des Einschaltpunkts einer Gruppe

			Rückgabewert: nr

			Parameter:
						szGrp		Funktionsgruppe

		*******************************************************************************/
		internal int getEinschaltMP(char[] szGrp)
		{
			// First switch-on MP whose function group text equals szGrp, or -1.
			for (int i = 0; i < m_wAnzMPDescr; i++)
			{
				if (isMPEinschalt(i))
				{
					if (strcmp(szGrp, getFktGrpText(i)) == 0)
						return i;
				}
			}
			return -1;
		}

		/*******************************************************************************

			isMPEinschalt : Liefert true, wenn der MP ein Einschaltgruppenpunkt ist.

			Rückgabewert: TrueFalse (BOOL)

			Parameter:
						recNr		Recordnummer des MP
		*******************************************************************************/
        internal bool isMPEinschalt(int recNr)
	    {
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return false;

            // Bit 2 of KF1LoWord.
            if ((m_pMPDescrTab[recNr].KF1LoWord & 2) != 0)
				return true;

	        return false;
	    }

		/*******************************************************************************

			isMPEinzelsendbar : Liefert true, wenn der MP immer in die Datei eingebracht 
								werden soll.

			Rückgabewert: TrueFalse (BOOL)

			Parameter:
						recNr		Recordnummer des MP

		*******************************************************************************/
		internal bool isMPEinzelsendbar(int recNr)
		{
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return false;

            // Bit 128 of Flags.
            if ((m_pMPDescrTab[recNr].Flags & 128) != 0)
                return true;

            return false;
		}

        internal bool isMPOnline(int recNr)
        {
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return false;

            // Bit 4 of Flags.
            if (Convert.ToBoolean(m_pMPDescrTab[recNr].Flags & 4))
                return true;

            return false;
        }

		/*******************************************************************************

			isMPProtection : Liefert true, wenn der MP ein Protection-MP ist.

			Rückgabewert: TrueFalse (BOOL)

			Parameter recNr		Recordnummer des MP
		*******************************************************************************/
		internal bool isMPProtection(int recNr)
		{
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return false;

			// True when Control is 0, that is, when no control bit is set at all.
			if (m_pMPDescrTab[recNr].Control == 0)
				return true;

            return false;
		}

		/*******************************************************************************

			isMPPasswd : Determines if MP is of password type /  MP ist vom Typ Passwort ?

			Rückgabewert: bool (true|false)

			Parameter: recNr		Recordnummer des MP
		
		*******************************************************************************/
		internal bool isMPPasswd(int recNr)
		{
			if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
				return false;

			// AttribReadWrite must be exactly 8; a value that merely includes that bit does not
			// count.
			if (m_pMPDescrTab[recNr].AttribReadWrite == 8)
				return true;

            return false;
		}

		/********************************************************************************/
		/*		 getMPWertText                                                      */
		/*                                                                            */
		/* Diese Funktion liefert den ausgewerteten Werttext des MPs.                 */
		/*                                                                            */
		/* Parameter:                                                                 */
		/*  recNr     	Recordnummer des MP                                           */
		/*  pWert       Alternativer MP-Parameter-Wert                                */
		/*  pLogik      Alternativer MP-Logik-Wert                                    */
		/*  iSprache    Sprache, in der der Text zurückgegeben wird	                  */
		/*  eCtrlUnit		 Control über die Ausgabe der Einheit                         */
		/*  MPTXT_withUnit: Ausgabe des Wertes mit Einheit                       */
		/*  MPTXT_withoutUnit: Ausgabe des Wertes ohne Einheit                   */
		/*                                                                            */
		/* Rückgabewert:                                                              */
		/*  Ausgelesener Werttext.	                                                  */
		/*                                                                            */
		/********************************************************************************/
        internal char[] getMPWertText(int recNr, TParamWert pWert, TLogikTab[] pLogik, int iSprache, TeCtrlUnit eCtrlUnit)
        {
            // Formats a value as text in iSprache (a negative value means m_iSprache), from pWert
            // or, when that is null, from the stored value. Unlike getMPWertTextUndef, an undef
            // flag of 1 always gives MMI text 0, pLogik is an array whose first element is used,
            // and eCtrlUnit decides whether units are appended.
            char[] szValueText = new char[Parameters.TEXTLEN];
            szValueText[0] = '\0';

            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return szValueText;

            if (iSprache < 0)
                iSprache = m_iSprache;

            ushort wIndex;
            ushort wSubIndex;
            ushort wDPTyp;
            int lIndex;
            int wTemp;

            int wPIndex = this.getLogikTabIndex(recNr);
            float f;

            int wert;
            byte undef;
            if (pWert != null)
            {
                wert = pWert.wert;
                undef = pWert.undef;
            }
            else
            {
                wert = m_pParamWert[recNr].wert;
                undef = m_pParamWert[recNr].undef;
            }

            double dValue;
            TLogikTab logik;
            // pLogik[0] is used directly, so a caller passes a one-element array for this MP.
            if (pLogik != null)
                logik = pLogik[0];
            else
            {
                if (wPIndex < 0)
                    logik = null;
                else
                    logik = m_pLogikTab[wPIndex];
            }

            if (undef == 1) // Undef-Flag: es wird immer der Undef-Text geliefert
            {
                NativeMethods.strcpy(szValueText, getMMIText((ushort)0, iSprache));
                return szValueText;
            }
            
            // Same date packing as in getMPWertTextUndef; the unit follows only with
            // MPTXT_withUnit.
            if (isMPDate(recNr))
            {
                wSubIndex = NativeMethods.LOWORD(wert);
                uint d = (uint)(wSubIndex % 31 + 1);
                uint m = (uint)(wSubIndex / 31 % 12 + 1);
                uint y = (uint)(wSubIndex / 372 + 97);

                if (y > 99)
                    y -= 100;

                NativeMethods.sprintf(ref szValueText, "%02d.%02d.%02d ", d, m, y);
                if (eCtrlUnit == TeCtrlUnit.MPTXT_withUnit)
                    NativeMethods.strcat(ref szValueText, this.getEinheit(recNr, iSprache));
                return szValueText;
            }
            else if (isMPTime(recNr))
            {
                // Minutes of the day as in getMPWertTextUndef; the unit follows only with
                // MPTXT_withUnit.
                wSubIndex = NativeMethods.LOWORD(wert);
                uint h;
                uint m;

                m = wSubIndex % 60u;
                h = wSubIndex / 60u;

                NativeMethods.sprintf(ref szValueText, "%02d:%02d    ", h, m);
                if (eCtrlUnit == TeCtrlUnit.MPTXT_withUnit)
                    NativeMethods.strcat(ref szValueText, this.getEinheit(recNr, iSprache));
                return szValueText;
            }
            else if (getSondNr(recNr) == 98)
            {
                wIndex = NativeMethods.LOWORD(wert);
                ushort v;
                if (getSondNr(recNr + 1) == 99)
                    v = NativeMethods.LOWORD(getValue(recNr + 1));
                else
                {
                    wIndex = 0;
                    v = 0;
                }

                szValueText = $"{v / 1000:0}.{v % 1000:000}{wIndex / 10:000}.{wIndex % 10:0}".ToCharArray();
                return szValueText;
            }
            else if (getSondNr(recNr) == 97)
            {
                wIndex = NativeMethods.LOWORD(wert);
                ushort v;
                if (getSondNr(recNr + 1) == 96)
                    v = NativeMethods.LOWORD(getValue(recNr + 1));
                else
                {
                    wIndex = 0;
                    v = 0;
                }


                szValueText = $"{wIndex:0000}{v:0000}".ToCharArray();
                return szValueText;
            }
            else if (getSondNr(recNr) == 700)
            {
                ushort wInvis1 = 0;
                ushort wInvis2 = 0;
                ushort wInvis3 = 0;
                wIndex = NativeMethods.LOWORD(wert);
                if (getSondNr(recNr + 1) == 701)
                    wInvis1 = NativeMethods.LOWORD(getValue(recNr + 1));
                if (getSondNr(recNr + 2) == 702)
                    wInvis2 = NativeMethods.LOWORD(getValue(recNr + 2));
                if (getSondNr(recNr + 3) == 703)
                    wInvis3 = NativeMethods.LOWORD(getValue(recNr + 3));
                szValueText = $"{wIndex}.{wInvis1}.{wInvis2}.{wInvis3}".ToCharArray();
                return szValueText;
            }
            else if (getSondNr(recNr) == 801)
            {
                NativeMethods.memset(szValueText, 0, NativeMethods.SizeOf(szValueText));
                wIndex = NativeMethods.LOWORD(wert);
                szValueText[0] = (char)NativeMethods.HIBYTE(wIndex);
                szValueText[1] = (char)NativeMethods.LOBYTE(wIndex);
                if (getSondNr(recNr + 1) == 802)
                {
                    wIndex = NativeMethods.LOWORD(getValue(recNr + 1));
                    szValueText[2] = (char)NativeMethods.HIBYTE(wIndex);
                    szValueText[3] = (char)NativeMethods.LOBYTE(wIndex);
                }
                if (getSondNr(recNr + 2) == 803)
                {
                    wIndex = NativeMethods.LOWORD(getValue(recNr + 2));
                    szValueText[4] = (char)NativeMethods.HIBYTE(wIndex);
                    szValueText[5] = (char)NativeMethods.LOBYTE(wIndex);
                }
                return szValueText;
            }
            else if (getSondNr(recNr) == 804)
            {
                NativeMethods.memset(szValueText, 0, NativeMethods.SizeOf(szValueText));
                wIndex = NativeMethods.LOWORD(wert);
                szValueText[0] = (char)NativeMethods.HIBYTE(wIndex);
                szValueText[1] = (char)NativeMethods.LOBYTE(wIndex);
                if (getSondNr(recNr + 1) == 805)
                {
                    wIndex = NativeMethods.LOWORD(getValue(recNr + 1));
                    szValueText[2] = (char)NativeMethods.HIBYTE(wIndex);
                    szValueText[3] = (char)NativeMethods.LOBYTE(wIndex);
                }
                return szValueText;
            }
            else if (getSondNr(recNr) == 806)
            {
                NativeMethods.memset(szValueText, 0, NativeMethods.SizeOf(szValueText));
                wIndex = NativeMethods.LOWORD(wert);
                NativeMethods.strcpy(szValueText, (wIndex / 10).ToString());
                szValueText[1] = '.';
                szValueText[2] = Convert.ToChar(wIndex % 10 + Convert.ToByte('A'));
                return szValueText;
            }

            wDPTyp = getDPTyp(recNr);
            switch (wDPTyp)
            {
                case 1:
                case 8:
                    {
                        // Marker texts and the decimal conversion as in getMPWertTextUndef, with
                        // the unit controlled by eCtrlUnit.
                        wIndex = NativeMethods.LOWORD(wert);
                        if ((wIndex == 65535) && isAllowedMPBlocked(recNr))
                        {
                            NativeMethods.strcpy(szValueText, getMMIText((ushort)1, iSprache));
                            return szValueText;
                        }
                        else if ((wIndex == 49154) && isAllowedMPOverflow(recNr))
                        {
                            NativeMethods.strcpy(szValueText, getMMIText((ushort)3, iSprache));
                            return szValueText;
                        }
                        else if ((wIndex == 49153) && isAllowedMPNotMeasured(recNr))
                        {
                            NativeMethods.strcpy(szValueText, getMMIText((ushort)2, iSprache));
                            return szValueText;
                        }
                        wTemp = getNachkomma(recNr);
                        dValue = internToVob(recNr, wert);
                        NativeMethods.sprintf(szValueText, "%-.*f ", wTemp, dValue);

                        if (eCtrlUnit == TeCtrlUnit.MPTXT_withUnit)
                            NativeMethods.strcat(ref szValueText, getEinheit(recNr, iSprache));

                        return szValueText;
                    }
                case 2:
                case 7:
                    {
                        // Selection and table event values, as in getMPWertTextUndef.
                        wIndex = NativeMethods.LOWORD(wert);
                        if ((wIndex < getTabStart(recNr)) || (wIndex > getTabEnd(recNr)))
                            NativeMethods.strcpy(szValueText, getMMIText((ushort)0, iSprache));
                        else
                            NativeMethods.strcpy(szValueText, getAuswahlTabText(wIndex, iSprache));

                        return szValueText;
                    }
                case 3:
                    {
                        // Configuration values, as in getMPWertTextUndef, including the special
                        // handling of 60.00 and 61.00.
                        wIndex = NativeMethods.LOWORD(wert);
                        if ((wIndex < getTabStart(recNr)) || (wIndex > getTabEnd(recNr)))
                        {
                            NativeMethods.strcpy(szValueText, getMMIText((ushort)0, iSprache));
                            return szValueText;
                        }

                        // Konfiggruppe anzeigen, insb. Verweis auf MP 60.00 unterdrücken
                        lIndex = this.getKonfigTabIndex(wIndex);
                        if (lIndex == this.getIndexMPA_60_00())
                        {
                            szValueText = $"{getTextMPA_60_00(iSprache), 20}".ToCharArray();
                            return szValueText;
                        }
                        else if (lIndex == this.getIndexMPA_61_00())
                        {
                            szValueText = $"{getTextMPA_61_00(iSprache), 20}".ToCharArray();
                            return szValueText;
                        }

                        szValueText = $"{getFktGrpText(lIndex, iSprache),5} {getDescrText(lIndex, iSprache),20}".ToCharArray();
                        return szValueText;
                    }
                case 4:
                case 5:
                case 9:
                    // Logic types, as in getMPWertTextUndef.
                    if (logik != null && logik.anzItems > 0 && logik.aIndex != null)
                    {
                        lIndex = logik.aIndex[0];
                        lIndex = this.getKonfigTabIndex(lIndex);
                        NativeMethods.sprintf(ref szValueText, "%5s %20s", getFktGrpText(lIndex), getDescrText(lIndex));

                        if (logik.anzItems > 1)
                            NativeMethods.strcat(ref szValueText, " -->");
                    }
                    else
                        NativeMethods.strcpy(szValueText, this.getTextMPA_60_00());

                    return szValueText;
                case 6:
                    if (isAllowedMPNotMeasured(recNr) && NativeMethods.LOWORD(wert) == 49153)
                        NativeMethods.strcpy(szValueText, getMMIText((ushort)2));
                    else
                    {
                        NativeMethods.memcpy(out f, wert, 4);
                        wTemp = getNachkomma(recNr);
                        NativeMethods.sprintf(szValueText, "%-.*f ", wTemp, (double)f);
                        if (eCtrlUnit == TeCtrlUnit.MPTXT_withUnit)
                            NativeMethods.strcat(ref szValueText, getEinheit(recNr));
                    }
                    return szValueText;
                case 10:
                    {
                        // Bit streams, as in getMPWertTextUndef.
                        wSubIndex = NativeMethods.LOWORD(wert);
                        NativeMethods.memset(szValueText, 0, NativeMethods.SizeOf(szValueText));
                        {
                            int e = getTabEnd(recNr) - getTabStart(recNr) + 1;
                            for (int s = 0; s < e; ++s)
                            {
                                ushort wBit = (ushort)(1 << s);
                                if (Convert.ToBoolean(wSubIndex & wBit))
                                {
                                    if (NativeMethods.strlen(szValueText) == 0)
                                        NativeMethods.strcpy(szValueText, getAuswahlTabText(s + getTabStart(recNr)));
                                    else
                                    {
                                        NativeMethods.strcat(ref szValueText, " -->");
                                        break;
                                    }
                                }
                            }
                        }

                        if (NativeMethods.strlen(szValueText) == 0)
                            NativeMethods.strcpy(szValueText, getTextMPA_60_00());

                        return szValueText;
                    }
                case 11:
                    NativeMethods.memset(szValueText, 0, NativeMethods.SizeOf(szValueText));
                    if (getTextMPValue(recNr, szValueText) < 0)
                        NativeMethods.strcpy(szValueText, getMMIText((ushort)0));
                    return szValueText;

                default:
                    NativeMethods.strcpy(szValueText, getMMIText((ushort)0));
                    return szValueText;
            }
        }

		// Werttext mit Einheit
		internal char[] getMPWertText(int recNr, TParamWert pWert, TLogikTab[] pLogik, int iSprache)
		{
			// Always appends the unit.
			TeCtrlUnit eCtrlUnit = TeCtrlUnit.MPTXT_withUnit;
			return getMPWertText(recNr, pWert, pLogik, iSprache, eCtrlUnit);
		}

		/// <summary>
		/// Setzt einen Eintrag der Logiktabelle eines MP
		/// </summary>
		/// <param name="recNr">Recordnummer des MP</param>
		/// <param name="nr">Stelle in der Logiktabelle</param>
		/// <param name="wKonfig">Wert, der in das nr-te Element der Logiktabelle geschrieben wird</param>
		/// <param name="bOp">Operator zu der Verknüpfung</param>
		internal int setLogikTab(int recNr, int nr, int wKonfig, byte bOp)
		{
			// Stores link nr in a logic MP's member table: wKonfig is a configuration-table index
			// truncated to 16 bits, and bOp is one of the single-bit operators 2 to 128. Returns
			// -1 for a non-logic MP, -3 for nr past the allocated count, -4 when no table exists,
			// and -5 for any other operator. createLogikTab must run first.
			int lIndex = getLogikTabIndex(recNr);
			if (lIndex < 0)
				return -1;

			if (nr >= m_pLogikTab[lIndex].anzItems)
				return -3;

			if ((m_pLogikTab[lIndex].aIndex == null) || (m_pLogikTab[lIndex].aOp == null))
				return -4;

			switch(bOp)
			{
				case 2:
				case 4:
				case 8:
				case 16:
				case 32:
				case 64:
				case 128:
					m_pLogikTab[lIndex].aIndex[nr] = (UInt16)wKonfig;
                    m_pLogikTab[lIndex].aOp[nr] = (byte)bOp;
					break;
				default:
					return -5;
			}

			return 0;
		}

		internal char[] getHersteller()
		{
			// The header getters return the member buffers themselves.
			return m_szHersteller;
		}

		internal char[] getDModVersion()
		{
			return m_szDModVersion;
		}

        internal char[] getDModRev()
		{
			return m_szDModRev;
		}

		internal char[] getCountryCode()
		{
			return m_szCountryCode;
		}

		internal int writeParameter(string szName, char[] szZ1, char[] szZ2, char[] szZ3)
		{
			// Writes a parameter file that readParameter can read back. It contains the three
			// header lines, one type-5 block with every value MP, one type-100 block per logic MP,
			// one type-200 block with the text MPs, and then a checksum. Returns -1 when the file
			// cannot be opened or the checksum cannot be added.
			int lTlgrWert;
			ushort cnt;
			ushort dpTyp;

			ushort wlen, wType, wAnz;

			TDatenart5 TP5 = new TDatenart5();
			TDatenart100Kopf TP100 = new TDatenart100Kopf();
			TDatenart100Verkn TVK = new TDatenart100Verkn();
			TDatenart200 TPText = new TDatenart200();	//Datenart200

			CBinFile cb = new CBinFile();

			cb.setFileName(szName);

			if (cb.openFileWrite() != 0)
				return -1;

			// 1 x Textzeile
			cb.writePascalString(szZ1);
			// 1 x Headerzeile
			cb.writePascalString(szZ2);
			// 1 x Textzeile
			cb.writePascalString(szZ3);

			// The value MPs are counted first, because the block header with the count is written
			// before the records.
			cnt = 0;

			for (int i = 0; i < m_wAnzMPDescr; i++)
			{
				dpTyp = this.getDPTyp(i);
				if ( dpTyp == 1 || (dpTyp == 2) || 
					(dpTyp == 3) || (dpTyp == 6) || 
					(dpTyp == 7) || (dpTyp == 8) || dpTyp == 10)
				{
					++cnt;
				}
			}

			wType = 5; // Datenart 5
			cb.writeBytes(wType, 2);
			cb.writeBytes(Convert.ToInt16(cnt), 2); // no. of MPs of type 5
			wlen = TDatenart5.SizeOf; // length von Type 5
			cb.writeBytes(wlen, 2);

			for (int i = 0; i < m_wAnzMPDescr; i++)
			{
				dpTyp = this.getDPTyp(i);
				if ( dpTyp == 1 || (dpTyp == 2) || 
					(dpTyp == 3) || (dpTyp == 6) || 
					(dpTyp == 7) || (dpTyp == 8) || dpTyp == 10)
				{
					// A value that does not convert is written as its default with undef set, so a
					// reader falls back to the default.
					if (this.internToTeleSend(i, out lTlgrWert) == 0)
					{
						TP5.wert = lTlgrWert;
						TP5.undef = m_pParamWert[i].undef;
					}
					else
					{
						TP5.wert = this.getDefaultValue(i);
						TP5.undef = Convert.ToByte(true);
					}
					TP5.vobX = getVobX(i);
					TP5.vobY = getVobY(i);
					cb.writeBytes(TP5, wlen);
				}
			}

			// Typ 100
			wlen = (ushort)TDatenart100Kopf.SizeOf;
			ushort wlenverkn = (ushort)TDatenart100Verkn.SizeOf;

			for (int i = 0; i < m_wAnzMPDescr; i++)
			{
				dpTyp = this.getDPTyp(i);
				if ( (dpTyp == 5) || (dpTyp == 4) ||
					(dpTyp == 9) )
				{
					this.getLogikTabIndex(i);

					TP100.anz = (byte)this.getAnzLogikVkn(i);

					wType = 100;
					cb.writeBytes(wType, 2);

					wAnz = 1;
					cb.writeBytes(wAnz, 2);

					wAnz = (ushort)(wlen + (TP100.anz * wlenverkn));
					cb.writeBytes(wAnz, 2);

					TP100.vobX = this.getVobX(i);
					TP100.vobY = this.getVobY(i);
					TP100.undef = m_pParamWert[i].undef;
					cb.writeBytes(TP100, wlen);

					for (int j = 0; j < TP100.anz; j++)
					{
						TVK.op = this.getLogikOp(i, j);

						wAnz = this.getLogikVkn(i, j);

						// Links are stored as configuration-table indices and written as those
						// entries' TlgrSend values, the form that TeleSendToKonfigTabIndex maps
						// back on reading.
						TVK.wert = this.getKonfigTabTlgrSend(wAnz);
						cb.writeBytes(TVK, wlenverkn);
					}
				}
			}

			// TEXT-Mps

			wType = 200;
			cb.writeBytes(wType, 0x2);

			// Anzahl
			cb.writeBytes(this.m_wAnzTextMPTab, 0x2);

			wlen = TDatenart200.SizeOf;
			cb.writeBytes(wlen, 0x2);

			for (int i = 0; i < m_wAnzMPDescr; i++)
			{
				if (this.getDPTyp(i) == 11)
				{
					TPText.vobX = this.getVobX(i);
					TPText.vobY = this.getVobY(i);
					TPText.undef = m_pParamWert[i].undef;

					this.getTextMPValue(i, TPText.text);
					cb.writeBytes(TPText, wlen);
				}
			}

			if (cb.addChecksum() != 0)
				return -1;

			return 0;
		}

		private int internToTeleSend(int recNr, out int lTlgrWert)
		{
			ushort wDPTyp;

			// Reverse of TeleSendToIntern, used for writing. No range check is made, so recNr must
			// be valid.
			int lWert = m_pParamWert[recNr].wert;

			wDPTyp = this.getDPTyp(recNr);

			int lInternWert;
			ushort wSubIndex;

			bool bValid = false;
			float fWert;

			switch (wDPTyp)
			{
				case 1:
				case 8:
					// The not-measured value 49153 is sent as 32767.
					if (isAllowedMPNotMeasured(recNr) && NativeMethods.LOWORD(lWert) == 49153)
					{
						lTlgrWert = 32767;
						return 0;
					}
					switch (getMPATyp(recNr))
					{
						case 1:
							lInternWert = (ushort)lWert;
							break;
						case 2:
							lInternWert = (short)lWert;
							break;
						default:
							lInternWert = lWert;
							break;
					}
					// Scales by TlgrMult / 10000, adds TlgrOff and truncates toward zero: value 7
					// with TlgrMult 5000 and TlgrOff 0 gives 3.
					lInternWert = (int)(lInternWert * m_pMPDescrTab[recNr].TlgrMult / 10000d + m_pMPDescrTab[recNr].TlgrOff);

					bValid = true;
					lTlgrWert = lInternWert;
					break;
				case 2:
					// Table indices become the entries' TlgrSend values.
					wSubIndex = (ushort)lWert;
					wSubIndex = getAuswahlTabTlgrSend(wSubIndex);
					bValid = true;
					lTlgrWert = wSubIndex;
					break;
				case 3:
					wSubIndex = (ushort)lWert;
					wSubIndex = getKonfigTabTlgrSend(wSubIndex);
					bValid = true;
					lTlgrWert = wSubIndex;
					break;
				case 6:
					// Event values stay float bits; not measured becomes the bits of float 32767.
					if (isAllowedMPNotMeasured(recNr) && NativeMethods.LOWORD(lWert) == 49153)
					{
						fWert = 32767;
						NativeMethods.memcpy(out lInternWert, fWert, 4);
					}
					else
						lInternWert = lWert;
					bValid = true;
					lTlgrWert = lInternWert;
					break;
				case 7:
					// Table event values send the entry's TlgrSend as float bits.
					wSubIndex = NativeMethods.LOWORD(lWert);
					wSubIndex = getAuswahlTabTlgrSend(wSubIndex);
					fWert = wSubIndex;
					NativeMethods.memcpy(out lInternWert, fWert, 4);
					bValid = true;
					lTlgrWert = lInternWert;
					break;	
				case 4:
				case 5:
				case 9:
					bValid = false;
					lTlgrWert = 0;
					break;
                case 10:
                    lTlgrWert = lWert;
					bValid = true;
					break;
				default:
					bValid = false;
					lTlgrWert = 0;
					break;
			}

			if (bValid == true)
				return 0;

			lTlgrWert = Convert.ToInt32(0xFFFFFFFF);
			return -1;
		}

		private ushort getMPMainMenuId(int iMPRecNr)
		{
			if ((iMPRecNr < 0) || (iMPRecNr >= m_wAnzMPDescr))
				return 0;

			// Rounds the menu id down to whole hundreds: 230 gives 200.
			return (ushort)((ushort)(getMPMenuId(iMPRecNr) / 100) * 100);
		}

		// Returns 100/200/300 if the menu of an MP is found, or 0 if the
		// MP is a calculated/invisible point or no menu has been assigned
		private ushort getMPMenuId(int iMPRecNr)
		{
			// Finds the first menu entry whose firstMP..lastMP range contains the record. That
			// entry's menuId is used when non-zero; otherwise chapters '01', '02' and '03' give
			// 100, 200 and 300, and anything else gives 0.
			if ((iMPRecNr < 0) || (iMPRecNr >= m_wAnzMPDescr))
				return 0;

			ushort me, j = 0xFFFF;

			char[] z = new char[3];

			for (me = 0; me < m_wAnzMenuTab; me++)
			{
				if (iMPRecNr >= m_pMenuTab[(int)me].firstMP && iMPRecNr <= m_pMenuTab[(int)me].lastMP)
				{
					j = me;
					break;
				}
			}
			if (j == 0xFFFF)
				return 0;

			if (m_pMenuTab[(int)j].menuId != 0)
			{
				return m_pMenuTab[(int)j].menuId;
			}

			z[0] = m_pMenuTab[(int)j].kapNr[0];
			z[1] = m_pMenuTab[(int)j].kapNr[1];
			z[2] = '\0';

			if (strcmp(z, "01") == 0)
				return 100;
			else if (strcmp(z, "02") == 0)
				return 200;
			else if (strcmp(z, "03") == 0)
				return 300;

			return 0;
		}

		/// <summary>
		/// Setzt die Sprache der Texte (deutsch oder englisch)
		/// </summary>
		internal void setLanguage(int iSprache)
		{
			// Any value other than DMTEXT_DEUTSCH selects English.
			if (iSprache == Parameters.DMTEXT_DEUTSCH)
				m_iSprache = Parameters.DMTEXT_DEUTSCH;
			else
				m_iSprache = Parameters.DMTEXT_ENGLISCH;
		}

		public int TeleRecvToTextTabIndex(int recNr, ushort wert)
		{
			// Like TeleSendToTextTabIndex, but matches the receive telegram value TlgrRecv.
			for (int i = getTabStart(recNr); i <= getTabEnd(recNr); i++)
			{
				if (getAuswahlTabTlgrRecv(i) == wert)
					return i;
			}

			return -1;
		}

		private ushort getAuswahlTabTlgrRecv(int index)
		{
			// An index outside the table gives 0xffff.
			if ((index < 0) || (index >= m_wAnzAuswahlTab))
				return 0xffff;

			return m_pAuswahlTab[index].TlgrRecv;
		}

        /*******************************************************************************

            isValueOverflowed :	Liefert TRUE, wenn es sich um einen Analogwert mit dem Überlauf-
                                wert 0xC002 handelt. Sonst FALSE.

            Rückgabewert: TrueFalse, bool, ...

            Parameter:
                recNr	 Recordnummer des MP
                pWert	 Übergebener Wert

        *******************************************************************************/
        internal bool isValueOverflowed(uint recNr, TParamWert pWert)
		{
            return isValueOverflowed((int)recNr, pWert);
        }

        internal bool isValueOverflowed(int recNr, TParamWert pWert)
        {
            // True only for analog types 1 and 8 whose low 16 bits are 49154 (0xC002) and whose
            // descriptor allows overflow. pWert, when given, replaces the stored value.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return false;

            ushort wDPTyp = getDPTyp(recNr);
            if ((wDPTyp == 1) || (wDPTyp == 8))
            {
                int wert;

                if (pWert != null)
                    wert = pWert.wert;
                else
                    wert = m_pParamWert[recNr].wert;

                return (NativeMethods.LOWORD(wert) == 49154) && isAllowedMPOverflow(recNr);
            }

            return false;
        }
		
        /*******************************************************************************

            isValueNotMeasured :	Liefert TRUE, wenn es sich um einen Analogwert/EMW mit dem
                                    "nicht gemessen"-Wert 0xC001 handelt. Sonst FALSE.

            Rückgabewert: TrueFalse, bool, ...

            Parameter:
                recNr	 Recordnummer des MP
                pWert	 Übergebener Wert

        *******************************************************************************/
        internal bool isValueNotMeasured(uint recNr, TParamWert pWert)
        {
            return isValueNotMeasured((int)recNr, pWert);
        }

        internal bool isValueNotMeasured(int recNr, TParamWert pWert)
        {
            // True for types 1, 6 and 8 whose low 16 bits are 49153 (0xC001), if the descriptor
            // allows that marker. pWert, when given, replaces the stored value.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return false;

            ushort wDPTyp = getDPTyp(recNr);
			if ((wDPTyp == 1) || (wDPTyp == 6) || (wDPTyp == 8))
            {
                int wert;
                if (pWert != null)
                    wert = pWert.wert;
                else
                    wert = m_pParamWert[recNr].wert;

                if (NativeMethods.LOWORD(wert) == 49153)
                    return isAllowedMPNotMeasured(recNr);
                else
                    return false;
            }

            return false;
		}

		/*******************************************************************************

			setDefaultValueExt : Setzt den Grundwert im übergebenen MP-Beschreibungspuffer
								 auf den aktuellen Wert des MP

			Rückgabewert: DLL-Fehlercode

			Parameter:
						iRecNr			Record-Nr. des MP
						bReadBuf		Puffer
						iBufSize		BufferSize

		*******************************************************************************/
        internal int setDefaultValueExt(int iRecNr, byte[] bReadBuf, int iBufSize)
        {

            // Rewrites the GrundWert field in a descriptor record buffer with the MP's current
            // value. The record is parsed, the field is replaced by the low 16 bits of the value,
            // and the record is serialised back into bReadBuf. Service-info and read-only MPs
            // leave the buffer as it is. Both steps use the paired descriptor memmove overloads,
            // so their field orders must agree.
            int retValue = 0;

            if (iBufSize > 1024)
                return -1;

            // pRecNr valid ?
            if (iRecNr > this.getAnzMP() || iRecNr < 0)
                return -1;

            {
                // Working copy of up to 1024 bytes. Fields beyond the bytes taken from bReadBuf
                // read as zero, because the array starts zeroed.
                byte[] szTempBuf = new byte[1024];

                this.memmove(szTempBuf, bReadBuf, bReadBuf.Length);
                TMPDescrTab nTab;
                int iNrOfBytesToCopy = Math.Min(TMPDescrTab.SizeOf, szTempBuf.Length);
                memmove(out nTab, szTempBuf, (ushort)iNrOfBytesToCopy);

                if (isMPServiceInfo(iRecNr))
                    return retValue;

                if (isMPReadOnly(iRecNr))
                    return retValue;

                nTab.GrundWert = (ushort)getValue(iRecNr);

                byte[] szTempBufT = new byte[TMPDescrTab.SizeOf];
                this.memmove(szTempBufT, nTab, TMPDescrTab.SizeOf);
                this.memmove(bReadBuf, szTempBufT, bReadBuf.Length);
            }

            return retValue;
        }

        /*******************************************************************************

            getParameterSubsetIndex : Liefert den Parametersatz-Index

            Rückgabewert: Index, oder 0xFFFF bei Fehler

            Parameter:
                recNr		Recordnummer des MP

        *******************************************************************************/
        public UInt16 getParameterSubsetIndex(int recNr)
        {
            // An invalid record gives 0xffff.
            if ((recNr < 0) || (recNr >= m_wAnzMPDescr))
                return 0xffff;

            return m_pMPDescrTab[recNr].ParSatzIndex;
        }

        public void copyLogicSettingValues(int sourceRecNr, int targetRecNr)
        {
            // Replaces the target MP's links in the member tables with a copy of the source MP's
            // configuration indices and operators. The target's link count follows the source's
            // count.
            int sIndex = this.getLogikTabIndex(sourceRecNr);
            int sAnz = this.getAnzLogikVkn(sourceRecNr);

            this.deleteLogikTab(targetRecNr, m_pLogikTab);
            this.createLogikTab(targetRecNr, (ushort)sAnz);
            for (int i = 0; i < sAnz; i++)
                this.setLogikTab(targetRecNr, i, m_pLogikTab[sIndex].aIndex[i], m_pLogikTab[sIndex].aOp[i]);
        }

        // Ländercodes, Index = Language-Code
        private static int[] CountryCodesArray = { 49, 44, 33, 34, 48, 7, 86, 351, 31, 39, 40, 45, 46, 47, 90, 36, 358, 359, 385, 380, 386, 420, 32, 30, 0};

        /// <summary>
        /// Passed to getMPWertText: MPTXT_withUnit appends the unit and MPTXT_withoutUnit leaves it
        /// off.
        /// </summary>
        internal enum TeCtrlUnit : int
        {
            MPTXT_withUnit = 0,
            MPTXT_withoutUnit = 1,
        }
    }
	#endregion
}
