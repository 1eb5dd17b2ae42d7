/*
 * Reads and checks the fixed 1024-byte header at the start of a .SET file. The constructor that
 * takes a path reads the first DEF_HDR_LENGTH bytes and copies them into STHeaderSafe by
 * marshalling. It then records in IsInicialized whether the signature fields matched, after which
 * ModelNumber decodes the name field. Any read or conversion error leaves IsInicialized false.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace TORVATRA.Driver.ModelFile.Modbus
{
    [Serializable]
    public class SetModbusHeader
    {
        /// <summary>
        /// Field sizes and order follow the file layout. With the long aligned to an 8-byte offset,
        /// the marshalled fields total exactly 1024 bytes, matching DEF_HDR_LENGTH. Changing any
        /// SizeConst or field therefore shifts every field after it.
        /// </summary>
        [Serializable]
        public struct STHeaderSafe
        {
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 256)]
            public byte[] AbyIdCompany;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 64)]
            public byte[] AbyIdName;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 448)]
            public byte[] AbyIdText;
            public byte ByEndOfFile;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 15)]
            public byte[] AbyMagicText;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 16)]
            public byte[] AbySeparator1;
            public byte ByFileType;
            public byte ByFileMaster;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2)]
            public byte[] AbyDummy1;
            public byte ByVersionMaj;
            public byte ByVersionMin;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2)]
            public byte[] AbyDummy2;
            public byte ByEndianCode;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 2)]
            public byte[] AbyDummy3;
            public long LIdEquipment;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 184)]
            public byte[] AbyReserved;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 16)]
            public byte[] AbySeparator2;
        }

        #region Constants (other then header's components)

        public const Int32 DEF_HDR_LENGTH = 1024;
        public const Int32 DEF_HDR_FILE_SETTING = 1;
        /// <summary>
        /// Equals the 26 that ReadHeader compares ByEndOfFile against.
        /// </summary>
        public const char DEF_HDR_SIGNATURE_1 = (char)0x1A;
        /// <summary>
        /// Compared with the 15-byte AbyMagicText field, so this string must stay 15 characters
        /// long.
        /// </summary>
        public const string DEF_HDR_SIGNATURE_2 = "161013411101289";
        /// <summary>
        /// Sixteen dashes, matching both 16-byte separator fields.
        /// </summary>
        public const string DEF_HDR_SIGNATURE_3 = "----------------";

        #endregion

        #region Members

        private string _path = null;

        private bool _isInicialized = false;
        private STHeaderSafe _headerStruct;

        public bool IsInicialized
        {
            get
            {
                return _isInicialized;
            }
        }

        /// <summary>
        /// Decodes the 64-byte name field with the system default code page, then trims whitespace
        /// and newlines. ModbusFile reads it only when IsInicialized is true.
        /// </summary>
        public string ModelNumber
        {
            get
            {
                return System.Text.Encoding.Default.GetString(_headerStruct.AbyIdName).Trim().Trim('\n');
            }
        }

        #endregion
        #region Constructors
        public SetModbusHeader()
        {

        }
        /// <summary>
        /// Constructor of the class, loads the header info from file
        /// </summary>
        /// <param name="filePath">Set file path</param>
        public SetModbusHeader(string filePath)
        {
            this._path = filePath;
            this._isInicialized = this.ReadHeader();
        }

        /// <summary>
        /// A file shorter than 1024 bytes leaves the rest of the buffer zero, so the signature
        /// checks fail and false is returned. A missing or unreadable file lands in the catch and
        /// also returns false.
        /// </summary>
        private bool ReadHeader()
        {
            try
            {
                using (FileStream fs = new FileStream(this._path, FileMode.Open, FileAccess.Read))
                {
                    byte[] header = new byte[DEF_HDR_LENGTH];
                    // Reades the header
                    fs.Read(header, 0, DEF_HDR_LENGTH);
                    // Converts the byte array into struct
                    this._headerStruct = this.ByteArrayToStructure<STHeaderSafe>(header);
                    // Checks the header signature
                    if (!((_headerStruct.ByEndOfFile == 26)
                            && DEF_HDR_SIGNATURE_2.Equals(System.Text.Encoding.Default.GetString(_headerStruct.AbyMagicText))
                            && DEF_HDR_SIGNATURE_3.Equals(System.Text.Encoding.Default.GetString(_headerStruct.AbySeparator1))
                            && DEF_HDR_SIGNATURE_3.Equals(System.Text.Encoding.Default.GetString(_headerStruct.AbySeparator2))
                            && _headerStruct.ByFileType == DEF_HDR_FILE_SETTING
                        )
                        )
                    {
                        return false;
                    }

                    return true;
                }
            }
            catch(Exception )
            {
            }
            return false;
            
        }

        /// <summary>
        /// Pins the array so the garbage collector cannot move it while Marshal copies the bytes
        /// into a new T; the pin is released before returning.
        /// </summary>
        private T ByteArrayToStructure<T>(byte[] bytes) where T : struct
        {
            GCHandle handle = GCHandle.Alloc(bytes, GCHandleType.Pinned);
            T stuff = (T)Marshal.PtrToStructure(handle.AddrOfPinnedObject(), typeof(T));
            handle.Free();
            return stuff;
        }
        #endregion
    }
}
