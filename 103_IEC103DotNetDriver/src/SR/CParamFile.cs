/*
 * Loads, edits and saves a binary parameter file made of three leading Pascal strings followed by
 * records, each headed by a 16-bit type ID, a record count and a record length. readFile checks
 * the checksum, resets defaults, then pulls the device parameter record into m_DA1000 and the
 * program memory block into m_pDA2000, skipping other record types. The setters, LoadPSL and
 * SavePSL change only that in-memory state. writeFile then copies the file to a temporary one,
 * substituting those two records or appending them if absent, adds a checksum and replaces the
 * original.
 */
using System;
using IEC103DotNetDriver.Module;
using System.Linq;
namespace IEC103DotNetDriver.SR
{
    internal class CParamFile : CBinFile
    {
        /// <summary>
        /// In-memory device parameter record; resetData fills it with defaults, readFile overwrites
        /// it from the file and writeFile writes it back.
        /// </summary>
        TDatenart1000 m_DA1000 = new TDatenart1000();

        /// <summary>
        /// Byte count of m_pDA2000; it is zero whenever no program memory block is loaded.
        /// </summary>
        private uint m_dwSizeDA2000;
        private TDatenart2[] m_pDA2;
        /// <summary>
        /// Raw program memory block, read from the file or supplied through SavePSL; null means no
        /// block is loaded.
        /// </summary>
        private byte[] m_pDA2000;
        #region Member Functions

        /// <summary>
        /// Returns the checksum result if that check fails, -1 if the file cannot be opened and 0
        /// otherwise, even when a read error ends the loop early.
        /// </summary>
        internal int readFile()
        {
            int nErr;

            UInt16 wIDNummer, wAnzRec, wLaenge, wBufferSize;
            int nReadSize;

            char[] szCommentReader = new char[256];

            // Defaults are set before the checksum test, so the fields hold defaults even when the
            // read fails.
            resetData();

            // Pruefung Checksumme
            nErr = checksum();
            if (nErr != 0)
            {
                return nErr;
            }

            nReadSize = (int)getFileSize();

            nErr = openFileRead();
            if (nErr != 0)
            {
                return -1;
            }

            // Pascal-Strings entfernen
            readPascalString(ref szCommentReader);
            readPascalString(ref szCommentReader);
            readPascalString(ref szCommentReader);

            // The loop ends on a read error or once the position reaches four bytes before the
            // end, so the last four bytes are never parsed as a record header.
            do
            {
                this.readBytes(out wIDNummer, sizeof(UInt16));
                this.readBytes(out wAnzRec, sizeof(UInt16));
                this.readBytes(out wLaenge, sizeof(UInt16));
                switch (wIDNummer)
                {
                    case (UInt16)TRecordTypeIDs.RT_GERAETEPARAMETER:
                        {
                            UInt16 ds = TDatenart1000.SizeOf;
                            // At most the size of TDatenart1000 is read; the extra bytes of a
                            // longer record are skipped so the next header lines up, e.g. a
                            // 40-byte record against a 32-byte structure skips 8 bytes.
                            wBufferSize = (wLaenge <= ds) ? wLaenge : ds;
                            readBytes(out m_DA1000, wBufferSize);
                            if (wBufferSize < wLaenge)
                            {
                                setFilePos(wLaenge - wBufferSize);
                            }

                        }
                        break;
                    case (UInt16)TRecordTypeIDs.RT_PROGRAMMSPEICHERBLOCK:
                        {
                            // The whole block is wLaenge times wAnzRec bytes, e.g. 4 records of
                            // 49153 bytes give 196612 bytes, read in one call.
                            m_dwSizeDA2000 = (((uint)wLaenge) * ((uint)wAnzRec));
                            m_pDA2000 = new byte[this.m_dwSizeDA2000];
                            if (m_pDA2000 == null)
                            {
                                closeFile();
                                m_dwSizeDA2000 = 0;
                                return -3;
                            }
                            readBytes(out m_pDA2000, m_dwSizeDA2000);
                        }
                        break;
                    default:
                        // Unknown record types are skipped by their full size so the next header
                        // is read next.
                        setFilePos(wLaenge * wAnzRec);
                        break;
                }
            }
            while (!getFileError() && getFilePos() < nReadSize - 4);

            closeFile();

            return 0;
        }

        /// <summary>
        /// Drops the loaded program block and restores device defaults: 19200 baud, parity 'E',
        /// delay 10, station and device address 1, all identifiers 0 and a zeroed phone number.
        /// </summary>
        private void resetData()
        {
            if (m_pDA2 != null) { m_pDA2 = null; }
            deletePSLInfo();
            m_DA1000.schnittstelle = 0;
            m_DA1000.baudrate = 19200;
            m_DA1000.parity = Convert.ToByte('E');
            m_DA1000.delay = 10;
            m_DA1000.adresseStation = 1;
            m_DA1000.adresseGeraet = 1;
            m_DA1000.kennungStation = 0;
            m_DA1000.kennungAbzweig = 0;
            m_DA1000.kennungGeraet = 0;
            Array.Clear(m_DA1000.telefonnummer, 0, m_DA1000.telefonnummer.Length);
        }

        private void deletePSLInfo()
        {
            if (m_pDA2000 != null)
            {
                m_pDA2000 = null;
                m_dwSizeDA2000 = 0;
            }
        }

        /// <summary>
        /// Writes the device address into szString as a decimal string.
        /// </summary>
        internal void getAdresseGeraet(ref char[] szString)
        {
            NativeMethods.itoa(m_DA1000.adresseGeraet, ref szString, 10);
        }

        /// <summary>
        /// Rewrites the file from the in-memory state through a temporary copy; returns -1 if the
        /// source cannot be opened, -2 if the temporary file cannot be created, else 0.
        /// </summary>
        internal int writeFile()
        {
            int nErr;

            byte[] btSchlumpf = new byte[1000];

            UInt16 wIDNummer, wAnzRec, wLaenge, wBufferSize, i;
            UInt16 wDummyBytes = 0;
            bool bDA1000SchonDa, bDA2000SchonDa;
            char[] szCommentReader = new char[256];
            char[] szCommentWriter = new char[256];
            char[] dir = new char[3] { '\0', '\0', '\0' };
            long nReadSize;

            CBinFile CNewFile = new CBinFile();

            bDA1000SchonDa = false;
            bDA2000SchonDa = false;
            nReadSize = getFileSize();

            // The temporary name joins the drive and directory parts of the current file name with
            // a tmpnam name, so the copy is created next to the original.
            NativeMethods._splitpath(getFileName(), ref dir, ref szCommentReader, 0, 0);
            NativeMethods.strcpy(szCommentWriter, dir);
            if (NativeMethods.strlen(szCommentReader) > 1)
            {
                NativeMethods.strcat(ref szCommentWriter, szCommentReader);
            }

            NativeMethods.strcat(ref szCommentWriter, NativeMethods.tmpnam(null));
            nErr = openFileRead();
            if (nErr != 0)
            {
                return (-1);
            }

            CNewFile.setFileName(szCommentWriter);
            nErr = CNewFile.openFileWrite();
            if (nErr != 0)
            {
                return (-2);
            }

            // The three Pascal strings are copied unchanged to the new file.
            readPascalString(ref szCommentReader);
            CNewFile.writePascalString(szCommentReader);
            readPascalString(ref szCommentReader);
            CNewFile.writePascalString(szCommentReader);
            readPascalString(ref szCommentReader);
            CNewFile.writePascalString(szCommentReader);


            do
            {
                this.readBytes(out wIDNummer, sizeof(UInt16));
                this.readBytes(out wAnzRec, sizeof(UInt16));
                this.readBytes(out wLaenge, sizeof(UInt16));
                switch (wIDNummer)
                {
                    case (UInt16)TRecordTypeIDs.RT_GERAETEPARAMETER:
                        CNewFile.writeBytes(wIDNummer, sizeof(UInt16));
                        CNewFile.writeBytes(wAnzRec, sizeof(UInt16));
                        // The stored length is replaced by the structure size and the old body is
                        // skipped, so a record of any stored length is rewritten at the current
                        // size from m_DA1000.
                        wBufferSize = TDatenart1000.SizeOf;
                        CNewFile.writeBytes(wBufferSize, sizeof(UInt16));
                        CNewFile.writeBytes(m_DA1000, wBufferSize);
                        setFilePos(wLaenge * wAnzRec);
                        bDA1000SchonDa = true;
                        break;
                    case (UInt16)TRecordTypeIDs.RT_PROGRAMMSPEICHERBLOCK:
                        // A loaded block replaces the stored one, which is skipped; without one,
                        // the stored records are copied through unchanged.
                        if (m_pDA2000 != null && m_dwSizeDA2000 > 0)
                        {
                            setFilePos(wLaenge * wAnzRec);
                            // The block is re-split to fit the 16-bit header fields, and zero
                            // bytes pad the body up to wAnzRec times wLaenge.
                            divideDataBlock(m_dwSizeDA2000, out wLaenge, out wAnzRec, out wDummyBytes);

                            CNewFile.writeBytes(wIDNummer, sizeof(UInt16));
                            CNewFile.writeBytes(wAnzRec, sizeof(UInt16));
                            CNewFile.writeBytes(wLaenge, sizeof(UInt16));
                            CNewFile.writeBytes(this.m_pDA2000, (int)m_dwSizeDA2000);

                            szCommentReader[0] = '\0';
                            for (i = 0; i < wDummyBytes; i++)
                            {
                                CNewFile.writeBytes(szCommentReader, 1);
                            }
                        }
                        else
                        {
                            CNewFile.writeBytes(wIDNummer, sizeof(UInt16));
                            CNewFile.writeBytes(wAnzRec, sizeof(UInt16));
                            CNewFile.writeBytes(wLaenge, sizeof(UInt16));
                            // btSchlumpf is reused across records and only grows, so it ends up as
                            // large as the longest record seen.
                            if (btSchlumpf.Length < wLaenge)
                            {
                                btSchlumpf = new byte[wLaenge];
                            }
                            for (i = 0; i < wAnzRec; i++)
                            {
                                this.readBytes(ref btSchlumpf, wLaenge);
                                CNewFile.writeBytes(btSchlumpf, wLaenge);
                            }
                        }
                        bDA2000SchonDa = true;
                        break;
                    default:
                        // Other record types are copied verbatim, header first, then each record
                        // of wLaenge bytes.
                        CNewFile.writeBytes(wIDNummer, sizeof(UInt16));
                        CNewFile.writeBytes(wAnzRec, sizeof(UInt16));
                        CNewFile.writeBytes(wLaenge, sizeof(UInt16));
                        if (btSchlumpf.Length < wLaenge)
                        {
                            btSchlumpf = new byte[wLaenge];
                        }
                        for (i = 0; i < wAnzRec; i++)
                        {
                            this.readBytes(ref btSchlumpf, wLaenge);
                            CNewFile.writeBytes(btSchlumpf, wLaenge);
                        }
                        break;
                }
            }
            while (!getFileError() && getFilePos() < nReadSize - 4);

            // Records missing from the source are appended after the copied ones: the device
            // parameters always, the program block only when one is loaded.
            if (!bDA1000SchonDa)
            {
                wIDNummer = (UInt16)TRecordTypeIDs.RT_GERAETEPARAMETER;
                wAnzRec = (UInt16)1;
                wLaenge = TDatenart1000.SizeOf;
                CNewFile.writeBytes(wIDNummer, sizeof(UInt16));
                CNewFile.writeBytes(wAnzRec, sizeof(UInt16));
                CNewFile.writeBytes(wLaenge, sizeof(UInt16));
                CNewFile.writeBytes(m_DA1000, wLaenge);
                bDA1000SchonDa = true;
            }

            if (!bDA2000SchonDa && m_pDA2000 != null && m_dwSizeDA2000 > 0)
            {
                wIDNummer = (UInt16)TRecordTypeIDs.RT_PROGRAMMSPEICHERBLOCK;
                divideDataBlock(m_dwSizeDA2000, out wLaenge, out wAnzRec, out wDummyBytes);

                CNewFile.writeBytes(wIDNummer, sizeof(UInt16));
                CNewFile.writeBytes(wAnzRec, sizeof(UInt16));
                CNewFile.writeBytes(wLaenge, sizeof(UInt16));
                CNewFile.writeBytes(this.m_pDA2000, (int)m_dwSizeDA2000);

                szCommentReader[0] = '\0';
                for (i = 0; i < wDummyBytes; i++)
                {
                    CNewFile.writeBytes(szCommentReader, 1);
                }
                bDA2000SchonDa = true;
            }

            // Both files are closed before the checksum is added to the new one; then the original
            // is deleted and the temporary file is renamed into its place.
            closeFile();
            CNewFile.closeFile();
            CNewFile.addChecksum();
            NativeMethods.remove(getFileName());
            NativeMethods.rename(szCommentWriter, getFileName());

            return 0;
        }

        /// <summary>
        /// Halves the size, rounding odd values up, until it fits 16 bits, doubling the record
        /// count each time, so wNewSize * wAnzRec = dwSize + wDummyBytes. Example: 196609 is odd,
        /// becoming 98305 with 1 dummy byte and 2 records; that is odd too, giving 49153 with 3
        /// dummy bytes and 4 records, and 4 * 49153 = 196612. Sizes up to 0xffff give 1 record and
        /// no padding.
        /// </summary>
        private void divideDataBlock(
            uint dwSize, out UInt16 wNewSize,
            out UInt16 wAnzRec, out UInt16 wDummyBytes)
        {
            uint dwTemp = dwSize;

            wAnzRec = (UInt16)1;
            wDummyBytes = (UInt16)0;
            while (dwTemp > 0xffff)
            {
                if ((dwTemp % 2) != 0)
                {
                    // Rounding up by one at the current level adds one byte to each of the wAnzRec
                    // records, hence wAnzRec more dummy bytes.
                    wDummyBytes += wAnzRec;
                    dwTemp++;
                }
                dwTemp /= 2;
                wAnzRec *= 2;
            }
            wNewSize = NativeMethods.LOWORD(dwTemp);
        }

        private string getFileName()
        {
            return m_szFileName;
        }

        internal void setBaudrate(char[] szString)
        {
            m_DA1000.baudrate = NativeMethods.atol(szString);
        }

        internal void setAdresseStation(char[] szString)
        {
            // The atoi result is cast to byte, so values wrap modulo 256, e.g. "300" becomes 44.
            m_DA1000.adresseStation = (byte)NativeMethods.atoi(szString);
        }

        internal void setAdresseGeraet(char[] szString)
        {
            // Same byte truncation as setAdresseStation.
            m_DA1000.adresseGeraet = (byte)NativeMethods.atoi(szString);
        }

        internal void setParity(char[] szString)
        {
            // Stores the code of the first character only; the rest of the string is ignored.
            m_DA1000.parity = (byte)szString[0];
        }

        /// <summary>
        /// Returns a copy, so callers cannot change the loaded block; returns null when none is
        /// loaded.
        /// </summary>
        internal byte[] LoadPSL()
        {
            if (m_pDA2000 == null) return null;
            return m_pDA2000.ToArray();
        }

        /// <summary>
        /// Replaces the block with a copy of arr, which reaches disk only through writeFile; always
        /// returns true.
        /// </summary>
        internal bool SavePSL(byte[] arr)
        {
            m_pDA2000 = new byte[arr.Length];
            Array.Copy(arr, m_pDA2000, arr.Length);
            m_dwSizeDA2000 = (uint)arr.Length;
            return true;
        }
        #endregion
    }
}
