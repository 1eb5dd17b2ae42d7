/*
 * Reads and writes a binary file through one BinaryReader or BinaryWriter at a time, and builds
 * and parses the fixed-column text lines used as device and file comments. Every open method
 * closes whatever stream is open first, so reading and writing never overlap: readPascalString,
 * setFilePos and rewind open for reading on demand, while writePascalString and writeBytes open
 * for writing on demand, which truncates the file. Writes dispatch on the runtime type name of the
 * value to a per-type writer whose field order mirrors the matching readBytes overload.
 * addChecksum appends a 32-bit byte sum as two 16-bit words, and checksum recomputes that sum over
 * all but the last four bytes and accepts either word order. makeDeviceComment and makeFileComment
 * place fields at the same column offsets that splitDeviceComment and splitFileComment read back.
 */
using IEC103DotNetDriver.SR;
using System;
using static IEC103DotNetDriver.Parameters;
using static IEC103DotNetDriver.Module.NativeMethods;
using System.IO;
using System.Text;
using DWORD = System.UInt32;
using UWORD = System.UInt16;

namespace IEC103DotNetDriver.Module
{
    /// <summary>
    /// Holds at most one open stream at a time, and needs a file name from the constructor or
    /// setFileName before any open call.
    /// </summary>
    public class CBinFile
    {
        /// <summary>
        /// Fills the unused tail of the char-array buffers and marks where text ends; trimLeft and
        /// trimRight strip it along with blanks.
        /// </summary>
        public const char paddingChar = '\0';


        /// <summary>
        /// Characters removed by trimLeft and trimRight: a blank and paddingChar, so fixed-width
        /// fields lose both blank and null padding.
        /// </summary>
        static public readonly char[] trimmingTable = new char[] { ' ', paddingChar };

        /// <summary>
        /// Open reader, or null; while it is non-null a read session is active and getFileError
        /// returns false.
        /// </summary>
        BinaryReader m_fpBin;

        /// <summary>
        /// Open writer, or null; set by openFileWrite and released by closeFile.
        /// </summary>
        BinaryWriter m_fpBinWriter;

        /// <summary>
        /// Path handed to File.Open by every open call; it stays empty after the parameterless
        /// constructor until setFileName is called.
        /// </summary>
        internal string m_szFileName;

        char[] m_szComment = new char[256];

        public CBinFile(string szFileName)
        {
            m_szFileName = szFileName;
            m_fpBin = null;
        }

        public CBinFile()
            : this(string.Empty) { }

        /// <summary>
        /// Parses a line built by makeDeviceComment by taking each field from a fixed column range:
        /// szDatenRev 12-17, szKlasse1 30, szKlasse2 35, szAdr 47, szArchivUhrzeit 60,
        /// szArchivDatum 70, szGeraeteTyp 80, szBasisDMI 87, szHersteller 91 and szDModStructRev
        /// 100. A null output array skips that field, and when wLaenge is below a field's end
        /// column that array is cleared to all nulls instead of filled.
        /// </summary>
        internal void splitDeviceComment(char[] szZeile,
                                      ref char[] szDatenRev,
                                      ref char[] szKlasse1,
                                      ref char[] szKlasse2,
                                      ref char[] szAdr,
                                      ref char[] szArchivUhrzeit,
                                      ref char[] szArchivDatum,
                                      ref char[] szGeraeteTyp,
                                      ref char[] szBasisDMI,
                                      ref char[] szHersteller,
                                      ref char[] szDModStructRev,
                                      ref char[] szDatenRev7bb)
        {
            // Fields are read from a private copy of at most BUFLEN characters with a terminator
            // in the last slot, so every column index below stays inside a buffer of known size.
            char[] zeile = new char[BUFLEN + 1];

            int wLaenge;

            strncpy(zeile, szZeile, BUFLEN);
            zeile[BUFLEN] = paddingChar;
            // wLaenge is the length of this copy buffer; each field below compares it with the end
            // column of that field.
            wLaenge = zeile.Length;

            // Cleared first so the suffix reads as empty whenever none is found below.
            if (szDatenRev7bb != null)
            {
                szDatenRev7bb[0] = paddingChar;
            }
            if (szDatenRev != null)
            {
                if (wLaenge < 17)
                {
                    Array.Clear(szDatenRev, 0, szDatenRev.Length);
                }
                else
                {
                    // Takes the six revision columns, which makeDeviceComment writes
                    // right-aligned, e.g. "003.05" or " 003.5"; trimming removes the leading blank
                    // so the dot ends up at index 3.
                    strncpy(szDatenRev, 0, zeile, 12, 6);
                    szDatenRev[6] = '\0';
                    trimLeft(ref szDatenRev);
                    trimRight(ref szDatenRev);

                    // Splits off a one- or two-digit suffix after the dot: "003.05" gives "05",
                    // while "003.5" gives "5" because index 5 is then not a digit.
                    if (szDatenRev7bb != null)
                    {
                        szDatenRev7bb[0] = '\0';
                        if ((szDatenRev[3] == '.') && (szDatenRev[4] >= '0') && (szDatenRev[4] <= '9'))
                        {
                            szDatenRev7bb[0] = szDatenRev[4];
                            szDatenRev7bb[1] = '\0';
                            if ((szDatenRev[5] >= '0') && (szDatenRev[5] <= '9'))
                            {
                                szDatenRev7bb[1] = szDatenRev[5];
                                szDatenRev7bb[2] = '\0';
                            }
                        }
                    }

                    // Cuts the revision to its first three characters, so "003.05" leaves "003"
                    // whether or not the suffix was requested.
                    szDatenRev[3] = '\0';
                    szDatenRev[4] = '\0';
                    szDatenRev[5] = '\0';
                }
            }
            if (szKlasse1 != null)
            {
                if (wLaenge < 33)
                {
                    Array.Clear(szKlasse1, 0, szKlasse1.Length);
                }
                else
                {
                    // Four class characters at columns 30-33, copied without trimming, so any
                    // padding is kept.
                    Array.Copy(zeile, 30, szKlasse1, 0, 4);
                    szKlasse1[4] = '\0';
                }
            }
            if (szKlasse2 != null)
            {
                if (wLaenge < 38)
                {
                    Array.Clear(szKlasse2, 0, szKlasse2.Length);

                }
                else
                {
                    // The second class field starts at 35, one separator column after the first.
                    Array.Copy(zeile, 35, szKlasse2, 0, 4);
                    szKlasse2[4] = '\0';
                }
            }
            if (szAdr != null)
            {
                if (wLaenge < 49)
                {
                    Array.Clear(szAdr, 0, szAdr.Length);

                }
                else
                {
                    // Three address characters at 47-49; leading blanks are stripped.
                    Array.Copy(zeile, 47, szAdr, 0, 3);
                    szAdr[3] = '\0';
                    trimLeft(ref szAdr);
                }
            }
            if (szArchivUhrzeit != null)
            {
                if (wLaenge < 67)
                {
                    Array.Clear(szArchivUhrzeit, 0, szArchivUhrzeit.Length);
                }
                else
                {
                    // Eight time characters at 60-67, with trailing blanks removed.
                    Array.Copy(zeile, 60, szArchivUhrzeit, 0, 8);
                    szArchivUhrzeit[8] = '\0';
                    trimRight(ref szArchivUhrzeit);
                }
            }
            if (szArchivDatum != null)
            {
                if (wLaenge < 77)
                {
                    Array.Clear(szArchivDatum, 0, szArchivDatum.Length);
                }
                else
                {
                    // Ten date columns at 70-79; a shorter date such as dd.MM.yy leaves trailing
                    // blanks that trimRight drops.
                    Array.Copy(zeile, 70, szArchivDatum, 0, 10);
                    szArchivDatum[10] = '\0';
                    trimRight(ref szArchivDatum);
                }
            }
            if (szGeraeteTyp != null)
            {
                if (wLaenge < 85)
                {
                    Array.Clear(szGeraeteTyp, 0, szGeraeteTyp.Length);
                }
                else
                {
                    // Six device-type columns at 80-85, written left-aligned, so only trailing
                    // blanks are removed.
                    strncpy(szGeraeteTyp, 0, zeile, 80, 6);
                    szGeraeteTyp[6] = '\0';
                    trimRight(ref szGeraeteTyp);
                }
            }
            if (szBasisDMI != null)
            {
                if (wLaenge < 89)
                {
                    Array.Clear(szBasisDMI, 0, szBasisDMI.Length);
                }
                else
                {
                    // Three columns at 87-89, copied as they are.
                    Array.Copy(zeile, 87, szBasisDMI, 0, 3);
                    szBasisDMI[3] = '\0';
                }
            }

            if (szHersteller != null)
            {
                if (wLaenge < 98)
                {
                    Array.Clear(szHersteller, 0, szHersteller.Length);
                }
                else
                {
                    // Eight manufacturer columns at 91-98, trimmed on both sides.
                    Array.Copy(zeile, 91, szHersteller, 0, 8);
                    szHersteller[8] = '\0';
                    trimLeft(ref szHersteller);
                    trimRight(ref szHersteller);
                }
            }
            if (szDModStructRev != null)
            {
                if (wLaenge < 102)
                {
                    Array.Clear(szDModStructRev, 0, (szDModStructRev.Length));
                }
                else
                {
                    // Three columns at 100-102, which makeDeviceComment fills after a blank only
                    // when szDModRev is set.
                    strncpy(szDModStructRev, 0, zeile, 100, 3);
                    szDModStructRev[3] = '\0';
                }
            }
        }
        /// <summary>
        /// Same split without the revision suffix: passing a null suffix array skips that branch,
        /// and the revision is still cut to three characters.
        /// </summary>
        internal void splitDeviceComment(char[] szZeile,
                                       ref char[] szDatenRev,
                                       ref char[] szKlasse1,
                                       ref char[] szKlasse2,
                                       ref char[] szAdr,
                                       ref char[] szArchivUhrzeit,
                                       ref char[] szArchivDatum,
                                       ref char[] szGeraeteTyp,
                                       ref char[] szBasisDMI,
                                       ref char[] szHersteller,
                                       ref char[] szDModStructRev)
        {
            char[] szDatenRev7bb = null;
            splitDeviceComment(szZeile,
                                      ref szDatenRev,
                                      ref szKlasse1,
                                      ref szKlasse2,
                                      ref szAdr,
                                      ref szArchivUhrzeit,
                                      ref szArchivDatum,
                                      ref szGeraeteTyp,
                                      ref szBasisDMI,
                                      ref szHersteller,
                                      ref szDModStructRev,
                                      ref szDatenRev7bb);
        }

        /// <summary>
        /// Applies the shared trimming table and padding character to the start of the array.
        /// </summary>
        private void trimLeft(ref char[] szString)
        {
            NativeMethods.trimLeft(ref szString, trimmingTable, paddingChar);
        }

        /// <summary>
        /// Applies the shared trimming table and padding character to the end of the array.
        /// </summary>
        private void trimRight(ref char[] szString)
        {
            NativeMethods.trimRight(ref szString, trimmingTable, paddingChar);
        }

        /// <summary>
        /// Parses a line built by makeFileComment: revision at columns 5-8, creation time 11-18,
        /// creation date 21-30, extended revision 32-35, and a country field taken from 39-46. As
        /// in splitDeviceComment, a null output skips its field and a field ending beyond wLaenge
        /// is cleared.
        /// </summary>
        internal void splitFileComment(char[] szZeile,
                                ref char[] szRev,
                                ref char[] szErstUhrzeit,
                                ref char[] szErstDatum,
                                ref char[] szExtRev,
                                ref char[] szLand)
        {
            char[] zeile = new char[BUFLEN + 1];
            char[] buf = new char[SHORTBUFLEN + 1];

            int wLaenge;

            strncpy(zeile, szZeile, BUFLEN);
            zeile[BUFLEN] = '\0';
            wLaenge = zeile.Length;
            if (szRev != null)
            {
                if (wLaenge < 4 + 4)
                {
                    Array.Clear(szRev, 0, szRev.Length);
                }
                else
                {
                    Array.Copy(zeile, 5, szRev, 0, 4);
                    szRev[4] = '\0';
                }
            }
            if (szErstUhrzeit != null)
            {
                if (wLaenge < 6 + 12)
                {
                    Array.Clear(szErstUhrzeit, 0, szErstUhrzeit.Length);
                }
                else
                {
                    Array.Copy(zeile, 11, szErstUhrzeit, 0, 8);
                    szErstUhrzeit[8] = '\0';
                }
            }
            if (szErstDatum != null)
            {
                if (wLaenge < 6 + 8 + 14)
                {
                    Array.Clear(szErstDatum, 0, szErstDatum.Length);
                }
                else
                {
                    // Copies ten date columns; makeFileComment writes only eight, so trimRight
                    // removes the two blanks that follow.
                    Array.Copy(zeile, 21, szErstDatum, 0, 10);
                    szErstDatum[10] = '\0';
                    trimRight(ref szErstDatum);
                }
            }
            if (szExtRev != null)
            {
                if (wLaenge < 6 + 8 + 10 + 11)
                {
                    Array.Clear(szExtRev, 0, szExtRev.Length);
                }
                else
                {
                    Array.Copy(zeile, 32, szExtRev, 0, 4);
                    szExtRev[4] = '\0';
                }
            }

            if (szLand != null)
            {
                if (wLaenge < 42)
                {
                    Array.Clear(szLand, 0, szLand.Length);
                    // Returning early skips nothing, because this is the last field handled.
                    return;
                }

                // Reads eight columns from 39 and trims them, then keeps the first three
                // characters, so columns holding "  123 XY" give "123".
                strncpy(buf, 0, zeile, 39, 8);
                if (zeile[42] == ' ')
                {
                    strncpy(buf, 0, zeile, 39, 8);
                }

                trimLeft(ref buf);
                trimRight(ref buf);

                strncpy(szLand, buf, 3);

                szLand[3] = '\0';
            }
        }
        /// <summary>
        /// Opens m_szFileName for reading at position 0 after closing any open stream; exceptions
        /// thrown by File.Open reach the caller.
        /// </summary>
        internal int openFileRead()
        {
            closeFile();
            m_fpBin = new BinaryReader(System.IO.File.Open(m_szFileName, FileMode.Open, FileAccess.Read), Encoding.GetEncoding(0));
            if (m_fpBin == null)
            {
                return -1;
            }
            return 0;
        }
        /// <summary>
        /// Releases both streams and nulls their fields; with nothing open it does nothing, and
        /// every open method relies on it so that at most one stream is alive.
        /// </summary>
        internal void closeFile()
        {
            if (m_fpBin != null)
            {
                m_fpBin.Close();
                m_fpBin = null;
            }
            if (m_fpBinWriter != null)
            {
                m_fpBinWriter.Close();
                m_fpBinWriter = null;
            }
        }
        // 0 -> ok, -1 -> open Error, -2 -> checksumError
        internal int checksum()
        {
            // Any open stream is closed up front, because getFileSize and openFileRead reopen the
            // file anyway and the caller's position is lost.
            closeFile();
            DWORD dwChecksum = 0;
            byte wByte;
            UWORD uwChecksumTabSys, uwChecksum;

            long wLen, wPos;

            // The size is measured before reopening; the last four bytes hold the stored checksum
            // and are left out of the sum.
            wLen = getFileSize();

            if (openFileRead() != 0
                )
            {
                return -1;
            }

            dwChecksum = 0;
            wPos = 0;
            // Adds every byte before the trailer into a 32-bit sum that wraps on overflow unless
            // overflow checking is enabled; for a 10-byte file the loop reads bytes 0-5 and leaves
            // the stream at the trailer.
            while (wPos < wLen - 4)
            {
                wByte = m_fpBin.ReadByte();
                dwChecksum += wByte;
                wPos++;
            }
            // Trailer words are taken in file order: the first goes to uwChecksumTabSys and the
            // second to uwChecksum, each read as a little-endian 16-bit value.
            fread(out uwChecksumTabSys, 2, 1, m_fpBin);
            fread(out uwChecksum, 2, 1, m_fpBin);

            closeFile();

            // The first test matches the trailer addChecksum(false) writes (LOWORD word first,
            // then HIWORD); the second matches the default addChecksum(true) order (HIWORD first,
            // then LOWORD).
            if ((HIWORD(dwChecksum) == uwChecksum) && (LOWORD(dwChecksum) == uwChecksumTabSys))
            {
                return 0;
            }
            else if ((HIWORD(dwChecksum) == uwChecksumTabSys) && (LOWORD(dwChecksum) == uwChecksum))
            {
                return 0;
            }
            // -2 means the file opened but neither word order matched; -1 above means opening
            // failed.
            return -2;
        }

        /// <summary>
        /// Reads one 16-bit value; the size and count arguments are ignored and 2 is always
        /// returned.
        /// </summary>
        private int fread(out ushort var, int p, int p_2, BinaryReader m_fpBin)
        {
            var = m_fpBin.ReadUInt16();
            return 2;
        }
        /// <summary>
        /// Returns 0 without reading when no reader is open, which readPascalString treats as
        /// failure; ReadByte throws at end of stream.
        /// </summary>
        private int fread(out byte var, int p, int p_2, BinaryReader m_fpBin)
        {
            if (m_fpBin == null)
            {
                var = 0;
                return 0;
            }
            else
            {
                var = m_fpBin.ReadByte();
                return 1;
            }
        }

        /// <summary>
        /// Reads bSize bytes, decodes them with the code page 0 encoding into szString and clears
        /// the rest. Returns 0 when bSize exceeds the target length, otherwise the byte count of
        /// the re-encoded text, which readPascalString compares with bSize.
        /// </summary>
        private int fread(ref char[] szString, int p, byte bSize, BinaryReader stream)
        {
            if ((stream == null) || (bSize > szString.Length))
            {
                return 0;
            }

            char[] szDummy = null;
            byte[] ptrBytes = stream.ReadBytes(bSize);
            szDummy = Encoding.GetEncoding(0).GetString(ptrBytes).ToCharArray();
            Array.Copy(szDummy, szString, szDummy.Length);
            if (szString.Length > szDummy.Length)
                Array.Clear(szString, szDummy.Length, szString.Length - bSize);
            return Encoding.GetEncoding(0).GetBytes(szDummy).Length;
        }

        /// <summary>
        /// Opens and closes the file to read its length, so a call also closes any stream the
        /// caller had open; returns -1 if opening reports failure.
        /// </summary>
        public long getFileSize()
        {
            if (openFileRead() != 0)
            {
                return -1;
            }

            var result = m_fpBin.BaseStream.Length;
            closeFile();

            return result;
        }
        /// <summary>
        /// Reads a length-prefixed string: one length byte, then that many bytes into szString. It
        /// opens the file on first use and otherwise continues from the current position, so
        /// repeated calls read consecutive strings; bytes 03 'A' 'B' 'C' give "ABC" and a return of
        /// 3, while a length beyond szString gives -1.
        /// </summary>
        internal int readPascalString(ref char[] szString)
        {

            if (m_fpBin == null)
            {
                if (openFileRead() != 0)
                {
                    return -1;
                }
            }
            byte bSize;
            int wLenRead = fread(out bSize, 1, 1, m_fpBin);
            if ((wLenRead != 1) || (bSize > 255))
            {
                return -1;
            }
            wLenRead = fread(ref szString, 1, bSize, m_fpBin);
            if (wLenRead != bSize)
            {
                return -1;
            }
            return wLenRead;
        }
        /// <summary>
        /// Only stores the name; an open stream stays bound to the previous file until closeFile or
        /// the next open call.
        /// </summary>
        internal void setFileName(string szFileName)
        {
            m_szFileName = szFileName;
        }
        internal void setFileName(char[] name)
        {
            setFileName(TrimEndNullChar(name));
        }
        /// <summary>
        /// Reads one byte and returns 0, or returns -1 with ptr = 0 on any exception, including end
        /// of stream; addChecksum loops on this until it returns -1.
        /// </summary>
        internal int readBytes(out byte ptr)
        {
            int result = 0;
            try
            {
                ptr = m_fpBin.ReadByte();

            }
            catch (Exception ex)
            {
                result = -1;
                ptr = 0;
            }
            return result;
        }
        /// <summary>
        /// The size argument is ignored; exactly one byte is read.
        /// </summary>
        internal int readBytes(out byte ptr, int size)
        {
            return readBytes(out ptr);
        }

        /// <summary>
        /// Reads one little-endian 16-bit value with the same 0 or -1 result convention.
        /// </summary>
        internal int readBytes(out ushort ptr)
        {
            int result = 0;
            try
            {
                ptr = m_fpBin.ReadUInt16();

            }
            catch (Exception ex)
            {
                result = -1;
                ptr = 0;
            }
            return result;

        }
        /// <summary>
        /// bytesToRead is ignored; one 16-bit value is read.
        /// </summary>
        internal int readBytes(out ushort ptr, int bytesToRead)
        {
            return readBytes(out ptr);
        }

        /// <summary>
        /// Reads a TDatenart1000 record in the field order WriteType writes it: 16 fixed bytes
        /// (1+4+1+2+1+1+2+2+2), then telefonnummer. sizeInBytes caps the total, so with sizeInBytes
        /// 30 and a 20-element telefonnummer only 14 bytes are read into it and the remaining
        /// elements keep their initial content.
        /// </summary>
        internal void readBytes(out TDatenart1000 nTab, int sizeInBytes)
        {
            nTab = new TDatenart1000();
            int numRead = 0;
            nTab.schnittstelle = m_fpBin.ReadByte(); numRead++;
            nTab.baudrate = m_fpBin.ReadUInt32(); numRead += 4;
            nTab.parity = m_fpBin.ReadByte(); numRead++;
            nTab.delay = m_fpBin.ReadUInt16(); numRead += 2;
            nTab.adresseStation = m_fpBin.ReadByte(); numRead++;
            nTab.adresseGeraet = m_fpBin.ReadByte(); numRead++;
            nTab.kennungStation = m_fpBin.ReadUInt16(); numRead += 2;
            nTab.kennungAbzweig = m_fpBin.ReadUInt16(); numRead += 2;
            nTab.kennungGeraet = m_fpBin.ReadUInt16(); numRead += 2;
            int numToRead = (numRead + nTab.telefonnummer.Length) > sizeInBytes ? sizeInBytes - numRead : nTab.telefonnummer.Length;
            var readData = m_fpBin.ReadBytes(numToRead);
            numRead += numToRead;
            Array.Copy(readData, nTab.telefonnummer, numToRead);
        }
        /// <summary>
        /// Allocates exactly elementsNum bytes and fills them from the current position; when the
        /// read throws, the called overload sets nTab to null.
        /// </summary>
        internal void readBytes(out byte[] nTab, uint elementsNum)
        {
            nTab = new byte[elementsNum];
            readBytes(ref nTab, (int)elementsNum);
        }
        /// <summary>
        /// Reads counter bytes and passes them to memcpy into ptr; on any exception ptr becomes
        /// null and -1 is returned, so callers must check the result before using the array.
        /// </summary>
        internal int readBytes(ref char[] ptr, int counter)
        {
            int result = 0;

            try
            {
                var read = m_fpBin.ReadBytes(counter);
                memcpy(ptr, read);
            }
            catch (Exception ex)
            {
                result = -1;
                ptr = null;
            }
            return result;
        }
        /// <summary>
        /// Same as the int overload but takes a UWORD record length.
        /// </summary>
        internal int readBytes(ref byte[] ptr, UWORD wLenRec)
        {
            int result = 0;

            try
            {
                var read = m_fpBin.ReadBytes(wLenRec);
                memcpy(ptr, read);
            }
            catch (Exception ex)
            {
                result = -1;
                ptr = null;
            }
            return result;
        }
        internal int readBytes(ref byte[] ptr, int wLenRec)
        {
            int result = 0;

            try
            {
                var read = m_fpBin.ReadBytes(wLenRec);
                memcpy(ptr, read);
            }
            catch (Exception ex)
            {
                result = -1;
                ptr = null;
            }
            return result;
        }

        /// <summary>
        /// Reads five bytes (vobX, vobY, a 16-bit wert, undef) in the order WriteType(TDatenart2)
        /// writes them; sizeInBytes does not change how much is read.
        /// </summary>
        internal void readBytes(out TDatenart2 nTab, int sizeInBytes)
        {
            nTab = new TDatenart2();
            int numRead = 0;

            nTab.vobX = m_fpBin.ReadByte(); numRead++;
            nTab.vobY = m_fpBin.ReadByte(); numRead++;
            nTab.wert = m_fpBin.ReadUInt16(); numRead += 2;
            nTab.undef = m_fpBin.ReadByte(); ;
        }
        /// <summary>
        /// Reads seven bytes (vobX, vobY, a 32-bit signed wert, undef) in the order
        /// WriteType(TDatenart5) writes them.
        /// </summary>
        internal void readBytes(out TDatenart5 nTab, int sizeInBytes)
        {
            nTab = new TDatenart5();
            int numRead = 0;

            nTab.vobX = m_fpBin.ReadByte(); numRead++;
            nTab.vobY = m_fpBin.ReadByte(); numRead++;
            nTab.wert = m_fpBin.ReadInt32(); numRead += 4;
            nTab.undef = m_fpBin.ReadByte(); ;
        }
        /// <summary>
        /// Reads four single bytes in the order vobX, vobY, undef, anz, the same order
        /// WriteType(TDatenart100Kopf) uses.
        /// </summary>
        internal void readBytes(out TDatenart100Kopf nTab, int sizeInBytes)
        {
            nTab = new TDatenart100Kopf();
            int numRead = 0;

            nTab.vobX = m_fpBin.ReadByte(); numRead++;
            nTab.vobY = m_fpBin.ReadByte(); numRead++;
            nTab.undef = m_fpBin.ReadByte(); numRead++;
            nTab.anz = m_fpBin.ReadByte();
        }
        /// <summary>
        /// Reads three bytes: op, then a 16-bit wert.
        /// </summary>
        internal void readBytes(out TDatenart100Verkn nTab, int sizeInBytes)
        {
            nTab = new TDatenart100Verkn();
            int numRead = 0;
            nTab.op = m_fpBin.ReadByte(); numRead++;
            nTab.wert = m_fpBin.ReadUInt16();
        }
        /// <summary>
        /// Reads three single-byte fields and then as many bytes as nTab.text already holds,
        /// decoding them and padding with blanks to that length; a 40-element text consumes 43
        /// bytes. sizeInBytes does not change how much is read.
        /// </summary>
        internal void readBytes(out TDatenart200 nTab, ushort sizeInBytes)
        {
            nTab = new TDatenart200();
            int numRead = 0;
            nTab.vobX = m_fpBin.ReadByte(); numRead++;
            nTab.vobY = m_fpBin.ReadByte(); numRead++;
            nTab.undef = m_fpBin.ReadByte(); numRead++;
            nTab.text = Encoding.GetEncoding(0).GetString(m_fpBin.ReadBytes(nTab.text.Length)).PadRight(nTab.text.Length).ToCharArray();
            int toAdd = sizeInBytes - nTab.text.Length;
        }

        /// <summary>
        /// Seeks relative to the current position, not from the start, opening the file for reading
        /// if nothing is open. An offset of 0 returns 0 without touching the stream, so that result
        /// is not the current position.
        /// </summary>
        internal long setFilePos(int offset)
        {
            if (offset == 0L)
            {
                return 0L;
            }

            if (m_fpBin == null && openFileRead() != 0)
            {
                return -1L;
            }

            return m_fpBin.BaseStream.Seek(offset, SeekOrigin.Current);
        }
        /// <summary>
        /// True whenever no reader is open, which includes after closeFile and while only a writer
        /// is open.
        /// </summary>
        internal bool getFileError()
        {
            return m_fpBin == null ? true : false;
        }
        /// <summary>
        /// Needs an open reader; with none, accessing m_fpBin throws.
        /// </summary>
        internal long getFilePos()
        {
            return m_fpBin.BaseStream.Position;
        }
        /// <summary>
        /// Closes any stream and opens with FileMode.Create, which truncates an existing file, so
        /// every write session starts from an empty file.
        /// </summary>
        internal int openFileWrite()
        {
            closeFile();

            m_fpBinWriter = new BinaryWriter(System.IO.File.Open(m_szFileName, FileMode.Create), Encoding.GetEncoding(0));
            if (m_fpBinWriter == null)
            {
                return -1;
            }
            return 0;
        }
        // -1 -> write error 
        internal int writePascalString(char[] szString)
        {
            // Opens for writing on first use, which truncates the file; later calls in the same
            // session write after the earlier ones.
            if (m_fpBinWriter == null)
            {
                if (openFileWrite() != 0)
                {
                    return -1;
                }
            }
            // The length byte is the encoded byte count of the text after TrimEndNullChar; a count
            // above 255 wraps when cast unless overflow checking is on, e.g. 300 becomes 44.
            byte bSize = (byte)Encoding.GetEncoding(0).GetBytes(TrimEndNullChar(szString)).Length;
            int wLenWrite = fwrite(bSize, 1, 1, m_fpBinWriter);
            // Writes the first bSize encoded bytes; fwrite returns bSize only if no exception
            // occurred, so "ABC" writes 03 'A' 'B' 'C' and returns 3.
            wLenWrite = fwrite(szString, 1, bSize, m_fpBinWriter);
            if (wLenWrite != bSize)
            {
                return -1;
            }
            return wLenWrite;
        }
        /// <summary>
        /// Checks arguments and the runtime type before writing, and throws for null arguments or
        /// unsupported types; an exception during the write itself is swallowed and reported as 0
        /// written instead of count.
        /// </summary>
        private int fwrite(object buffer, int size, int count, BinaryWriter stream)
        {
            if (buffer == null)
            {
                throw new ArgumentNullException("The buffer argument is null.");
            }
            if (stream == null)
            {
                throw new ArgumentNullException("The stream argument is null.");
            }

            VerifySizeAndLength(buffer, size, count);

            int numWritten = 0;
            try
            {
                Write(stream, buffer, size, count);
                numWritten = count;
            }
            catch (Exception)
            {
            }

            return numWritten;
        }

        /// <summary>
        /// Accepts only the type names listed here and throws NotImplementedException otherwise.
        /// The list must stay in step with Write, and because the cases compare full type names,
        /// moving a record type to another namespace makes it unsupported.
        /// </summary>
        private void VerifySizeAndLength(object buffer, int size, int count)
        {

            switch (buffer.GetType().ToString())
            {
                case "System.Byte": break;
                case "System.Byte[]":
                    _ = (Byte[])buffer;
                    break;
                case "System.Int16": break;
                case "System.UInt16": break;
                case "System.Int32": break;
                case "System.UInt64": break;
                case "IEC103DotNetDriver.SR.TDatenart5": break;
                case "IEC103DotNetDriver.SR.TDatenart100Kopf": break;
                case "IEC103DotNetDriver.SR.TDatenart1000": break;
                case "IEC103DotNetDriver.SR.TDatenart100Verkn": break;
                case "IEC103DotNetDriver.SR.TDatenart2": break;
                case "IEC103DotNetDriver.SR.TDatenart200": break;
                case "IEC103DotNetDriver.SR.TTest": break;
                case "System.Char[]":
                    var stri = new string((char[])buffer).TrimEnd(paddingChar);
                    var ptr_str_size = Encoding.GetEncoding(0).GetBytes(stri).Length;
                    break;
                case "IEC103DotNetDriver.SR.TTempInfo":
                    var tt1 = (TTempInfo)buffer;
                    break;
                default:
                    throw new NotImplementedException($"Support for a type '{buffer.GetType().ToString()}' is not implemented.");
            }
        }

        /// <summary>
        /// Dispatches on the full runtime type name. Primitives use BinaryWriter's little-endian
        /// encoding; a Byte[] writes size * count bytes from index 0; a Char[] goes through
        /// TrimEndNullChar, is encoded with code page 0, and only its first count bytes are
        /// written.
        /// </summary>
        private void Write(BinaryWriter stream, object buffer, int size, int count)
        {
            switch (buffer.GetType().ToString())
            {
                case "System.Byte":
                    stream.Write((byte)buffer);
                    break;
                case "System.Byte[]":
                    _ = (Byte[])buffer;
                    stream.Write((Byte[])buffer, 0, size * count);
                    break;
                case "System.Char[]":
                    var str1 = TrimEndNullChar((char[])buffer).ToCharArray();
                    var bytes7 = Encoding.GetEncoding(0).GetBytes(str1);
                    stream.Write(bytes7, 0, count);
                    break;
                case "System.Int16":
                    stream.Write((short)buffer);
                    break;
                case "System.UInt16":
                    stream.Write((ushort)buffer);
                    break;
                case "System.Int32":
                    stream.Write((int)buffer);
                    break;
                case "System.UInt64":
                    stream.Write((ulong)buffer);
                    break;
                case "IEC103DotNetDriver.SR.TDatenart5":
                    WriteType(stream, buffer as TDatenart5);
                    break;
                case "IEC103DotNetDriver.SR.TDatenart100Kopf":
                    WriteType(stream, buffer as TDatenart100Kopf);
                    break;
                case "IEC103DotNetDriver.SR.TDatenart1000":
                    WriteType(stream, buffer as TDatenart1000);
                    break;
                case "IEC103DotNetDriver.SR.TDatenart100Verkn":
                    WriteType(stream, buffer as TDatenart100Verkn);
                    break;
                case "IEC103DotNetDriver.SR.TDatenart2":
                    WriteType(stream, buffer as TDatenart2);
                    break;
                case "IEC103DotNetDriver.SR.TDatenart200":
                    WriteType(stream, buffer as TDatenart200);
                    break;
                case "IEC103DotNetDriver.SR.TTempInfo":
                    WriteType(stream, buffer as TTempInfo);
                    break;
                case "IEC103DotNetDriver.SR.TTest":
                    WriteType(stream, buffer as TTest);
                    break;
                default:
                    throw new NotImplementedException($"Support for a type '{buffer.GetType().ToString()}' is not implemented.");
            }
        }

        /// <summary>
        /// Writes the fields in the order readBytes(out TDatenart1000, ...) reads them, with
        /// numWritten tallying the 16 fixed bytes before telefonnummer.
        /// </summary>
        private void WriteType(BinaryWriter stream, TDatenart1000 nTab)
        {
            if (stream == null || nTab == null)
            {
                throw new ArgumentNullException("The stream or nTab argument is null.");
            }

            int numWritten = 0;

            stream.Write(nTab.schnittstelle);
            numWritten++;
            stream.Write(nTab.baudrate);
            numWritten += sizeof(DWORD);
            stream.Write(nTab.parity);
            numWritten++;
            stream.Write(nTab.delay);
            numWritten += sizeof(UWORD);
            stream.Write(nTab.adresseStation);
            numWritten++;
            stream.Write(nTab.adresseGeraet);
            numWritten++;

            stream.Write(nTab.kennungStation);
            numWritten += sizeof(UWORD);
            stream.Write(nTab.kennungAbzweig);
            numWritten += sizeof(UWORD);
            stream.Write(nTab.kennungGeraet);
            numWritten += sizeof(UWORD);
            stream.Write(nTab.telefonnummer);
            var wLength = nTab.telefonnummer.Length;
        }
        /// <summary>
        /// Field order vobX, vobY, undef, anz matches readBytes(out TDatenart100Kopf, ...).
        /// </summary>
        private void WriteType(BinaryWriter stream, TDatenart100Kopf nTab)
        {
            if (stream == null || nTab == null)
            {
                throw new ArgumentNullException("The stream or nTab argument is null.");
            }

            int numWritten = 0;
            stream.Write(nTab.vobX);
            numWritten++;
            stream.Write(nTab.vobY);
            numWritten++;
            stream.Write(nTab.undef);
            numWritten++;
            stream.Write(nTab.anz);
        }
        /// <summary>
        /// Writes three byte fields and then the encoded text limited to text.Length bytes, which
        /// is how many bytes the matching readBytes overload consumes.
        /// </summary>
        private void WriteType(BinaryWriter stream, TDatenart200 nTab)
        {
            if (stream == null || nTab == null)
            {
                throw new ArgumentNullException("The stream or nTab argument is null.");
            }

            int numWritten = 0;
            stream.Write(nTab.vobX);
            numWritten++;
            stream.Write(nTab.vobY);
            numWritten++;
            stream.Write(nTab.undef);
            numWritten++;

            var beTxt = Encoding.GetEncoding(0).GetBytes(nTab.text);
            stream.Write(beTxt, 0, nTab.text.Length);
            var wLength = nTab.text.Length;
        }
        /// <summary>
        /// Writes op and then the 16-bit wert, matching readBytes(out TDatenart100Verkn, ...).
        /// </summary>
        private void WriteType(BinaryWriter stream, TDatenart100Verkn nTab)
        {
            if (stream == null || nTab == null)
            {
                throw new ArgumentNullException("The stream or nTab argument is null.");
            }

            int numWritten = 0;
            stream.Write(nTab.op);
            numWritten++;
            stream.Write(nTab.wert);
            numWritten += sizeof(UWORD);
        }
        /// <summary>
        /// Writes vobX, vobY, wert, undef, the order readBytes(out TDatenart5, ...) reads.
        /// </summary>
        private void WriteType(BinaryWriter stream, TDatenart5 nTab)
        {
            if (stream == null || nTab == null)
            {
                throw new ArgumentNullException("The stream or nTab argument is null.");
            }

            int numWritten = 0;
            stream.Write(nTab.vobX);
            numWritten++;
            stream.Write(nTab.vobY);
            numWritten++;
            stream.Write(nTab.wert);
            numWritten += sizeof(DWORD);
            stream.Write(nTab.undef);
        }
        /// <summary>
        /// Writes task, then str only when it is non-empty, using BinaryWriter's length-prefixed
        /// string form; for a null or empty str nothing follows task.
        /// </summary>
        private void WriteType(BinaryWriter stream, TTempInfo nTab)
        {
            if (stream == null || nTab == null)
            {
                throw new ArgumentNullException("The stream or nTab argument is null.");
            }

            int numWritten = 0;
            stream.Write(nTab.task);
            numWritten++;
            if (!string.IsNullOrEmpty(nTab.str))
            {
                stream.Write(nTab.str);
                numWritten += nTab.str.Length;
            }
        }
        /// <summary>
        /// Writes c and then i, in that fixed order.
        /// </summary>
        private void WriteType(BinaryWriter stream, TTest nTab)
        {
            if (stream == null || nTab == null)
            {
                throw new ArgumentNullException("The stream or nTab argument is null.");
            }
            int numWritten = 0;
            stream.Write(nTab.c);
            numWritten++;
            stream.Write(nTab.i);
            numWritten += sizeof(int);

        }
        /// <summary>
        /// Writes vobX, vobY, the 16-bit wert and undef, the order readBytes(out TDatenart2, ...)
        /// reads.
        /// </summary>
        private void WriteType(BinaryWriter stream, TDatenart2 nTab)
        {
            if (stream == null || nTab == null)
            {
                throw new ArgumentNullException("The stream or nTab argument is null.");
            }

            int numWritten = 0;
            stream.Write(nTab.vobX);
            numWritten++;
            stream.Write(nTab.vobY);
            numWritten++;
            stream.Write(nTab.wert);
            numWritten += sizeof(UWORD);
            stream.Write(nTab.undef);
        }
        /// <summary>
        /// Writes one value through fwrite with size anz and count 1, opening the file for writing
        /// on first use. Returns 0 on success and -1 when opening fails or the write threw; anz
        /// sets the byte count only for a Byte[], and primitives and record types ignore it.
        /// </summary>
        internal int writeBytes(object ptr, int anz)
        {
            if (m_fpBinWriter == null)
            {
                if (openFileWrite() != 0)
                {
                    return -1;
                }
            }
            if (fwrite(ptr, anz, 1, m_fpBinWriter) != 1)
            {
                return -1;
            }
            return 0;
        }

        /// <summary>
        /// The default layout writes the high half of the sum first.
        /// </summary>
        internal int addChecksum()
        {
            return addChecksum(true);
        }
        /// <summary>
        /// Rereads the whole file, sums every byte into a 32-bit value and appends two 16-bit words
        /// holding its halves. It must run after all content is written, because it closes open
        /// streams first and bytes added later are not covered; checksum accepts either order that
        /// bHighLow selects.
        /// </summary>
        internal int addChecksum(bool bHighLow)
        {
            closeFile();

            if (openFileRead() != 0)
            {
                return -1;
            }

            byte wByte;
            UWORD uwChecksumTabSys = 0, uwChecksum = 0;
            DWORD dwChecksum = 0;
            // Keeps adding bytes until readBytes reports -1, which happens at end of stream.
            while (readBytes(out wByte, 1) == 0)
            {
                dwChecksum += wByte;
            }
            closeFile();

            // Reopens in append mode so the two words land after the summed content.
            BinaryWriter fp = new BinaryWriter(System.IO.File.Open(m_szFileName, FileMode.Append), Encoding.GetEncoding(0));
            if (fp == null)
            {
                return -2;
            }
            if (bHighLow)
            {
                uwChecksumTabSys = LOWORD(dwChecksum);
                uwChecksum = HIWORD(dwChecksum);
            }
            else
            {
                uwChecksum = LOWORD(dwChecksum);
                uwChecksumTabSys = HIWORD(dwChecksum);
            }
            // uwChecksum is written first, so bHighLow decides which half leads the trailer.
            fwrite(uwChecksum, 2, 1, fp);
            fwrite(uwChecksumTabSys, 2, 1, fp);
            fclose(fp);
            return 0;
        }

        /// <summary>
        /// Moves to the start of the file for reading; if nothing is open it opens the file, which
        /// already starts at position 0.
        /// </summary>
        internal void rewind()
        {
            if (m_fpBin == null)
                openFileRead();
            else
                m_fpBin.BaseStream.Position = 0;
        }

        /// <summary>
        /// Replaces the caller's array with the current local time as HH:mm:ss, eight characters.
        /// </summary>
        internal void getSystemTime(ref char[] szTime)
        {
            szTime = DateTime.Now.ToString("HH:mm:ss").ToCharArray();
        }
        /// <summary>
        /// Produces the current date as dd.MM.yy: the year minus 1900 is reduced below 100, so an
        /// offset of 124 gives 24, and years before 1900 give 00.
        /// </summary>
        internal void getSystemDate(ref char[] szDate)
        {
            int wJahr;
            var dt = System.DateTime.Today;
            wJahr = dt.Year - (int)1900;
            if (wJahr < 0)
                wJahr = 0;
            while (wJahr >= 100)
                wJahr -= 100;
            szDate = string.Format("{0:00}.{1:00}.{2:00}", dt.Day, dt.Month, wJahr).ToCharArray();
        }
        /// <summary>
        /// Same line without a revision suffix.
        /// </summary>
        internal void makeDeviceComment(char[] szDatenRev,
                                      char[] szKlasse1,
                                      char[] szKlasse2,
                                      char[] szAdr,
                                      string szArchivUhrzeit,
                                      string szArchivDatum,
                                      char[] szGeraeteTyp,
                                      char[] szBasisDMI,
                                      char[] szHersteller,
                                      char[] szDModRev,
                                      ref char[] szZeile)
        {
            makeDeviceComment(szDatenRev, szKlasse1, szKlasse2, szAdr, szArchivUhrzeit, szArchivDatum, szGeraeteTyp, szBasisDMI, szHersteller, szDModRev, ref szZeile, null);
        }
        /// <summary>
        /// Builds a device comment line from its fields, the inverse of splitDeviceComment. A field
        /// whose first character is 0 falls back to zeros, the current system time or date, a blank
        /// device type or szHERSTELLER_GERAET; szDModRev is appended only when set.
        /// </summary>
        internal void makeDeviceComment(char[] szDatenRev,
                                      char[] szKlasse1,
                                      char[] szKlasse2,
                                      char[] szAdr,
                                      string szArchivUhrzeit,
                                      string szArchivDatum,
                                      char[] szGeraeteTyp,
                                      char[] szBasisDMI,
                                      char[] szHersteller,
                                      char[] szDModRev,
                                      ref char[] szZeile,
                                      char[] szDatenRev7bb)
        {
            char[] p1 = new char[SHORTBUFLEN];
            char[] p2 = new char[SHORTBUFLEN];
            char[] p3 = new char[SHORTBUFLEN];
            char[] p4 = new char[SHORTBUFLEN];
            char[] p5 = new char[SHORTBUFLEN];
            char[] p6 = new char[SHORTBUFLEN];
            char[] p7 = new char[SHORTBUFLEN];
            char[] p8 = new char[SHORTBUFLEN];
            char[] buf = new char[SHORTBUFLEN];
            char[] hersteller = new char[SHORTBUFLEN];
            char[] DModRev = new char[SHORTBUFLEN];

            int wI;

            strcpy(szZeile, "");

            if (szDatenRev[0] == 0)
            {
                sprintf(ref p1, "%3s", "000");
            }
            else
            {
                sprintf(ref p1, "%3s", szDatenRev);
            }

            // A suffix such as "05" turns "003" into "003.05"; a one-character "5" gives "003.5",
            // because the 00 format has no effect on a string argument.
            if (szDatenRev7bb != null)
            {
                if (szDatenRev7bb[0] != 0)
                {
                    p1 = string.Format("{0}.{1:00}", new string(p1), new string(szDatenRev7bb)).ToCharArray();
                }

            }

            // Right-aligns the revision in six columns, e.g. "003.5" becomes " 003.5", so the
            // later columns keep their offsets.
            if (strlen(p1) < 6)
            {
                var tmp = TrimEndNullChar(p1);
                while (tmp.Length < 6)
                    tmp = " " + tmp;
                sprintf(ref p1, "%s", tmp);
            }

            if (szKlasse1[0] == 0)
            {
                sprintf(ref p2, "%4s", "0000");
            }
            else
            {
                sprintf(ref p2, "%4s", szKlasse1);
            }
            if (szKlasse2[0] == 0)
            {
                sprintf(ref p3, "%4s", "0000");
            }
            else
            {
                sprintf(ref p3, "%4s", szKlasse2);
            }
            if (szAdr[0] == 0)
            {
                sprintf(ref p4, "%03s", "000");
            }
            else
            {
                sprintf(ref p4, "%03s", szAdr);
            }
            // An empty date falls back to the dd.MM.yy system date and a ten-character date is
            // used as is; the loop below pads anything shorter to ten columns.
            if (string.IsNullOrEmpty(szArchivDatum))
            {
                getSystemDate(ref p6);
            }
            else
            {
                if (strlen(szArchivDatum) == 10)
                {
                    sprintf(ref p6, "%s", szArchivDatum);
                }
                else
                {
                    sprintf(ref p6, "%-6s", szArchivDatum);
                }
            }
            while (strlen(p6) < 10)
            {
                sprintf(ref p6, "%s ", p6);
            }

            // An empty time falls back to the eight-character HH:mm:ss system time.
            if (string.IsNullOrEmpty(szArchivUhrzeit))
            {
                getSystemTime(ref p5);
            }
            else
            {
                sprintf(ref p5, "%-6s", szArchivUhrzeit);
            }
            if (szGeraeteTyp[0] == 0)
            {
                sprintf(ref p7, "%-6s", " ");
            }
            else
            {
                sprintf(ref p7, "%-6s", szGeraeteTyp);
            }
            if (szBasisDMI[0] == 0)
            {
                sprintf(ref p8, "%03s", "000");
            }
            else
            {
                sprintf(ref p8, "%03s", szBasisDMI);
            }
            // Cuts the manufacturer to eight characters; below it is left-aligned and blank-padded
            // to exactly eight.
            if (strlen(szHersteller) > 8)
            {
                strncpy(hersteller, szHersteller, 8);
                hersteller[8] = '\0';
            }
            else
            {
                strncpy(hersteller, szHersteller, strlen(szHersteller));
                hersteller[strlen(szHersteller)] = '\0';
            }
            if (szHersteller[0] == 0)
            {
                sprintf(ref buf, "%-8s", szHERSTELLER_GERAET);
            }
            else
            {
                sprintf(ref buf, "%-8s", hersteller);
                while (strlen(buf) < 8)
                {
                    sprintf(ref buf, "%s ", buf);
                }
            }
            // With every field at full width, the literal text puts the fields at columns 12, 30,
            // 35, 47, 60, 70, 80, 87 and 91, the offsets splitDeviceComment reads, so changing any
            // label or separator breaks parsing.
            sprintf(ref szZeile,
                    "Daten-Rev:  {0:000000}  Klasse:   {1:0000} {2:0000}  Adr.: {3:000}  Archiv: {4,8}  {5,10}{6:000000} {7:000} {8:00000000}",
                    p1, p2, p3, p4, p5, p6, p7, p8, buf);
            // atoi and %03d turn the structure revision into three digits after a blank, e.g. "7"
            // becomes "007", starting at column 100 when the fixed part is 99 characters long.
            if (szDModRev[0] != 0)
            {
                wI = atoi(szDModRev);
                sprintf(ref DModRev, "%03d", wI);
                strcat(ref szZeile, " ");
                strcat(ref szZeile, DModRev);
            }
        }

        /// <summary>
        /// Uses a one-blank file type, which leaves columns 45 and 46 of the template unchanged.
        /// </summary>
        internal void makeFileComment(char[] szRev,
                                      char[] szErstellUhrzeit,
                                      char[] szErstellDatum,
                                      char[] szExtRev,
                                      char[] szLand,
                                      ref char[] szZeile)
        {
            makeFileComment(szRev, szErstellUhrzeit, szErstellDatum, szExtRev, szLand, ref szZeile, " ".ToCharArray());
        }

        /// <summary>
        /// Builds a file comment line by copying fields into fixed columns of a blank template that
        /// begins with "Rev.": revision 5-8, time 11-18, date from 21, extended revision 32-35,
        /// country 41-43 and a two-character file type at 45-46, the columns splitFileComment
        /// reads. A field whose first character is 0 falls back to 0000, the system time or date,
        /// or a fixed default.
        /// </summary>
        internal void makeFileComment(char[] szRev,
                                      char[] szErstellUhrzeit,
                                      char[] szErstellDatum,
                                      char[] szExtRev,
                                      char[] szLand,
                                      ref char[] szZeile,
                                      char[] szFileType)
        {
            char[] p1 = new char[SHORTBUFLEN];
            char[] p2 = new char[SHORTBUFLEN];
            char[] p3 = new char[SHORTBUFLEN];
            char[] p6 = new char[SHORTBUFLEN];
            char[] buf = new char[SHORTBUFLEN];

            strcpy(szZeile, "");
            if (szRev[0] == 0)
            {
                sprintf(ref p1, "%04d", 0);
            }
            else
            {
                sprintf(ref p1, "%04s", szRev);
            }
            if (szErstellUhrzeit[0] == 0)
            {
                getSystemTime(ref p2);
            }
            else
            {
                sprintf(ref p2, "%-6s", szErstellUhrzeit);
            }
            int wLen;
            if (szErstellDatum[0] == 0)
            {
                getSystemDate(ref p6);
            }
            else
            {
                // Truncates the formatted date back to the caller's length, so the length test
                // below sees 8 or 10 as given.
                sprintf(ref p6, "%-6s", szErstellDatum);
                wLen = strlen(szErstellDatum);
                p6[wLen] = '\0';
            }
            if (szExtRev[0] == 0)
            {
                sprintf(ref buf, "%04s", "0000");
            }
            else
            {
                sprintf(ref buf, "%04s", szExtRev);
            }
            if (szLand[0] == 0)
            {
                sprintf(ref p3, "%03s", "049");
            }
            else
            {
                sprintf(ref p3, "%03s", szLand);
            }
            string search = "Rev.                                           ";
            // The template becomes the output buffer, so szZeile is replaced rather than filled,
            // and the template must reach column 46 for the file-type writes.
            szZeile = search.ToCharArray();
            int i = 0;
            // Only the first four characters of the revision are copied, and only the first eight
            // of the time.
            for (i = 0; i < 4; i++)
                szZeile[5 + i] = p1[i];
            for (i = 0; i < 8; i++)
                szZeile[11 + i] = p2[i];
            wLen = strlen(p6);
            // An eight-character date is copied directly; a ten-character dd.MM.yyyy date keeps
            // its first six characters plus the last two digits of the year, giving dd.MM.yy. Any
            // other length leaves the date columns blank.
            if (wLen == 8)
            {
                for (i = 0; i < 8; i++)
                    szZeile[21 + i] = p6[i];
            }
            else if (wLen == 10)
            {
                for (i = 0; i < 6; i++)
                    szZeile[21 + i] = p6[i];
                szZeile[21 + i] = p6[i + 2];
                i++;
                szZeile[21 + i] = p6[i + 2];
            }
            for (i = 0; i < 4; i++)
                szZeile[32 + i] = buf[i];
            for (i = 0; i < 3; i++)
                szZeile[41 + i] = p3[i];

            // Writes the file type only when it has exactly two characters; the one-blank default
            // leaves both columns as template blanks.
            if (strlen(szFileType) == 2)
            {
                szZeile[45] = szFileType[0];
                szZeile[46] = szFileType[1];
            }
        }
    }
}
