using System;
using System.Runtime.InteropServices;
using System.Linq;
using System.IO;

using Melrovex.Win32.Interop;

namespace Studio.View.Module.IEC103.PSL
{
    /// <summary>
    /// Binary header of a logic diagram file, 178 bytes laid out in field order: 4 id, 4 size, 4
    /// version, 1 grid, 1 snap, 8 size, 16 zoom rect, 8 magnify, 4 position, and 128 reserved.
    /// </summary>
    [Serializable]
    [CLSCompliant(false)]
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public class PSLHEADER
    {
        private byte[] ID = new byte[4];
        private uint totalSize;
        private uint version;
        private byte grid;
        private byte snap;
        private SIZE sizeTotal;
        private RECT zoomRect;
        private SIZE magnify;
        private uint posSymbols;
        private uint[] reserved = new uint[32]; // reserved for PSL Draw

        /// <summary>
        /// Default header for an empty 800x600 diagram at 100% zoom, with the zoom rectangle
        /// covering the whole area.
        /// </summary>
        public PSLHEADER()
        {
            ID[0] = 0x50;
            ID[1] = 0x53;
            ID[2] = 0x4c;
            ID[3] = 0x44;
            totalSize = 0;
            version = 65538;
            grid = 0;
            snap = 0;
            sizeTotal.cx = 800;
            sizeTotal.cy = 600;
            zoomRect.left = zoomRect.top = 0;
            zoomRect.right = sizeTotal.cx;
            zoomRect.bottom = sizeTotal.cy;
            magnify.cx = 100;
            magnify.cy = 100;
            posSymbols = 0;
        }

        /// <summary>
        /// An array that is null or empty leaves every field at its initializer value. The ID is
        /// then all zero and the size is 0, not the defaults.
        /// </summary>
        public PSLHEADER(byte[] arr)
        {
            Create(arr);
        }

        /// <summary>
        /// The array must hold at least 178 bytes, or BinaryReader throws EndOfStreamException.
        /// Bytes past the header are ignored.
        /// </summary>
        private bool Create(byte[] arr)
        {
            if (arr == null || arr.Count() == 0) return false;

            using (BinaryReader reader = new BinaryReader(new MemoryStream(arr)))
            {
                reader.BaseStream.Seek(0, SeekOrigin.Begin);
                
                ID[0] = reader.ReadByte(); //P
                ID[1] = reader.ReadByte(); // S
                ID[2] = reader.ReadByte(); //L
                ID[3] = reader.ReadByte(); // D

                totalSize = reader.ReadUInt32();
                version = reader.ReadUInt32();
                grid = reader.ReadByte();
                snap = reader.ReadByte();
                sizeTotal.cx = reader.ReadInt32();
                sizeTotal.cy = reader.ReadInt32();
                zoomRect.left = reader.ReadInt32();
                zoomRect.top = reader.ReadInt32();
                zoomRect.right = reader.ReadInt32();
                zoomRect.bottom = reader.ReadInt32();
                magnify.cx = reader.ReadInt32();
                magnify.cy = reader.ReadInt32();
                posSymbols = reader.ReadUInt32();

                for (int i = 0; i < 32; i++)
                {
                    reserved[i] = reader.ReadUInt32();
                }
            }

            return true;
        }

        /// <summary>
        /// Each char is written as a single byte, since ASCII letters take one byte in
        /// BinaryWriter's default UTF-8 encoding. The field order must match Create exactly.
        /// </summary>
        public byte[] ToArray()
        {
			MemoryStream stream = new MemoryStream();

            using (BinaryWriter writer = new BinaryWriter(stream))
            {
                writer.Write('P');	//  4 chars id
                writer.Write('S');	//
                writer.Write('L');	//
                writer.Write('D');	//

                writer.Write(totalSize);	// total size of the header;0 if no symbol defined (in DOUBLE). After Save totalSize = total size of TV
                writer.Write(version);	// version  
                writer.Write(grid);	    // 0: grid is invisible	 1: grid is visible  Do not forget that the grid visible value is used to hide/show the grid.
                writer.Write(snap);	    // 0: snap from grid is disable 1: snap from grid is enable in design mode
                writer.Write(sizeTotal.cx);	    // total size of PSL (in DOUBLE)
                writer.Write(sizeTotal.cy);	    // total size of PSL (in DOUBLE)
                writer.Write(zoomRect.left);    // current screen visible part (in DOUBLE).
                writer.Write(zoomRect.top);        //
                writer.Write(zoomRect.right);       //
                writer.Write(zoomRect.bottom);      //
                writer.Write(magnify.cx);    // zoom factor
                writer.Write(magnify.cy);    // zoom factor
                writer.Write(posSymbols);	// position of the PSL symbols after the header in stream 

                for (int i = 0; i < 32; i++)
                {
                    writer.Write(reserved[i]);
                }
            }

			return stream.ToArray();
        }

        /// <summary>
        /// Call this before ToArray once the symbol block's position and size are known.
        /// </summary>
        public void UpdateSize(uint pos, uint size)
        {
            posSymbols = pos;
            totalSize  = size;
        }

        /// <summary>
        /// Values above int.MaxValue wrap to negative in this cast.
        /// </summary>
        public int GetPosSymbols() { return (int)posSymbols; }
        public int GetTotalSize() { return (int)totalSize; }
    }
}
