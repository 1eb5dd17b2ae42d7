/*
 * P6binerz.BinDaterz rewrites a binary parameter file in place, using texts from a P6DMOD. It
 * checks the source checksum, opens the source and a TEMP.ERS file in the same directory, and
 * copies the three header Pascal strings, rebuilding the device comment and, if a country code is
 * given, the file comment. It then copies blocks of records, patching text fields in records of
 * four kinds from dMod before writing each one. Finally it adds a checksum to the copy, deletes
 * the original and renames the copy to the original name, returning the rename result or an
 * earlier error code.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;
using IEC103DotNetDriver.SR;

namespace IEC103DotNetDriver.Module
{
    public class P6binerz
    {
        public P6binerz()
        {

        }

        /// <summary>
        /// Passes a null country code, so the file comment is copied exactly as read.
        /// </summary>
        public int BinDaterz(string szNameRead, P6DMOD dMod)
        {
            return BinDaterz(szNameRead, dMod, null);
        }

        /*************************************************************/
        public int BinDaterz(string szNameRead, P6DMOD dMod, string szCountryCode)
        {
            // Rueck --->       0 : alle OK

            int i;

            byte FNCT;
            // Offset and length of the first (a, l) and second (m, n) text field of the current
            // kind; they are reset per block and stay 0 for kinds not in the table.
            ushort I, D, a = 0, l = 0, m = 0, n = 0;
            long lSize;

            char[] name = new char[Parameters.BUFLEN];
            char[] DTEXT_D = new char[Parameters.TEXTLEN];
            char[] DTEXT_K = new char[Parameters.TEXTLEN];
            char[] DTEXT_D_EK = new char[Parameters.TEXTLEN];
            char[] ETEXT = new char[Parameters.TEXTLEN];
            char[] COUNTRY = new char[Parameters.TEXTLEN];
            char[] bufferVT = new char[Parameters.BUFLEN];
            char[] bufferM = new char[Parameters.BUFLEN];
            char[] bufferE = new char[Parameters.FILENAMELEN];
            char[] drive = new char[5];
            char[] dir = new char[256];
            char[] helpBuffer = new char[2];
            char[] sHersteller = new char[Parameters.TEXTLEN];
            char[] sDeviceDescription = new char[Parameters.TEXTLEN];
            char[] sName = new char[Parameters.TEXTLEN];
            char[] sFabrikationsNr = new char[Parameters.TEXTLEN];
            char[] sMachineType = new char[Parameters.TEXTLEN];
            char[] sPLCAddress = new char[Parameters.TEXTLEN];
            char[] sFileComment = new char[Parameters.TEXTLEN];
            char[] sFileDate = new char[Parameters.TEXTLEN];
            char[] sFileTime = new char[Parameters.TEXTLEN];
            char[] sExtra = new char[Parameters.TEXTLEN];
            byte[] tmpBuffer;
            char[] szVZ;

            CBinFile bf = null;
            CBinFile binFileZ = null;
            // Table entries that hold this value mark an unused second field; only the 0x0a case
            // reads m and n.
            ushort us_MAXUSHORT = 0xffff;
            // Maps each record kind to its text field layout; e.g. kind 0x0A puts the first text
            // at offset 13 with length 26 and the second at offset 101 with length 11.
            P6DMTEXT[] szP6DMText =
     {
      new P6DMTEXT( (byte) 0x0A, (ushort) 13, (ushort)26,
       (ushort)101, (ushort)11 ),
      new P6DMTEXT( (byte) 0x14, (ushort) 14, (ushort)21,
       (ushort)us_MAXUSHORT, (ushort)us_MAXUSHORT ),
      new P6DMTEXT( (byte) 0x28, (ushort) 9, (ushort)41,
       (ushort)us_MAXUSHORT, (ushort)us_MAXUSHORT ),
      new P6DMTEXT( (byte) 0x78, (ushort) 0, (ushort)20,
       (ushort)us_MAXUSHORT, (ushort)us_MAXUSHORT ),
     };
            P6DMTEXT[] szP6DMText2 = null;

            // P6DMTEXT is a struct, so this loop fills the new array with independent copies of
            // the four entries.
            szP6DMText2 = new P6DMTEXT[4];
            for (i = 0; i < 4; i++)
            {
                szP6DMText2[i].id = szP6DMText[i].id;
                szP6DMText2[i].wStartBen1 = szP6DMText[i].wStartBen1;
                szP6DMText2[i].wLenBen1 = szP6DMText[i].wLenBen1;
                szP6DMText2[i].wStartBen2 = szP6DMText[i].wStartBen2;
                szP6DMText2[i].wLenBen2 = szP6DMText[i].wLenBen2;
            }

            // Im Speicher aufbauen
            dMod.getAnzMP();

            // Clears the buffers so text taken from them ends at the first null character.
            NativeMethods.memset(bufferVT, 0x00, Parameters.BUFLEN);
            NativeMethods.memset(name, 0x00, Parameters.BUFLEN);
            // Umfeld von Name = Verzeichnis und Erweiterung loesen (fuer CONV)
            NativeMethods.splitPath(szNameRead, null, null, name, bufferE);

            char[] szV = ((NativeMethods.TrimEndNullChar(name) + NativeMethods.TrimEndNullChar(bufferE))).ToCharArray();

            try
            {

                bf = new CBinFile(szNameRead);
                if (bf == null)
                    return -3;

                // Any nonzero checksum result is returned unchanged after closing the source,
                // before anything is read or written.
                if (Convert.ToBoolean(i = bf.checksum()))
                {
                    bf.closeFile();
                    return i;
                }
                lSize = bf.getFileSize();
                if (lSize < 0)
                {
                    bf.closeFile();
                    return -1;
                }
                if (bf.openFileRead() != 0)
                {
                    bf.closeFile();
                    return -1;
                }

                // The path is split again to get drive and directory, so TEMP.ERS is created next
                // to the source file.
                NativeMethods.splitPath(szNameRead, drive, dir, name, bufferE);
                szVZ = ((NativeMethods.TrimEndNullChar(drive) + NativeMethods.TrimEndNullChar(dir) + "TEMP.ERS")).ToCharArray();
                binFileZ = new CBinFile(new string(szVZ));

                if (binFileZ == null)
                    return -3;
                if (binFileZ.openFileWrite() != 0)
                {
                    binFileZ.closeFile();
                    return -1;
                }

                // Dateiheader lesen und schreiben

                // Dateiname
                bf.readPascalString(ref name);
                // The first header string is copied to the temporary file unchanged.
                binFileZ.writePascalString(name);

                // Geraetekommentar
                bf.readPascalString(ref name);
                // The device comment is split into fields and rebuilt, keeping the other fields
                // but replacing sMachineType and sPLCAddress with empty strings.
                bf.splitDeviceComment(name,
                  ref sHersteller, ref sDeviceDescription,
                  ref sName, ref sFabrikationsNr,
                  ref sMachineType, ref sPLCAddress,
                  ref sFileComment, ref sFileDate, ref sFileTime, ref sExtra);
                // aktuelles Datum/Uhrzeit holen
                bf.getSystemTime(ref bufferVT);
                bf.getSystemDate(ref bufferM);
                bf.makeDeviceComment(sHersteller, sDeviceDescription,
                  sName, sFabrikationsNr, String.Empty, String.Empty,
                  sFileComment, sFileDate, sFileTime, sExtra,
                     ref name);
                binFileZ.writePascalString(name);

                // Kommentar vom File
                bf.readPascalString(ref name);

                // Soll default COUNTRY überschrieben werden (wenn vom Benutzer
                // angefordert)?
                if (szCountryCode != null)
                {
                    bf.splitFileComment(name, ref DTEXT_D, ref DTEXT_K,
                      ref DTEXT_D_EK, ref ETEXT, ref COUNTRY);
                    bf.makeFileComment(DTEXT_D, DTEXT_K,
                      DTEXT_D_EK, ETEXT, szCountryCode.ToCharArray(), ref name);
                }
           
                binFileZ.writePascalString(name);

                // Beginn Datensaetze
                do
                {
                    a = 0; l = 0; m = 0; n = 0;
                    bf.readBytes(out FNCT, 1);
                    binFileZ.writeBytes(FNCT, 1);
                    bf.readBytes(out I, 2);
                    binFileZ.writeBytes(I, 2);
                    bf.readBytes(out D, 2);
                    binFileZ.writeBytes(D, 2);
                    // Looks up the layout for this kind; without a match a, l, m and n stay 0 and
                    // no case below applies, so the record is copied unchanged.
                    for (int j = 0; j < 4; j++)
                    {
                        if (FNCT == szP6DMText2[j].id)
                        {
                            a = szP6DMText2[j].wStartBen1;
                            l = szP6DMText2[j].wLenBen1;
                            m = szP6DMText2[j].wStartBen2;
                            n = szP6DMText2[j].wLenBen2;
                            break;
                        }
                    }

                    tmpBuffer = new byte[D];
                    // j is the record's index in its block and is passed to every dMod getter, so
                    // record j is matched with dMod entry j.
                    for (int j = 0; j < I; j++)
                    {
                        bf.readBytes(ref tmpBuffer, D);

                        switch (FNCT)
                        {
                            case 0x0a: // Vorbesetzung

                                byte xVOB, yVOB;
                                int picp;

                                xVOB = dMod.getVobX(j);
                                yVOB = dMod.getVobY(j);
                                // Only for this coordinate pair are 2 bytes of the default value
                                // copied into the record at offset 11.
                                if (xVOB == 0x02 && yVOB == 0x79)
                                {
                                    picp = dMod.getDefaultValue(j);
                                    NativeMethods.memmove( helpBuffer, picp, 2 );
                                    NativeMethods.memmove( tmpBuffer, 11, helpBuffer, 0, 2 );
                                }

                                // Function group text and description are joined and written at a
                                // with at most l characters, the unit at m with at most n; the
                                // patched record is then stored back into dMod.
                                char[] szTemp = (dMod.getFktGrpText(j, (byte)Parameters.DMTEXT_DEUTSCH) +
                                  dMod.getDescrText(j, (byte)Parameters.DMTEXT_DEUTSCH)).ToCharArray();

                                NativeMethods.memmoveNullEnded(tmpBuffer, a, szTemp, 0, l);
                                szTemp = dMod.getEinheit(j, (byte)Parameters.DMTEXT_DEUTSCH, true).ToCharArray();
                                NativeMethods.memmoveNullEnded(tmpBuffer, m, szTemp, 0,
                                  n);
                                dMod.setDefaultValueExt(j, tmpBuffer, D);

                                break;

                            case 0x14: // Auswahltabellen

                                szTemp = dMod.getAuswahlTabText(j, (byte)Parameters.DMTEXT_DEUTSCH);

                                // Plain memmove, unlike the null-ended copies used for the other
                                // kinds.
                                NativeMethods.memmove(tmpBuffer, a, szTemp, 0, l);
                                break;

                            case 0x28: // Menues

                                // For the first menu record, Delete removes MENUEKURZTEXTLEN
                                // characters starting at index MENUEKURZTEXTLEN, and the result is
                                // space-padded to the combined short and menu text length before
                                // it is written.
                                if (j == 0)  // Kurz- und Menuetext holen
                                {
                                    szTemp = (
                                      NativeMethods.TrimEndNullChar(dMod.getMenuTextK((uint)j,
                                        Parameters.DMTEXT_DEUTSCH)) +
                                      NativeMethods.TrimEndNullChar(dMod.getMenuText((uint)j,
                                        (byte)Parameters.DMTEXT_DEUTSCH))
                                      ).ToCharArray();
                                    NativeMethods.Delete( ref szTemp, Parameters.MENUEKURZTEXTLEN,
                                      Parameters.MENUEKURZTEXTLEN );
                                    szTemp = (new string(szTemp)).PadRight(
                                      Parameters.MENUEKURZTEXTLEN + Parameters.MENUETEXTLEN,
                                      ' ' ).ToCharArray();

                                    NativeMethods.memmoveNullEnded(tmpBuffer, a, szTemp, 0, l );
                                }
                                else
                                {
                                    szTemp = (NativeMethods.TrimEndNullChar(dMod.getMenuTextK((uint)j, Parameters.DMTEXT_DEUTSCH)) +
                                      NativeMethods.TrimEndNullChar(dMod.getMenuText((uint)j, (byte)Parameters.DMTEXT_DEUTSCH))).ToCharArray();
                                    NativeMethods.memmoveNullEnded(tmpBuffer, a, szTemp, 0, l);
                                }
                                break;

                            case 0x78: // MMILabel

                                szTemp = NativeMethods.TrimEndNullChar(
                                  dMod.getMMIText((ushort) j,
                                    (byte)Parameters.DMTEXT_DEUTSCH)).ToCharArray();

                                NativeMethods.memmove(tmpBuffer, (int)a, szTemp, 0, (int)l);

                                break;

                        }

                        // Every record is written, whether patched or not, so the copy keeps the
                        // source's record count and sizes.
                        binFileZ.writeBytes(tmpBuffer, D);

                    }

		} while ( (!bf.getFileError() && 
			    (bf.getFilePos() < lSize-4) ) );


                // The argument is false; a nonzero result closes the copy and returns -1 before
                // the original is touched.
                if (binFileZ.addChecksum(false) != 0)
                {
                    binFileZ.closeFile();
                    return -1;
                }

            }
            finally
            {
                // Runs on every path, including the early returns, so both files are closed before
                // the original is deleted or returned from.
                if (bf != null)
                    bf.closeFile();

                if (binFileZ != null)
                    binFileZ.closeFile();
            }

            // The original is deleted first so the rename can take its name; the rename's return
            // value is the method's result.
            NativeMethods.unlink(szNameRead);
            return NativeMethods.rename(new string(szVZ), szNameRead);

        }
    }

    /// <summary>
    /// Text field layout for one record kind: the kind byte, then start and length of the first and
    /// second text fields.
    /// </summary>
    struct P6DMTEXT
    {
        internal byte id;
        internal ushort wStartBen1;
        internal ushort wLenBen1;
        internal ushort wStartBen2;
        internal ushort wLenBen2;

        internal P6DMTEXT(byte idParam,
          ushort wStartBen1Param, ushort wLenBen1Param,
          ushort wStartBen2Param, ushort wLenBen2Param)
        {
            this.id = idParam;
            this.wStartBen1 = wStartBen1Param;
            this.wLenBen1 = wLenBen1Param;
            this.wStartBen2 = wStartBen2Param;
            this.wLenBen2 = wLenBen2Param;
        }
    }

}
