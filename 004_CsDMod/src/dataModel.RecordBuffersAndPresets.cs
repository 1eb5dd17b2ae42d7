/*
 * Converts fixed-layout binary records to and from the managed record classes of dataModel, and
 * holds the preset tables and working fields of the model. For reading, a caller sizes a byte
 * array with the matching getSizeOf method and passes it to an assign method. That method pins the
 * array, marshals a CDModFileStructures struct out of it and copies the fields into a new managed
 * record. The write methods run the other way: they fill the struct, marshal it into unmanaged
 * scratch memory and copy those bytes into the caller's array after a length check. The
 * constructor runs after all field initializers and resets the counters, tables and indices before
 * calling assignCountryCodes.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Collections.ObjectModel;

namespace CsDMod
{
	/// <summary>
	/// Summary description for CdataModel.
	/// 
    /// Beinhaltet alle Daten, welche die Beziehungen der MPs 
    /// untereinander beschreiben.
	/// </summary>
    public partial class dataModel : dataModelInterface
    {
        /// <summary>
        /// Filter switch that starts enabled for every new dataModel instance.
        /// </summary>
        private bool m_bApplyFilter = true;

        /// <summary>
        /// Fixed list of 22 values kept in a List, so Contains scans it from the front. It is not
        /// sorted (49 and 105 come after 171), so a new value can be appended anywhere without
        /// changing any lookup result.
        /// </summary>
        private List<int> PrivMonitoringDUs = new List<int> { 13, 17, 40, 55, 57, 58, 63, 65, 66, 67, 68, 70, 71, 72, 73, 77, 78, 79, 169, 171, 49, 105 };
        /// <summary>
        /// 18 values, all of which fit in one byte: the pairs n and n+1 for n = 128, 144, 160 and
        /// so on up to 240, followed by 254 and 255.
        /// </summary>
        private List<int> CompatibleFUN = new List<int> { 128, 129, 144, 145, 160, 161, 176, 177, 192, 193, 208, 209, 224, 225, 240, 241, 254, 255 };
        /// <summary>
        /// 17 values between 1 and 31 with gaps: 7, 12 to 22, 24 and 25 are absent, so a membership
        /// test on any of those returns false.
        /// </summary>
        private List<int> CompatibleTIMonitoringDir = new List<int> { 1, 2, 3, 4, 5, 6, 8, 9, 10, 11, 23, 26, 27, 28, 29, 30, 31 };

        /// <summary>
        /// -1 marks that no menu item is current yet. A valid list index is never negative, so a
        /// test of &lt; 0 tells the unset state apart from a real position.
        /// </summary>
        private int m_IdxMenuItem = -1;   // index of current menu item during Generation of Menu Tree

        /// <summary>
        /// A SortedSet of 8 values holds no duplicates and enumerates in ascending order, from 35
        /// to 80. Contains runs in logarithmic time.
        /// </summary>
        private SortedSet<int> ResetExtensionNrs = new SortedSet<int> { 35, 37, 40, 49, 59, 69, 79, 80 };
        /// <summary>
        /// One instance per dataModel, built once with the arguments 21 and 10 when the field
        /// initializers run.
        /// </summary>
        private TMP MPLedReset = new TMP(21, 10);

        ///<summary>
        /// Class constructor. Initializes all class members.
        /// </summary>
        public dataModel()      // Defaultkonstruktor
        {
            // C# runs every field initializer before this body, so the preset dictionaries, lists
            // and arrays already exist here. The eleven counters below all start at zero, matching
            // the null table references set next, so that no count refers to a table that has not
            // been built.
            m_iAnzMPDescr = 0;              // Anzahl der MP-Beschreibungen
            m_iAnzAuswahlTab = 0;           // Anzahl der Auswahltabelleneinträge
            m_iAnzKonfigTab = 0;            // Anzahl der Konfigurationstabelleneinträge
            m_iAnzMenuTab = 0;              // Anzahl der Einträge im Menubaum
            m_iAnzQuitTab = 0;              // Anzahl der rücksetzbaren Störfallmeldstellen
            m_iAnzBitListTab = 0;           // Anzahl der Listeneinträge zu den binären Parametern
            m_iAnzMWListTab = 0;            // Anzahl der Listeneinträge zu den Messwerten
            m_iAnzMMITextTab = 0;           // Anzahl der mehrsprachigen Texteinträge
            m_iAnzMPLogikTab = 0;           // Anzahl der Komplexeinträge
            m_iAnzMPControl = 0;            // Anzahl der Controlmonitorpunkte
            m_iAnzTextMPTab = 0;            // Anzahl der MP-Texteinträge

            // Both tables stay null on a new instance, so code that reads them before they are
            // built has to check for null.
            m_MPDescrTab = null;     // MP-Beschreibungstabelle mit MP-Daten zur Identifikation des MP
            m_AuswahlTab = null;     // Die MP-Auswahlliste, welche Texte und interne MPAdressen enthält

            // The language number defaults to 1 rather than 0, while the product range defaults to
            // 0.
            m_iSprache = 1;            // Genutzte Sprache
            m_iProductRange = 0;

            // The three object indices use -1 to mean not located. Any real index is 0 or greater,
            // so a search can store its hit here and callers can test for < 0.
            m_iIndexMPAChangeEnable = -1;         // Index von MP40.00 CS-Objekts Ubersetzen enable
            m_iIndexMPA_60_00 = -1;               // Index von MP60.00 CS-Objekts enable
            m_iIndexMPA_61_00 = -1;               // Index von MP61.00 Objekte ubersetzen

            //------ DMod 5.xx -----
            m_bHideServiceMP = true;
            //----------------------

            assignCountryCodes();
        }

        /// <summary>
        /// Passes m_strCountryCode straight through, with no validation or null check on set.
        /// </summary>
        public string CountryCodeDMod
        {
            get { return m_strCountryCode; }
            set { m_strCountryCode = value; }
        }

        /// <summary>
        /// Index companion to CountryCodeDMod. The two are assigned independently, so nothing here
        /// keeps them consistent with each other.
        /// </summary>
        public int CountryCodeDModIndex
        {
            get { return m_iCountryCodeIndex; }
            set { m_iCountryCodeIndex = value; }
        }

        /// <summary>
        /// Passes m_strProturaFontName straight through; any string, including null, is stored as
        /// given.
        /// </summary>
        public string ProturaFontName
        {
            get { return m_strProturaFontName; }
            set { m_strProturaFontName = value; }
        }

        /// <summary>
        /// Despite its m_ prefix this is a public property, backed by m_strTextVersDMod.
        /// </summary>
        public string m_TextVersDMod
        {
            get { return m_strTextVersDMod; }
            set { m_strTextVersDMod = value; }
        }

        //---------------------------------------------------------------------------
        //    Display specification
        //---------------------------------------------------------------------------
        public void setDModSpec(string strDModSpec)
        {
            // Public way to set the same field that the private m_DModSpec property wraps. The
            // string is stored unchanged, with no check.
            m_strDModSpec = strDModSpec;
        }

        /// <summary>
        /// Private accessor pair over m_strDModSpec; reading it returns whatever setDModSpec or
        /// this setter last stored, or the initial empty string.
        /// </summary>
        private string m_DModSpec
        {
            get { return m_strDModSpec; }
            set { m_strDModSpec = value; }
        }

        /// <summary>
        /// Private accessor pair over m_strDModFName, which starts empty just like m_strDModSpec.
        /// </summary>
        private string m_DModFName
        {
            get { return m_strDModFName; }
            set { m_strDModFName = value; }
        }

        #region _____Buffer_converting_functions_____
        //-----------------------------------------------------------------------------
        //  ======== Buffer converting functions ========
        //-----------------------------------------------------------------------------

        /// <summary>
        /// Returns the buffer size needed for a MPDescr.
        /// This is the maximum size of all MPDescr datatypes.
        /// </summary>
        /// <returns></returns>
        public int getSizeOfMPDescr()
        {
            // Marshal.SizeOf gives the unmanaged size of the struct, including any padding from
            // its declared layout. That is the byte count a caller must allocate before calling
            // the matching assign or write method.
            return Marshal.SizeOf(typeof(CDModFileStructures.TMPDescr));
        }


        /// <summary>
        /// Returns the raw 16 bits as a signed value, so it is not the inverse of convertTo2ByteInt
        /// for inputs from 0x8000 upward. For example, the -1 it returns for 0xFFFF makes
        /// convertTo2ByteInt throw.
        /// </summary>
        private int convertFromRaw(UInt16 uiValue)
        {
            // Formatting in base 16 and parsing back as Int16 reinterprets the bits as signed.
            // 0x1234 becomes "1234" and then 4660, while 0xFFFF becomes "ffff" and then -1, so
            // every raw value from 32768 to 65535 comes back negative.
            String strValue = Convert.ToString(uiValue, 16);
            return Convert.ToInt16(strValue, 16);
        }

        /// <summary>
        /// Converts an int to a ushort buffer
        /// </summary>
        /// <param name="iValue">the passed value</param>
        /// <returns></returns>
        private UInt16 convertTo2ByteInt(int iValue)
        {
            // The hex round trip accepts only 0 to 65535 and never wraps. 255 becomes "ff" and
            // then 255. 65536 becomes "10000", and -1 becomes "ffffffff"; both throw
            // OverflowException.
            String strValue = Convert.ToString(iValue, 16);
            return Convert.ToUInt16(strValue, 16);
        }

        #endregion

        #region _____TextSelectionTable_____
        //-----------------------------------------------------------------------------
        //  ======== TextSelectionTable ========
        //-----------------------------------------------------------------------------


        /// <summary>
        /// Returns the buffer size needed for a recOfTextSelTab.
        /// This is the maximum size of all recOfTextSelTab datatypes.
        /// </summary>
        /// <returns></returns>
        public int getSizeOfRecOfTextSelTab()
        {
            // Unmanaged size of one text selection record, including layout padding.
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecordOfTextSelectionTable));
        }


        /// <summary>
        /// Returns the buffer size needed for a RecConfigMP.
        /// </summary>
        /// <returns></returns>
        public int getSizeOfRecConfigMP()
        {
            // Unmanaged size of one configuration record. assignRecOfConfigMPTab reads this many
            // bytes and writeConfigMPTab2byteBuf writes this many, so a buffer of this size serves
            // both directions.
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecordConfigMP));
        }


        /// <summary>
        /// Assigns a byte buffer to a CRecConfigMP structure
        /// </summary>
        /// <param name="pByteBuf">in: The byte buffer including a RecConfigMP datatype.</param>
        /// <param name="RecConfigMP">out: The CRecConfigMP structure representing the byte buffer</param>
        public void assignRecOfConfigMPTab(byte[] pByteBuf, out dataModel.CRecConfigMP RecConfigMP)
        {
            CDModFileStructures.TRecordConfigMP bufRec = new CDModFileStructures.TRecordConfigMP();

            // Pinning keeps the garbage collector from moving the array while its address is
            // passed to PtrToStructure. The handle has to be freed afterwards, otherwise the array
            // stays pinned for the life of the handle.
            GCHandle handleRcCfgMPTab = GCHandle.Alloc(pByteBuf, GCHandleType.Pinned);
            // PtrToStructure reads getSizeOfRecConfigMP() bytes from the start of the array and
            // returns a boxed copy, so the array must be at least that long. Because the result is
            // a copy, freeing the handle on the next line and later changes to pByteBuf do not
            // affect it.
            Object thebufCfgMPTab = Marshal.PtrToStructure(handleRcCfgMPTab.AddrOfPinnedObject(), typeof(CDModFileStructures.TRecordConfigMP));
            handleRcCfgMPTab.Free();

            // Unboxes the copy; the struct created above is replaced by it.
            bufRec = (CDModFileStructures.TRecordConfigMP)thebufCfgMPTab;

            // A new CRecConfigMP is created on each call, so the out parameter never shares an
            // object with an earlier record.
            RecConfigMP = new CRecConfigMP();

            // Exactly three fields map one to one: the send bitfield, the receive bitfield and the
            // description index. Each is an unsigned 16-bit value, so none of them can be
            // negative.
            RecConfigMP.TlgrSend = bufRec.TlgrSend;        // Bitfield Telegramms senden
            RecConfigMP.TlgrRecv = bufRec.TlgrRecv;        // Bitfield Telegramms empfangen
            RecConfigMP.Index = bufRec.Index;            // Index des MPs (MP-BeschreibungsIndex)
        }

        /// <summary>
        /// Writes a CRecConfigMP structure to a byte buffer
        /// </summary>
        /// <param name="RecConfigMP">in: Is used to create the byte buffer.</param>
        /// <param name="pByteBuf">out: Byte buffer created of the passed structure</param>
        public void writeConfigMPTab2byteBuf(dataModel.CRecConfigMP RecConfigMP, ref byte[] pByteBuf)
        {
            CDModFileStructures.TRecordConfigMP cfgMPTab = new CDModFileStructures.TRecordConfigMP();

            // In an unchecked context these casts keep only the low 16 bits. For example, an Index
            // of 65537 is written as 1, so a value survives a round trip through
            // assignRecOfConfigMPTab only if it lies between 0 and 65535.
            cfgMPTab.TlgrSend = (UInt16)RecConfigMP.TlgrSend;
            cfgMPTab.TlgrRecv = (UInt16)RecConfigMP.TlgrRecv;
            cfgMPTab.Index = (UInt16)RecConfigMP.Index;

            // iSize equals what getSizeOfRecConfigMP returns for the same struct type, and it sets
            // both the scratch allocation and the minimum length of the caller's buffer.
            int iSize = Marshal.SizeOf(cfgMPTab);
            // Marshal.Copy needs a pointer as its source, so the struct is first laid out in
            // unmanaged memory from AllocHGlobal, which FreeHGlobal releases after the copy.
            IntPtr pCfgMPTab = Marshal.AllocHGlobal(iSize);

            Marshal.StructureToPtr(cfgMPTab, pCfgMPTab, true);
            // A buffer shorter than the record raises DModGenerationException, whose message is
            // the resource text followed by the table name. A longer buffer is accepted.
            if (pByteBuf.Length < iSize)
            {
                throw new DModGenerationException(P30DME_Resources.EXC_INCORRECTBUFFERSIZE + ": ConfigurationMP");
            }

            // Only bytes 0 to iSize-1 of pByteBuf are overwritten and the rest keep their old
            // contents. The array reference itself is never replaced, even though the parameter is
            // passed by ref.
            Marshal.Copy(pCfgMPTab, pByteBuf, 0, iSize);
            Marshal.FreeHGlobal(pCfgMPTab);
        }
        #endregion


        #region _____MenuTreeTable_____
        //-----------------------------------------------------------------------------
        //  ======== MenuTreeTable ========
        //-----------------------------------------------------------------------------


        /// <summary>
        /// Returns the buffer size needed for a recMenuTree.
        /// This is the maximum size of all recMenuTree datatypes.
        /// </summary>
        /// <returns></returns>
        public int getSizeOfRecMenuTree()
        {
            // Unmanaged size of one menu-tree record, including layout padding.
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecordMenuTree));
        }

        #endregion


        #region _____MPIndex_____
        //-----------------------------------------------------------------------------
        //  ======== MPIndex ========
        //-----------------------------------------------------------------------------


        /// <summary>
        /// Returns the buffer size needed for a parRecOfMPIndex.
        /// This is the maximum size of all parRecOfMPIndex datatypes.
        /// </summary>
        /// <returns></returns>
        public int getSizeOfRecMPIndex()
        {
            // Unmanaged size of one MP index record; assignRecOfMPIndex reads and
            // writeMPIndex2byteBuf writes this many bytes.
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecMPIndex));
        }


        /// <summary>
        /// Assigns a byte buffer to recRecOfMPIndex structure
        /// </summary>
        /// <param name="pByteBuf">in: The byte buffer including a recOfMPIndex datatype.</param>
        /// <param name="RecMPIndex">out: The recOfMPIndex structure representing the byte buffer</param>
        public void assignRecOfMPIndex(byte[] pByteBuf, out dataModel.CRecMPIndex RecMPIndex)
        {
            CDModFileStructures.TRecMPIndex bufRec = new CDModFileStructures.TRecMPIndex();

            int iSize = pByteBuf.Length;

            // Uses the same pin, marshal and free sequence as assignRecOfConfigMPTab. The array
            // must hold at least getSizeOfRecMPIndex() bytes, and the struct is copied out before
            // the handle is released.
            GCHandle hRec = GCHandle.Alloc(pByteBuf, GCHandleType.Pinned);
            Object oRec = Marshal.PtrToStructure(hRec.AddrOfPinnedObject(), typeof(CDModFileStructures.TRecMPIndex));
            hRec.Free();

            bufRec = (CDModFileStructures.TRecMPIndex)oRec;
            RecMPIndex = new dataModel.CRecMPIndex();

            // wAdr becomes the MP address and wIndex the description index. Both are unsigned
            // 16-bit values widened to int, so their range here is 0 to 65535.
            RecMPIndex.iMPAddr = bufRec.wAdr;
            RecMPIndex.iMPIdx = bufRec.wIndex;
        }


        /// <summary>
        /// Writes a recRecOfMPIndex structure to a byte buffer
        /// </summary>
        /// <param name="RecMPIndex">in: Is used to create the byte buffer.</param>
        /// <param name="pByteBuf">out: Byte buffer created of the passed structure</param>
        public void writeMPIndex2byteBuf(CRecMPIndex RecMPIndex, ref byte[] pByteBuf)
        {
            CDModFileStructures.TRecMPIndex mpIndexRec = new CDModFileStructures.TRecMPIndex();

            // These casts truncate: an address of 70000 is written as 4464 (70000 minus 65536), so
            // only 0 to 65535 come back unchanged through assignRecOfMPIndex.
            mpIndexRec.wAdr = (UInt16)RecMPIndex.iMPAddr;
            mpIndexRec.wIndex = (UInt16)RecMPIndex.iMPIdx;

            int iSize = Marshal.SizeOf(mpIndexRec);
            IntPtr pRecOfMPIndex = Marshal.AllocHGlobal(iSize);

            Marshal.StructureToPtr(mpIndexRec, pRecOfMPIndex, true);
            // The size check works as in writeConfigMPTab2byteBuf: a short buffer throws
            // DModGenerationException, otherwise only the first iSize bytes receive the record.
            if (pByteBuf.Length < iSize)
            {
                throw new DModGenerationException(P30DME_Resources.EXC_INCORRECTBUFFERSIZE + ": TextSelectionTable");
            }

            Marshal.Copy(pRecOfMPIndex, pByteBuf, 0, iSize);
            Marshal.FreeHGlobal(pRecOfMPIndex);
        }
        #endregion


        #region _____RecLANNERELGa_____
        //-----------------------------------------------------------------------------
        //  ======== RecLANNERELGa ========
        //-----------------------------------------------------------------------------


        /// <summary>
        /// Returns the buffer size needed for a RecLANNERELGa.
        /// </summary>
        /// <returns></returns>
        public int getSizeOfRecLANNERELGa ()

        {
            // Unmanaged size of one single-index record of this type, which is the minimum buffer
            // length for both the assign and the write method below.
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecLANNERELGa));
        }


        /// <summary>
        /// Assigns a byte buffer to a CRecLANNERELGa structure
        /// </summary>
        /// <param name="pByteBuf">in: The byte buffer including a RecLANNERELGa datatype.</param>
        /// <param name="RecLANNERELGa">out: The CRecLANNERELGa structure representing the byte buffer</param>
        public void assignRecOfLANNERELGa(byte[] pByteBuf, out CRecLANNERELGa RecLANNERELGa)
        {
            CDModFileStructures.TRecLANNERELGa bufRec = new CDModFileStructures.TRecLANNERELGa();

            // iSize is not compared with the record size; the buffer must be at least
            // getSizeOfRecLANNERELGa() bytes long.
            int iSize = pByteBuf.Length;

            // Pins the array just long enough to copy one struct out of it; only wIndex carries
            // over into the new CRecLANNERELGa.
            GCHandle hRec = GCHandle.Alloc(pByteBuf, GCHandleType.Pinned);
            Object oRec = Marshal.PtrToStructure(hRec.AddrOfPinnedObject(), typeof(CDModFileStructures.TRecLANNERELGa));
            hRec.Free();

            bufRec = (CDModFileStructures.TRecLANNERELGa)oRec;
            RecLANNERELGa = new CRecLANNERELGa();
            RecLANNERELGa.iMPIdx = bufRec.wIndex;
        }


        /// <summary>
        /// Writes a CRecLANNERELGa structure to a byte buffer
        /// </summary>
        /// <param name="RecLANNERELGa">in: Is used to create the byte buffer.</param>
        /// <param name="pByteBuf">out: Byte buffer created of the passed structure</param>
        public void writeRecLANNERELGa2byteBuf(CRecLANNERELGa RecLANNERELGa, ref byte[] pByteBuf)
        {
            CDModFileStructures.TRecLANNERELGa mpRecLANNERELGa = new CDModFileStructures.TRecLANNERELGa();

            // This record has a single field. The index is truncated to 16 bits, so 65536 would be
            // written as 0 and 65537 as 1.
            mpRecLANNERELGa.wIndex = (UInt16)RecLANNERELGa.iMPIdx;

            int iSize = Marshal.SizeOf(mpRecLANNERELGa);
            IntPtr pRecLANNERELGa = Marshal.AllocHGlobal(iSize);

            Marshal.StructureToPtr(mpRecLANNERELGa, pRecLANNERELGa, true);
            // A short buffer throws DModGenerationException. Otherwise the first iSize bytes
            // receive the record and the rest of pByteBuf is left as it was.
            if (pByteBuf.Length < iSize)
            {
                throw new DModGenerationException(P30DME_Resources.EXC_INCORRECTBUFFERSIZE + ": TextSelectionTable");
            }

            Marshal.Copy(pRecLANNERELGa, pByteBuf, 0, iSize);
            Marshal.FreeHGlobal(pRecLANNERELGa);
        }
        #endregion

        #region _____RecVDEWGa_____
        //-----------------------------------------------------------------------------
        //  ======== RecVDEWGa ========
        //-----------------------------------------------------------------------------


        /// <summary>
        /// Returns the buffer size needed for a RecVDEWGa.
        /// </summary>
        /// <returns></returns>
        public int getSizeOfRecVDEWGa()
        {
            // Unmanaged size of one record of this type, which is the minimum buffer length for
            // assignRecOfVDEWGa and writeRecVDEWGa2byteBuf.
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecVDEWGa));
        }


        /// <summary>
        /// Assigns a byte buffer to a CRecVDEWGa structure
        /// </summary>
        /// <param name="pByteBuf">in: The byte buffer including a RecVDEWGa datatype.</param>
        /// <param name="RecVDEWGa">out: The CRecVDEWGa structure representing the byte buffer</param>
        public void assignRecOfVDEWGa(byte[] pByteBuf, out CRecVDEWGa RecVDEWGa)
        {
            CDModFileStructures.TRecVDEWGa bufRec = new CDModFileStructures.TRecVDEWGa();

            int iSize = pByteBuf.Length;

            // The array must hold at least getSizeOfRecVDEWGa() bytes. The struct is copied out
            // while pinned, and the pin is released immediately afterwards.
            GCHandle hRec = GCHandle.Alloc(pByteBuf, GCHandleType.Pinned);
            Object oRec = Marshal.PtrToStructure(hRec.AddrOfPinnedObject(), typeof(CDModFileStructures.TRecVDEWGa));
            hRec.Free();

            bufRec = (CDModFileStructures.TRecVDEWGa)oRec;
            RecVDEWGa = new CRecVDEWGa();
            // Only the 16-bit index is carried over, widened to int, so it lies between 0 and
            // 65535.
            RecVDEWGa.iMPIdx = bufRec.wIndex;
        }


        /// <summary>
        /// Writes a CRecVDEWGa structure to a byte buffer
        /// </summary>
        /// <param name="RecVDEWGa">in: Is used to create the byte buffer.</param>
        /// <param name="pByteBuf">out: Byte buffer created of the passed structure</param>
        public void writeRecVDEWGa2byteBuf(CRecVDEWGa RecVDEWGa, ref byte[] pByteBuf)
        {
            CDModFileStructures.TRecVDEWGa mpRecVDEWGa = new CDModFileStructures.TRecVDEWGa();

            // Same truncation rule as the other write methods: only the low 16 bits of iMPIdx
            // reach the buffer.
            mpRecVDEWGa.wIndex = (UInt16)RecVDEWGa.iMPIdx;

            int iSize = Marshal.SizeOf(mpRecVDEWGa);
            IntPtr pRecVDEWGa = Marshal.AllocHGlobal(iSize);

            Marshal.StructureToPtr(mpRecVDEWGa, pRecVDEWGa, true);
            // The length check, the copy into the first iSize bytes and the release of the scratch
            // memory follow the same order as the other write methods.
            if (pByteBuf.Length < iSize)
            {
                throw new DModGenerationException(P30DME_Resources.EXC_INCORRECTBUFFERSIZE + ": TextSelectionTable");
            }

            Marshal.Copy(pRecVDEWGa, pByteBuf, 0, iSize);
            Marshal.FreeHGlobal(pRecVDEWGa);
        }
        #endregion


        #region _____AckMPTab_____
        /// <summary>
        /// Returns the buffer size needed for RecAckTab.
        /// This is the maximum size of all RecAckTab datatypes.
        /// </summary>
        /// <returns></returns>
        public int getSizeOfRecAckMP()
        {
            // Unmanaged size of one acknowledge-table record, including layout padding.
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecAckTab));
        }
        #endregion

        /// <summary>
        /// One header object per dataModel instance, created before the constructor body runs.
        /// </summary>
        TFileHeader FileHeader = new TFileHeader();

        /// <summary>
        /// Holds 256 flags, at indices 0 to 255, all cleared at the start. Indexing outside that
        /// range throws ArgumentOutOfRangeException.
        /// </summary>
        private BitArray barInf = new BitArray(256, false);
        /// <summary>
        /// Starts empty, and each element added is a separate BitArray with its own length.
        /// </summary>
        private List<BitArray> FunInfUsed = new List<BitArray>();
        /// <summary>
        /// Lookups rely on the equality of TFunInfKey. Add with a key that is already present
        /// throws ArgumentException, while assigning through the indexer replaces the stored value.
        /// </summary>
        private Dictionary<TFunInfKey, TMPA> FunInfTable = new Dictionary<TFunInfKey, TMPA>();

        /// <summary>
        /// SortedDictionary with the default string comparer, so groups are enumerated in
        /// culture-sensitive key order. The field is public and writable, so any caller can add,
        /// remove or replace entries.
        /// </summary>
        public IDictionary<string, CFctGrp> m_dctFctGroups = new SortedDictionary<string, CFctGrp>();

        private string m_strDModSpec = "";      // Path and filename without sutffix .ini .d06 .hex or .bin
        private string m_strDModFName = "";     // Path and filename without sutffix .ini .d06 .hex or .bin
        /// <summary>
        /// DMODFileName from header, should be equal to m_strDModFName in case of VAL arrow generation
        /// </summary>
        private string m_strDModFNameAccordingHeader = "";

        /// <summary>
        /// Generation and file dates are kept as plain text and start empty, so nothing in these
        /// fields parses or validates a date or time format.
        /// </summary>
        private string m_szDModGenerationTime = "";     // time of Dmod Generation
        private string m_szDModGenerationDate = "";     // date of Dmod Generation
        private string m_szDModFileDate = "";           // date of Dmod File

        /// <summary>
        /// Each of these four fields is a two-byte array. The fields are not readonly, so both the
        /// reference and the bytes can be changed on an instance.
        /// </summary>
        private Byte[] XY_FREIGABE = new Byte[] { 3, 10 };
        private Byte[] XY_OHNEFKT1 = new Byte[] { 60, 0 };
        private Byte[] XY_OHNEFKT2 = new Byte[] { 61, 0 };
        private Byte[] XY_TEXTVERSDM = new Byte[] { 2, 121 };

        /// <summary>
        /// Only the reference is readonly; entries can still be added or removed. The table holds
        /// 30 entries: numbers 40 to 55 as message types and 60 to 69 as control types, and every
        /// control entry is COMPATIBLE. 40, 41, 42 and 43 appear with two letters each, so a lookup
        /// needs both the number and the letter. In every entry the first two constructor arguments
        /// repeat the key's number and letter.
        /// </summary>
        public readonly Dictionary<TKeyTlgrType, CRecTlgrTyp> m_DictTlgrTypes = new Dictionary<TKeyTlgrType, CRecTlgrTyp>
        {
            // Message Telegram                             protection method      
            { new TKeyTlgrType(40, 'A'),  new CRecTlgrTyp(40, 'A', 'A',       "PRIVATE"     ,"STR_AnalogueProtectionParameter") },
            { new TKeyTlgrType(40, 'S'),  new CRecTlgrTyp(40, 'S', 'A',       "PRIVATE"     ,"Analoger Schutzparameter und Störfallmeßwerte") },
            
            { new TKeyTlgrType(41, 'A'),  new CRecTlgrTyp(41, 'A', 'A',       "PRIVATE"     ,"Binäre Schutzparameter, Gruppenquittierung") },
            { new TKeyTlgrType(41, 'M'),  new CRecTlgrTyp(41, 'M', 'A',       "PRIVATE"     ,"Binäre Schutzparameter") },
            
            { new TKeyTlgrType(42, 'A'),  new CRecTlgrTyp(42, 'A', 'A',       "PRIVATE"     ,"Binäre Schutzmeldung") },
            { new TKeyTlgrType(42, 'M'),  new CRecTlgrTyp(42, 'M', 'A',       "PRIVATE"     ,"Binäre Schutzmeldung") },

            { new TKeyTlgrType(43, 'A'),  new CRecTlgrTyp(43, 'A', 'A',       "PRIVATE"     ,"Analog Schutzmeldung, Individual Rückstellen") },
            { new TKeyTlgrType(43, 'S'),  new CRecTlgrTyp(43, 'S', '-',       "PRIVATE"     ,"Analog Schutzmeldung") },
            

            { new TKeyTlgrType(44, 'V'),  new CRecTlgrTyp(44, 'V', 'V',       "COMPATIBLE"  ,"Data Unit Ident. 01H, Gruppenquittierung") },
            { new TKeyTlgrType(45, 'V'),  new CRecTlgrTyp(45, 'V', 'V',       "COMPATIBLE"  ,"Data Unit Ident. 02H") },
            { new TKeyTlgrType(46, 'P'),  new CRecTlgrTyp(46, 'P', 'V',       "COMPATIBLE"  ,"Data Unit Ident. 01H") },
            { new TKeyTlgrType(47, 'P'),  new CRecTlgrTyp(47, 'P', 'V',       "COMPATIBLE"  ,"Data Unit Ident. 02H") },

            { new TKeyTlgrType(48, 'A'),  new CRecTlgrTyp(48, 'A', 'A',       "PRIVATE"     ,"Eingeschalteter PS") },
            { new TKeyTlgrType(49, 'A'),  new CRecTlgrTyp(49, 'A', 'A',       "PRIVATE"     ,"nur PG 89, Stufenschalter") },

            { new TKeyTlgrType(50, 'V'),  new CRecTlgrTyp(50, 'V', '-',       "COMPATIBLE"  ,"Ereignismeßwerte") },
            { new TKeyTlgrType(51, 'P'),  new CRecTlgrTyp(51, 'P', '-',       "COMPATIBLE"  ,"Ereignismeßwerte") },

            { new TKeyTlgrType(52, 'A'),  new CRecTlgrTyp(52, 'A', '-',       "PRIVATE"     ,"Doppelwort") },
            { new TKeyTlgrType(53, 'X'),  new CRecTlgrTyp(53, 'X', '-',       "PRIVATE"     ,"Procedure (m_aus_n – Array)") },

            { new TKeyTlgrType(54, 'A'),  new CRecTlgrTyp(54, 'A', '-',       "PRIVATE"     ,"Procedure (Logische Gleichung)") },
            { new TKeyTlgrType(55, 'A'),  new CRecTlgrTyp(55, 'A', '-',       "PRIVATE"     ,"nur PG 89, Stufenschalter Schutzmeldung") },

            // Control Telegram
            { new TKeyTlgrType(60, 'C'),  new CRecTlgrTyp(60, 'C', '-',       "COMPATIBLE"  ,"Control Schaltbefehl") },
            { new TKeyTlgrType(61, 'C'),  new CRecTlgrTyp(61, 'C', '-',       "COMPATIBLE"  ,"Control Einzelbefehl") },
            { new TKeyTlgrType(62, 'P'),  new CRecTlgrTyp(62, 'P', '-',       "COMPATIBLE"  ,"Control Zählwert") },
            { new TKeyTlgrType(63, 'P'),  new CRecTlgrTyp(63, 'P', 'V',       "COMPATIBLE"  ,"Control Grenzwert") },
            { new TKeyTlgrType(64, 'P'),  new CRecTlgrTyp(64, 'P', 'V',       "COMPATIBLE"  ,"Control Einzelmeldung") },
            { new TKeyTlgrType(65, 'P'),  new CRecTlgrTyp(65, 'P', 'V',       "COMPATIBLE"  ,"Control Schalter-Stellungsmeldung") },
            { new TKeyTlgrType(66, 'P'),  new CRecTlgrTyp(66, 'P', 'V',       "COMPATIBLE"  ,"Control Stufen-Stellungsmeldung") },
            { new TKeyTlgrType(67, 'P'),  new CRecTlgrTyp(67, 'P', 'V',       "COMPATIBLE"  ,"Control Mehrpolige Meldung") },
            { new TKeyTlgrType(68, 'C'),  new CRecTlgrTyp(68, 'C', '-',       "COMPATIBLE"  ,"Control Stufenstellbefehl") },
            { new TKeyTlgrType(69, 'P'),  new CRecTlgrTyp(69, 'P', '-',       "COMPATIBLE"  ,"Control Arithmetischer-Mittelwert") },
        };

        //-----------------------------------------------------------

        string[] saListFctGrpCategories = new string[] {
            "AC;Automation Synchronism Control;Ctrl",
            "ACCD;Accumulated Deviations;Ctrl",
            "ADAPT;Adaptive Protection;Prot",
            "ALARM;Alarm Message;System",
            "AR_MV;Arithmetic mean values;Prot",
            "ARC;Auto-reclosing control;Prot",
            "ARMV1;Arithmetic mean values 1;Prot",
            "ARMV2;Arithmetic mean values 2;Prot",
            "AS;Automatic synchro-check;Prot",
            "ASC;Automatic synchronism check;Prot",
            "BBP;Busbar protection;Prot",
            "BLOCK;Logical Blocking;Prot",
            "BUOC;Backup overcurrent-time protection (Backup DTOC);Prot",
            "CB_MO;Trip circuit control;Ctrl",
            "CB_RC;Trip circuit monitoring;Ctrl",
            "CBF;Circuit breaker failure protection;System,Prot,Ctrl",
            "CBF_1;Circuit breaker failure protection, channel 1;Ctrl",
            "CBF_2;Circuit breaker failure protection, channel 2;Ctrl",
            "CBM;Circuit breaker condition monitoring;System,Prot,Ctrl",
            "CMD_1;Single-pole commands;System,Prot,Ctrl",
            "COMM1;Logical communication interface 1;System",
            "COMM2;Logical communication interface 2;System",
            "COMM3;Logical communication interface 3;Prot",
            "COMM4;Logical communication interface 4;Prot",
            "COMM;Communication;System",
            "COUNT;Binary counts;System,Prot,Ctrl",
            "CS;Cyber Security;System",
            "CTS;Current transformer supervision;Prot",
            "DEV01;External device 01;Ctrl",
            "DEV02;External device 02;Ctrl",
            "DEV03;External device 03;Ctrl",
            "DEV04;External device 04;Ctrl",
            "DEV05;External device 05;Ctrl",
            "DEV06;External device 06;Ctrl",
            "DEV07;External device 07;Ctrl",
            "DEV08;External device 08;Ctrl",
            "DEV09;External device 09;Ctrl",
            "DEV10;External device 10;Ctrl",
            "DEV11;External device 11;Ctrl",
            "DEV12;External device 12;Ctrl",
            "DEV13;External device 13;Ctrl",
            "DEV14;External device 14;Ctrl",
            "DEV15;External device 15;Ctrl",
            "DEV16;External device 16;Ctrl",
            "DEV17;External device 17;Ctrl",
            "DEV18;External device 18;Ctrl",
            "DEV19;External device 19;Ctrl",
            "DEV20;External device 20;Ctrl",
            "DEV21;External device 21;Ctrl",
            "DEV22;External device 22;Ctrl",
            "DEV23;External device 23;Ctrl",
            "DEV24;External device 24;Ctrl",
            "DEV25;External device 25;Ctrl",
            "DEV26;External device 26;Ctrl",
            "DEV27;External device 27;Ctrl",
            "DEV28;External device 28;Ctrl",
            "DEV29;External device 29;Ctrl",
            "DEV30;External device 30;Ctrl",
            "DEV31;External device 31;Ctrl",
            "DEV32;External device 32;Ctrl",
            "DFRST;Defrost protection;Prot",
            "DIF_a;Transverse differential protection, end a;Prot",
            "DIF_b;Transverse differential protection, end b;Prot",
            "DIFF;Differential protection;Prot",
            "DIST;Distance protection;Prot",
            "DSA1;Three Position Switch;Ctrl",
            "DTOC1;Definite-time over-current protection 1;Prot",
            "DTOC2;Definite-time over-current protection 2;Prot",
            "DTOC3;Definite-time over-current protection 3;Prot",
            "DTOC4;Definite-time over-current protection 4;Prot",
            "DTOC;Definite-time overcurrent protection;Prot",
            "DTOCa;Definite-time over-current protection, end a;Prot",
            "DTOCb;Definite-time over-current protection, end b;Prot",
            "DTOCA;Definite-time over-current protection, end A;Prot",
            "DTOCB;Definite-time over-current protection, end B;Prot",
            "DTOCN;Definite-time over-current protection, residual current system;Prot",
            "DTOMP;Definite-time overcurrent protection / Motor protection;Prot",
            "DVICE;Device;System",
            "DYNPU;Cold Load Start;Prot",
            "EXC<;Underexcitation protection;Prot",
            "f<>;Over-/underfrequency protection;Prot",
            "F_KEY;Function keys;System,Prot,Ctrl",
            "FLOC;Fault localization;Prot",
            "FMEAS;Fault data acquisition;Prot",
            "FREC;Fault recording;Prot",
            "FT_DA;Fault data acquisition;Prot",
            "FT_RC;Fault recording;Prot",
            "GF_DA;Ground fault data acquisition;Prot",
            "GF_RC;Ground fault recording;Prot",
            "GFDSS;Ground fault direction determination using steady-state values;Prot",
            "GFDTG;Ground fault direction determination using steady-state values / Transient ground fault direction determination;Prot",
            "GFSC;Ground fault (short-circuit) protection;Prot",
            "GFSIG;Ground fault protection signaling;Prot",
            "GFTRP;Ground fault tripping;Prot",
            "GMEAS;Ground fault measurement data;Prot",
            "GOOSE;Generic Object Orientated Substation Events;System",
            "GSCSG;Ground fault (short-circuit) protection signaling;Prot",
            "GSSE;IEC Generic Substation Status Event;System",
            "I/D/M;Inverse-time overcurrent protection / Definite-time overcurrent protection / Motor protection;Prot",
            "I2>;Unbalance protection;Prot",
            "I<;Underload [37];Prot",
            "I>SIG;Overcurrent (I>) signal;Prot",
            "ID/TO;Inverse-time overcurrent protection / Definite-time overcurrent protection;Prot",
            "IDENT;Device identification;System",
            "IDMT1;Inverse-time over-current protection 1;Prot",
            "IDMT2;Inverse-time over-current protection 2;Prot",
            "IDMT3;Inverse-time over-current protection 3;Prot",
            "IDMT;Inverse-time overcurrent protection;Prot",
            "IDMTA;Inverse-time over-current protection B;Prot",
            "IDMTB;Inverse-time over-current protection B;Prot",
            "IE>;Overcurrent Earth [50/51];Prot",
            "IEC;IEC 61850 Communication;System",
            "IL>;Overcurrent Phase [50/51];Prot",
            "ILOCK;Interlocking logic;Ctrl",
            "ILSA;ILSA link;System,Prot,Ctrl",
            "INP;Binary input;System,Prot,Ctrl",
            "IRIGB;IRIG-B interface;System,Prot,Ctrl",
            "LED;LED indicators;System,Prot,Ctrl",
            "LIM_1;Limit value monitoring 1;System,Prot,Ctrl",
            "LIM_2;Limit value monitoring 2;System,Prot,Ctrl",
            "LIM_3;Limit value monitoring 3;System,Prot,Ctrl",
            "LIM_a;Limit value monitoring, end a;System,Prot,Ctrl",
            "LIM_b;Limit value monitoring, end b;System,Prot,Ctrl",
            "LIM_I;Limit value monitoring, current;System,Prot,Ctrl",
            "LIM_N;Limit value monitoring, residual current system;System,Prot,Ctrl",
            "LIM_V;Limit value monitoring, voltage;System,Prot,Ctrl",
            "LIMIT;Limit value monitoring;System,Prot,Ctrl",
            "LOC;Local control panel;System,Prot,Ctrl",
            "LOG_2;Logic 2 with long term timers;System,Prot,Ctrl",
            "LOGIC;Logic;System,Prot,Ctrl",
            "LOGSK;Logic Selectivity;System,Prot,Ctrl",
            "LT_RC;Long-term recording;Prot",
            "MAIN;Main function;Ctrl,Prot",
            "MCM;Measuring-circuit monitoring;Ctrl,Prot",
            "MCM_1;Measuring-circuit monitoring 1;Prot",
            "MCM_2;Measuring-circuit monitoring 2;Prot",
            "MCM_3;Measuring-circuit monitoring 3;Prot",
            "MCM_4;Measuring-circuit monitoring 4;Prot",
            "MCMON;Measuring-circuit monitoring;Prot",
            "MEASI;Measured data input;Prot",
            "MEASO;Measured data output;Prot",
            "MM_AC;Modbus master analog command;System",
            "MM_AS;Modbus master analog signal;System",
            "MM_BC;Modbus master binary command;System",
            "MM_BS;Modbus master binary signal;System",
            "MON;Self-monitoring;System",
            "MP;Motor protection;Prot",
            "MT_RC;Monitoring signal recording;Prot",
            "OL_DA;Overload data acquisition;Prot",
            "OL_RC;Overload recording;Prot",
            "OMEAS;Operating value measurement;Prot",
            "OP_RC;Operating data recording;Prot",
            "OUTP;Binary and analog output;System,Prot,Ctrl",
            "OVL;Overload protection;Prot",
            "P<>;Power directional protection;Prot",
            "PASS;Pass-through functions;System,Prot,Ctrl",
            "PC;PC link;System",
            "PCOMM;Line Differential Communication;Prot",
            "Pf<;Underfrequency load shedding;Prot",
            "PSB;Power swing blocking;Prot",
            "PSIG;Protective signaling;Prot",
            "PSS;Parameter subset selection;Prot",
            "QV;Voltage controlled directional reactive power protection;Prot",
            "REC;Disturbance Recording;Prot",
            "REF;Ground differential protection (Am) (Br: Restricted earth fault protection);Prot",
            "REF_1;Ground differential protection 1 (Am) (Br: Restricted earth fault protection 1);Prot",
            "REF_2;Ground differential protection 2 (Am) (Br: Restricted earth fault protection 2);Prot",
            "REF_3;Ground differential protection 3 (Am) (Br: Restricted earth fault protection 3);Prot",
            "SCDD;Short-circuit direction determination;Prot",
            "SCGND;Phase-to-ground fault (short-circuit) protection;Prot",
            "SFMON;Self-monitoring;System",
            "SIG_1;Single-pole signals;System,Prot,Ctrl",
            "SIG_M;Multi-pole signals;System,Prot,Ctrl",
            "SMEAS;Measured synchronism data;Prot",
            "SOTAR;Switch on to fault protection / Auto-reclosing control;Prot",
            "SOTF;Switch on to fault protection;Prot",
            "SOTNM;Switch on to non-excited machine protection;Prot",
            "START;Starting;Prot",
            "TAPCH;Tap changer;Ctrl",
            "TEST;Test;System,Prot,Ctrl",
            "TGFD;Transient ground fault direction determination;Prot",
            "THERM;Thermal overload protection;Prot",
            "THRM1;Thermal overload protection 1;Prot",
            "THRM2;Thermal overload protection 2;Prot",
            "THRM3;Thermal overload protection 3;Prot",
            "TIMER;Timer switch;System,Prot,Ctrl",
            "TOP;Time-overcurrent protection;Prot",
            "TPD1;Three Position Drive;Ctrl",
            "TPD2;Three Position Drive;Ctrl",
            "TPD3;Three Position Drive;Ctrl",
            "TPD4;Three Position Drive;Ctrl",
            "TRIP;Trip Command;Ctrl,Prot",
            "TRMON;Transformer Monitoring;Prot",
            "UCA2;Utility Communication Architecture 2.0;System",
            "V/f;Overfluxing protection;Prot",
            "V<>;Time-voltage protection;Prot",
            "VDEV1;Virtual Device;System,Prot,Ctrl",
            "VDEV2;Virtual Device;System,Prot,Ctrl",
            "VDEV3;Virtual Device;System,Prot,Ctrl",
            "VDEV4;Virtual Device;System,Prot,Ctrl",
        };

        /// <summary>
        /// The ReadOnlyCollection wrapper rejects adding, removing or replacing items through the
        /// IList, although the CRecCSObject instances it holds can still be changed. The 23 entries
        /// are numbered 0 to 22 in array order, so each entry's number equals its position.
        /// </summary>
        readonly IList<CRecCSObject> m_CSObjectsTabPreDef = new ReadOnlyCollection<CRecCSObject>(
            new CRecCSObject[23]{
                new CRecCSObject("Not Assigned",        0),  //MAN_FUN_125

                new CRecCSObject("SYST.Login",          1),  //MAN_FUN_90
                new CRecCSObject("SYST.Config",         2),  //MAN_FUN_91
                new CRecCSObject("SYST.Command",        3),  //MAN_FUN_92
                
                new CRecCSObject("PROT.Config",         4),  //MAN_FUN_93
                new CRecCSObject("PROT.Parameter",      5),  //MAN_FUN_94
                new CRecCSObject("PROT.Metering",       6),  //MAN_FUN_95

                new CRecCSObject("CTRL.Config",         7),  //MAN_FUN_96
                new CRecCSObject("CTRL.Parameter",      8),  //MAN_FUN_97
                new CRecCSObject("CTRL.Command",        9),  //MAN_FUN_98

                new CRecCSObject("SYST.Default",        10), //MAN_FUN_110
                new CRecCSObject("SYST.HMI",            11),  //MAN_FUN_111
                new CRecCSObject("SYST.WebPage",        12),  //MAN_FUN_112
                new CRecCSObject("SYST.CommEthern",     13),  //MAN_FUN_113
                new CRecCSObject("SYST.CommSerial",     14),  //MAN_FUN_114
                new CRecCSObject("PROT.Command",        15),  //MAN_FUN_115
                new CRecCSObject("SYST.HMICmd",         16),  //MAN_FUN_116
                new CRecCSObject("SYST.ListTransfer",   17),  //MAN_FUN_117
                
                new CRecCSObject("USER.CfgObject1",     18),  //MAN_FUN_118
                new CRecCSObject("USER.CfgObject2",     19),  //MAN_FUN_119
                new CRecCSObject("USER.CfgObject3",     20),  //MAN_FUN_120
                new CRecCSObject("USER.CfgObject4",     21),  //MAN_FUN_121
                new CRecCSObject("USER.CfgObject5",     22)   //MAN_FUN_122
                });

        /// <summary>
        /// Both preset objects are created anew for each dataModel and exposed as public, writable
        /// fields, so any holder of the model can replace them or change their contents.
        /// </summary>
        public CCSOperObject m_CSOperObjectsPreDef = new CCSOperObject();
        public CCSAforP30Action m_CSActionsPreDef = new CCSAforP30Action();
        //-----------------------------------------------------------

        string m_strLogFileSpec = "";

    }
}
