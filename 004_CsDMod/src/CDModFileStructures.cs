/*
 * Defines fixed-size binary record layouts, one struct per record kind, nested inside an otherwise
 * empty container class. Each struct uses explicit layout with a declared total size and byte
 * offsets packed back to back, so no padding is inserted and 16-bit fields may sit at odd offsets.
 * Because the structs hold only primitive fields and fixed byte buffers, they are blittable and
 * their marshalled size equals the declared Size, so a record's bytes can be copied onto a struct
 * or out of one unchanged. Fixed buffers require the unsafe modifier, so code touching them must
 * be compiled with unsafe code allowed.
 */
using System;
using System.Runtime.InteropServices;

namespace CsDMod
{
    /// -----------------------------------------------------------------------------
    /// 
    /// Class:		CDmodFileStructures
    /// 
    /// -----------------------------------------------------------------------------
    /// <summary>
    /// The class 'CDmodFileStructures' implements all structures for the data model
    /// </summary>
    /// -----------------------------------------------------------------------------
    public class CDModFileStructures
    {
        /// <summary>
        /// The constructor does nothing; the nested structs need no instance of this class and can
        /// be used as CDModFileStructures.TMPDescr and so on without creating one.
        /// </summary>
        public CDModFileStructures()
        {
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecLANNERELGa
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecLANNERELGa' implements the interface to the LANNEREL-Gas file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 2)]
        public struct TRecLANNERELGa 
        {
            /// <summary>
            /// Two-byte record: the single ushort at offset 0 fills the whole declared Size of 2,
            /// so N consecutive records span exactly 2N bytes.
            /// </summary>
            [FieldOffset(0)] public ushort wIndex;
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecAckTab
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecAckTab' implements the interface to the acknowledgement file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 4)]
        public struct TRecAckTab 
        {
            /// <summary>
            /// Four-byte record of two ushorts, wAdr at 0 and wIndex at 2, with no gap between
            /// them; each takes its two bytes in the running machine's byte order, which is
            /// little-endian on x86 and x64.
            /// </summary>
            [FieldOffset(0)] public ushort wAdr;
            [FieldOffset(2)] public ushort wIndex;
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecBitList
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecBitList' implements the interface to the bitlist file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 3)]
        public struct TRecBitList
        {
            /// <summary>
            /// wIndex occupies bytes 0 and 1 and byteKennung byte 2, giving the declared Size of 3
            /// with no trailing padding.
            /// </summary>
            [FieldOffset(0)] public ushort wIndex;
            [FieldOffset(2)] public byte byteKennung;
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TMPDescr
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TMPDescr' implements the interface to the data point clone file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size  =  151)]
        public unsafe struct TMPDescr
        {
            /// <summary>
            /// The four leading single-byte fields sit at offsets 0 to 3; every later offset equals
            /// the previous offset plus the previous field's size, ending with MasterMPinv at 149 +
            /// 2 = 151, the declared Size. Inserting or resizing a field means shifting every
            /// offset after it and the Size.
            /// </summary>
            [FieldOffset(0        )] public byte INFin;
            [FieldOffset(1        )] public byte TYPin;
            [FieldOffset(2        )] public byte INFout;
            [FieldOffset(3        )] public byte TYPout;

            [FieldOffset(4        )] public byte VobX;
            [FieldOffset(5        )] public byte VobY;
            
            /// <summary>
            /// KF1HiWord and KF1LoWord are two independent ushorts at 6 and 8; the struct does not
            /// join them into one value, so any combining is up to the code that reads them.
            /// </summary>
            [FieldOffset(6        )] public ushort KF1HiWord;
            [FieldOffset(8        )] public ushort KF1LoWord;
            /// <summary>
            /// A single byte at 10 puts GrundWert at the odd offset 11, which explicit layout
            /// permits without adding padding.
            /// </summary>
            [FieldOffset(10        )] public byte Nachkomma;

            [FieldOffset(11        )] public ushort GrundWert;

            /// <summary>
            /// 26 raw bytes from 13 to 38 with no encoding or terminator implied by the layout; Min
            /// follows at 13 + 26 = 39. Reading the buffer needs a pointer or a fixed statement
            /// because it is a fixed-size buffer.
            /// </summary>
            [FieldOffset(13        )] public fixed byte GrpTextDE[26];
            [FieldOffset(39        )] public ushort Min;
            [FieldOffset(41        )] public ushort Max;
            [FieldOffset(43        )] public ushort VobOff;
            [FieldOffset(45        )] public ushort VobMult;
            [FieldOffset(47        )] public ushort TlgrOff;
            [FieldOffset(49        )] public ushort TlgrMult;
            
            /// <summary>
            /// Four single-byte fields at 51 to 54 bring the next ushort to offset 55.
            /// </summary>
            [FieldOffset(51        )] public byte RecvAT;
            [FieldOffset(52        )] public byte RecvDT;
            [FieldOffset(53        )] public byte SendDT;
            [FieldOffset(54        )] public byte ReadDT;

            /// <summary>
            /// Byte and ushort fields alternate from 55 to 70, so the ushorts land on both odd and
            /// even offsets (55, 58, 61, 64).
            /// </summary>
            [FieldOffset(55        )] public ushort VobMultInc;
            [FieldOffset(57        )] public byte Control;
            [FieldOffset(58        )] public ushort ReserveFlags;
            [FieldOffset(60        )] public byte VarTyp;
            [FieldOffset(61        )] public ushort AttribReadWrite;
            [FieldOffset(63        )] public byte MaxMausN;
            [FieldOffset(64        )] public ushort SondNr;
            [FieldOffset(66        )] public byte SponTyp;
            [FieldOffset(67        )] public byte MldgDT;
            [FieldOffset(68        )] public byte MldgAT;
            [FieldOffset(69        )] public byte SendAT;
            [FieldOffset(70        )] public byte TlgrTyp;

            /// <summary>
            /// KF2HiWord and KF2LoWord repeat the shape of the KF1 pair at 71 and 73, again as two
            /// separate ushorts.
            /// </summary>
            [FieldOffset(71        )] public ushort KF2HiWord;
            [FieldOffset(73        )] public ushort KF2LoWord;
            /// <summary>
            /// English counterpart of GrpTextDE with the same 26-byte length, spanning 75 to 100.
            /// </summary>
            [FieldOffset(75        )] public fixed byte GrpTextEN[26];

            /// <summary>
            /// 11-byte buffer at 101 to 111, immediately followed by the English one at 112 to 122.
            /// </summary>
            [FieldOffset(101       )] public fixed byte EinheitDE[11];

            [FieldOffset(112        )] public fixed byte EinheitEN[11];

            /// <summary>
            /// Four single bytes from 123 to 126 precede Flags at the odd offset 127.
            /// </summary>
            [FieldOffset(123        )] public byte MarkeTyp;
            [FieldOffset(124        )] public byte MarkeInf;

            [FieldOffset(125        )] public byte VarPuf;
            [FieldOffset(126        )] public byte AdrTyp;
            [FieldOffset(127        )] public ushort Flags;

            /// <summary>
            /// From 129 on the record ends with eleven consecutive ushorts two bytes apart, the
            /// last being MasterMPinv at 149.
            /// </summary>
            [FieldOffset(129        )] public ushort TabStart;
            [FieldOffset(131        )] public ushort TabEnd;
            [FieldOffset(133        )] public ushort VarIndex;
            [FieldOffset(135        )] public ushort XFlagIndex;
            [FieldOffset(137        )] public ushort ParSatzIndex;
            [FieldOffset(139        )] public ushort QuitIndex;

            [FieldOffset(141        )] public ushort UrsMP;
            [FieldOffset(143        )] public ushort MasterMP;
            [FieldOffset(145        )] public ushort SWKonfigMP;
            [FieldOffset(147        )] public ushort SonderMP;
            [FieldOffset(149        )] public ushort MasterMPinv;
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecCSAction
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecCSAction' implements the interface to the control stations actions file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 43)]
        public unsafe struct TRecCSAction 
        {
            /// <summary>
            /// 43-byte record: a 20-byte name buffer at 0 to 19, one byte at 20, a ushort at the
            /// odd offset 21, then a second 20-byte buffer at 23, ending at 23 + 20 = 43.
            /// </summary>
            [FieldOffset(0)] public fixed byte FunctionName[20];
            [FieldOffset(20)] public byte ASDU;
            [FieldOffset(21)] public ushort ActionID;
            [FieldOffset(23)] public fixed byte CSAction[20];
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecCSMPObject
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecCSMPObject' implements the interface to the datapoint association file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 4)]
        public struct TRecCSMPObject  
        {
            /// <summary>
            /// Two bytes at 0 and 1 followed by a ushort at 2 make 4 bytes; CSObjectID has the same
            /// type here as the field of that name in TRecCSObject and TRecCSOperObject.
            /// </summary>
            [FieldOffset(0)] public byte VobX;
            [FieldOffset(1)] public byte VobY;
            [FieldOffset(2)] public ushort CSObjectID;
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecCSObject
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecCSObject' implements the interface to the control object file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 22)]
        public unsafe struct TRecCSObject 
        {
            /// <summary>
            /// A 20-byte name at 0 to 19 and a ushort at 20 match the declared Size of 22.
            /// </summary>
            [FieldOffset(0)] public fixed byte CSObjectName[20];
            [FieldOffset(20)] public ushort CSObjectID;
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecCSOperObject
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecCSOperObject' implements the interface to the control object operation file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 46)]
        public unsafe struct TRecCSOperObject 
        {
            /// <summary>
            /// Same 20-byte buffer and byte at 20 as TRecCSAction, but three further single bytes
            /// at 21 to 23 shift the second 20-byte buffer to 24 and leave room for a ushort at 44,
            /// for 46 bytes in total.
            /// </summary>
            [FieldOffset(0)] public fixed byte FunctionName[20];
            [FieldOffset(20)] public byte ASDU;
            [FieldOffset(21)] public byte TlgrByte2;
            [FieldOffset(22)] public byte FUN;
            [FieldOffset(23)] public byte INF;
            [FieldOffset(24)] public fixed byte ApplActnName[20];
            [FieldOffset(44)] public ushort CSObjectID;
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecMMIText
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecMMIText' implements the interface to the mmi text file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 40)]
        public unsafe struct TRecMMIText 
        {
            /// <summary>
            /// Two adjacent 20-byte buffers, 0 to 19 and 20 to 39, fill the 40-byte record with no
            /// other fields.
            /// </summary>
            [FieldOffset(0)] public fixed byte textDE[20];
            [FieldOffset(20)] public fixed byte textEN[20];
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecMPIndex
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecMPIndex' implements the interface to the data point index file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 4)]
        public struct TRecMPIndex 
        {
            /// <summary>
            /// Same four-byte shape as TRecAckTab and TRecWarnTab, two ushorts at 0 and 2; the
            /// types are distinct, so a value of one cannot be assigned to another without copying
            /// the fields one by one.
            /// </summary>
            [FieldOffset(0)] public ushort wAdr;
            [FieldOffset(2)] public ushort wIndex;
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecMeasList
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecMeasList' implements the interface to the measuring channel file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 2)]
        public struct TRecMeasList 
        {
            /// <summary>
            /// Same single-ushort, two-byte shape as TRecLANNERELGa and TRecVDEWGa.
            /// </summary>
            [FieldOffset(0)] public ushort wIndex;
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecModbusAddr
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecModbusAddr' implements the interface to the modbus address file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 4)]
        public struct TRecModbusAddr  
        {
            /// <summary>
            /// ModbusAddr at 0 and recNr at 2, each a ushort, so both range from 0 to 65535.
            /// </summary>
            [FieldOffset(0)] public ushort ModbusAddr;
            [FieldOffset(2)] public ushort recNr;
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecVDEWGa
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecVDEWGa' implements the interface to the VDEW-Gas file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 2)]
        public struct TRecVDEWGa
        {
            /// <summary>
            /// Two-byte record holding only wIndex, laid out like TRecMeasList.
            /// </summary>
            [FieldOffset(0)] public ushort wIndex;
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecordOfTextSelectionTable
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecordOfTextSelectionTable' implements the interface to the text selection file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 60)]
        public unsafe struct TRecordOfTextSelectionTable 
        {
            /// <summary>
            /// Two ushorts at 0 and 2, then a 10-byte buffer at 4 to 13 and a 21-byte buffer at 14
            /// to 34.
            /// </summary>
            [FieldOffset(0)] public ushort TlgrSend;
            [FieldOffset(2)] public ushort TlgrRecv;
            [FieldOffset(4)] public fixed byte MPText[10];
            [FieldOffset(14)] public fixed byte TextDE[21];
            /// <summary>
            /// IntSend and IntRecv fall at the odd offsets 35 and 37 because the 21-byte buffer
            /// before them has odd length.
            /// </summary>
            [FieldOffset(35)] public ushort IntSend;
            [FieldOffset(37)] public ushort IntRecv;
            /// <summary>
            /// The second 21-byte buffer at 39 to 59 closes the record at 39 + 21 = 60.
            /// </summary>
            [FieldOffset(39)] public fixed byte TextEN[21];
        }
        
        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecWarnTab
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecWarnTab' implements the interface to the alarm file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 4)]
        public struct TRecWarnTab  
        {
            /// <summary>
            /// Four-byte pair of ushorts laid out exactly like TRecAckTab and TRecMPIndex.
            /// </summary>
            [FieldOffset(0)] public ushort wAdr;
            [FieldOffset(2)] public ushort wIndex;
        }

        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecordConfigMP
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecordConfigMP' implements the interface to the system configuration file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 6)]
        public struct TRecordConfigMP 
        {
            /// <summary>
            /// Three consecutive ushorts at 0, 2 and 4 fill the six bytes.
            /// </summary>
            [FieldOffset(0)] public ushort TlgrSend;
            [FieldOffset(2)] public ushort TlgrRecv;
            [FieldOffset(4)] public ushort Index;
        }

        /// -----------------------------------------------------------------------------
        /// 
        /// Struct:		TRecordMenuTree
        /// 
        /// -----------------------------------------------------------------------------
        /// <summary>
        /// The Struct 'TRecordMenuTree' implements the interface to the menu tree file
        /// </summary>
        /// -----------------------------------------------------------------------------
        [StructLayout(LayoutKind.Explicit, Size = 95)]
        public unsafe struct TRecordMenuTree 
        {
            /// <summary>
            /// The 9-byte buffer at 0 pushes the two 41-byte text buffers to 9 to 49 and 50 to 90.
            /// </summary>
            [FieldOffset(0)] public fixed byte kapNr[9];
            [FieldOffset(9)] public fixed byte textDE[41];
            [FieldOffset(50)] public fixed byte textEN[41];
            /// <summary>
            /// firstMP and lastMP are ushorts at 91 and 93, ending the 95-byte record; as unsigned
            /// 16-bit values they range from 0 to 65535.
            /// </summary>
            [FieldOffset(91)] public ushort firstMP;
            [FieldOffset(93)] public ushort lastMP;
        }
    }
}
