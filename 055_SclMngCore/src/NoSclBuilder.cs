/*
 * Collects text in memory as UTF-8 bytes, keeps a running CRC-32 over exactly those bytes, and
 * writes the whole buffer to a file when asked. Create is the only way to get an instance. Callers
 * then make any number of AddText calls, may read GetCRC32 or GetStream at any point, and call
 * Dump to save. The entity kind chosen at creation only picks the file extension; AddText encodes
 * as UTF-8 for both kinds.
 */
using Force.Crc32;
using NLog;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace SclMng.Core
{
    /// <summary>
    ///  No SCL File builder
    /// </summary>
    public class NoSclBuilder
    {
        private static Logger logger = LogManager.GetCurrentClassLogger();

        // Constructor
        //
        private NoSclBuilder(string name, MemoryStream output)
        {
            this.Name = name;
            this.NoSclMemoryStream = output;
            this.Crc32 = 0;
        }

        //----------------------------------------------------------------------
        //
        // NoSCL Builder fields
        //
        //-----------------------------------------------------------------------

        public enum NoSclBuilder_ENTITY
        {
            NOSCL_UTF8,
            NOSCL_BIN
        }
        
        /// <summary>
        /// Owned by the builder and handed out as is by GetStream; bytes written through that
        /// returned stream do not update Crc32.
        /// </summary>
        MemoryStream NoSclMemoryStream;
        String Name;
        NoSclBuilder_ENTITY Entity;
        /// <summary>
        /// Running CRC-32 of every byte AddText has written, starting from 0 and extended with
        /// Crc32Algorithm.Append, so AddText("ab") followed by AddText("c") leaves the CRC of
        /// "abc".
        /// </summary>
        UInt32 Crc32;

        //----------------------------------------------------------------------
        //
        // NoSCL Builder methods
        //
        //----------------------------------------------------------------------

        public static NoSclBuilder Create(string name, NoSclBuilder_ENTITY entity = NoSclBuilder_ENTITY.NOSCL_UTF8)
        {
            MemoryStream mem_s = new MemoryStream();

            NoSclBuilder builder = new NoSclBuilder(name, mem_s);
            builder.Entity = entity;

            return builder;
        }

        public UInt32 GetCRC32()
        {
            return Crc32;
        }

        public MemoryStream GetStream()
        {
            return NoSclMemoryStream;
        }
        //----------------------------------------------------------------------

        /// <summary>
        ///  Adds text to the buffer
        ///  UTF-8
        /// </summary>
        public void AddText(string value)
        {
            UTF8Encoding utf8_encoding = new UTF8Encoding(true);

            // GetBytes emits no byte-order mark even though the encoding is built with one, so the
            // stream and the CRC hold only the text's own bytes; a null value throws
            // ArgumentNullException.
            Byte[] Data = utf8_encoding.GetBytes(value);
            Crc32 = Crc32Algorithm.Append(this.Crc32, Data);

            NoSclMemoryStream.Write(Data, 0, Data.Length);
        }

        //-------------------------------------------------------------

        /// <summary>
        ///  Write scl content to a disk file
        /// </summary>
        public bool Dump(string path)
        {
            bool ok = false;

            // The name gets ".txt" for NOSCL_UTF8 and ".bin" for NOSCL_BIN, so directory "out",
            // name "ied1" and NOSCL_BIN give "out" + separator + "ied1.bin".
            string output = path + Path.DirectorySeparatorChar.ToString() + this.Name + ((this.Entity == NoSclBuilder_ENTITY.NOSCL_UTF8) ? ".txt" : ".bin");

            // FileMode.Create truncates any existing file of that name; I/O failures surface as
            // exceptions, and the method returns true whenever it completes.
            using (FileStream Stream_fileData = new FileStream(output, FileMode.Create, FileAccess.Write))
            {
                // Rewinding is needed because AddText leaves the position at the end; CopyTo moves
                // it back to the end, so later AddText calls still append and Dump can be called
                // again.
                this.NoSclMemoryStream.Position = 0;
                this.NoSclMemoryStream.CopyTo(Stream_fileData);
                Stream_fileData.Close();
                logger.Trace("Write:" + output);

                ok = true;
            }

            return ok;
        }
    }
}
