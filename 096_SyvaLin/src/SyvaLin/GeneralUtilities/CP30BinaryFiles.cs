using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;

/// <summary>
/// handling of specific binary files, like loading DataModels, create new binary file
/// </summary>
namespace SyvaLin.GeneralUtilities
{
    public class CP30BinaryFiles
    {
        // country number identifiers, terminated by 0
        private static int[] CountryCodesArray = new int[] { 49, 44, 33, 34, 48, 7, 86, 351, 31, 39, 40, 
                                                    45, 46, 47, 90, 36, 358, 359, 385, 380, 386, 420, 32, 30, 0 };

        // for DataModel files only
        public CP30BinaryFiles()
        {

        }

        // get DataModel device name and version by scanning beginning of  binary file  (for linking to binary file only!)
        public string getDataModelName(string strDModFile)
        {
            string strModName = "";

            // The file is read as a chain of records, each a length character followed by that
            // many characters, as WriteBinFilePascalString writes them. The first record is
            // skipped. The second holds the version and device type, and the third holds the
            // country code.
            FileInfo f = new FileInfo(strDModFile);

            int size = 0;
            int MaxBytesToRead = 768;
            char[] cData = new char[MaxBytesToRead];

            int iOffset = 0;
            int iHdrLen = 0;

            if (!f.Exists)
            {
                return strModName;      // file does not exist
            }

            // OpenText decodes the bytes as UTF-8 text, so every length and offset below counts
            // decoded characters.
            using (StreamReader SR = f.OpenText())
            {
                try
                {
                    size = SR.Read(cData, 0, MaxBytesToRead);
                }
                catch (Exception )
                {
                    strModName = "";
                    size = -1;
                }
            }
            if (size < 0)
            {
                return strModName;      // error occured during access of binary file to read P30-DataModels
            }

            iOffset = 0;
            iHdrLen = Convert.ToInt32(cData[iOffset]);
            if (iHdrLen < 0)
            {
                return strModName;
            }

            iOffset = iHdrLen + 1;
            iHdrLen = Convert.ToInt32(cData[iOffset]);

            if (iHdrLen < 92)
            {
                return strModName;
            }

            string strDevType = "";
            // The device type is content characters 80 to 85 of the second record, where
            // createBinFileHeaderDevDataBasic writes it. Its spaces are dropped, so "PX 432"
            // becomes "PX432".
            for (int ix = iOffset + 81; ix < (iOffset + 81 + 6); ix++)
            {
                if (cData[ix] != ' ')
                {
                    strDevType += cData[ix].ToString();
                }
            }

            StringBuilder strB = new StringBuilder();

            // These are content characters 10 to 17. For a record starting "Daten-Rev:  640.12"
            // this is "  640.12", and only "640" before the dot is kept.
            strB.Insert(0, cData, iOffset + 11, 8);
            string strVers = strB.ToString().Split('.')[0].ToString().Trim();

            iOffset = iOffset + iHdrLen + 1;
            iHdrLen = Convert.ToInt32(cData[iOffset]);
            if (iHdrLen < 40)
            {
                return strModName;
            }

            StringBuilder strL = new StringBuilder();
            strL.Insert(0, cData, iOffset + 40, 5);
            // The country code is content characters 39 to 43 of the third record. Text that is
            // not an integer throws FormatException, which is not caught here.
            Int32 iCountryCode = Convert.ToInt32(strL.ToString().Trim());

            if (iCountryCode <= 0)
            {
                // With no country code the method returns the path it was given, not a name.
                return strDModFile;          // no encryption!!!
            }

            // find matching coutry number identifier
            int ix2 = -1;
            int iMaxNr = CountryCodesArray.Length;
            while ((iCountryCode != (int)CountryCodesArray.GetValue(++ix2)) 
                        && (((int)CountryCodesArray.GetValue(ix2)) != 0))
            {
            }
            if (ix2 >= iMaxNr - 1)
            {
                return strModName;          // identification of counter code failed
            }

            // Example: device type "PX432", a code at index 3 and version "640" give
            // "GPX43232.640".
            strModName = "G" + strDevType + ix2.ToString() + "2." + strVers;

            return strModName;
        }

        public Int32 isValidDataModelFile(string strDModFile)
        {
            return -999;
        }

        public Int32 isValidBayTemplateFile(string strDModFile)
        {
            return -999;
        }

        public Int32 isValidCharacterSetFile(string strDModFile)
        {
            return -999;
        }

        public Int32 isValidMacroFile(string strDModFile)
        {
            return -999;
        }

        public Int32 isValidSettingsFile(string strDModFile)
        {
            return -999;
        }

        // create new device header for DataModelFile using devices HTI information  (copied from Device type and Software versions) 
        public string createBinFileHeaderDevDataBasic(string strDeviceIDFileSpec)
        {
            string strHdr = "";

            CDeviceIDFile cDev = new CDeviceIDFile(strDeviceIDFileSpec);
            string strMajorRelease = cDev.getDeviceVersionMajor();

            // The major version needs at least three characters and the minor version at least two
            // after stripping. An empty version throws IndexOutOfRangeException at the first
            // character check. For example, "-640" and "-712" give "640.12".
            if (strMajorRelease[0] == '-')
            {
                strMajorRelease = strMajorRelease.Remove(0, 1);       // delete leading "-"
            }

            string strMinorRelease = cDev.getDeviceVersionMinor();

            if (strMinorRelease[0] == '-')
            {
                strMinorRelease = strMinorRelease.Remove(0, 1);       // delete leading "-"
            }

            if (strMinorRelease[0] == '7')
            {
                strMinorRelease = strMinorRelease.Remove(0, 1);       // delete leading "7" (identifies minor version)
            }

            string strVersion = strMajorRelease.Substring(0, 3) + "." + strMinorRelease.Substring(0, 2);

            string strDevType = cDev.getDeviceType();

            strDevType = cDev.changDevTypeToHdrFormat(strDevType);

            // The length is 12 + 6 + 62 + 6 + 17 = 103. That is "Daten-Rev:  ", the six-character
            // version, the fixed middle part ending at index 80, the six-character device type and
            // the tail. A device type that is not exactly six characters misses 103 and yields
            // "---".
            strHdr = "Daten-Rev:  " + strVersion + "  Klasse:   0000 0000  Addr.:000  Archiv: 00:00:00  00.00.0000" + strDevType + " nnn SE       000";

            if (strHdr.Length != 103)
            {
                strHdr = "---";         // not a valid header  
            }

            return strHdr;
        }

        // create new device header for Project binary file Device  (copied from Device type and Software versions)
        public string createBinFileHeaderFileDataBasic()
        {
            // always fixed lenghts for  <these> device version tags ("Rev.  010")  
            // always fixed lenghts for empty  <these> bin file header time tags ("00:00:00   00.00.0000")  
            // always fixed lengths for <these> P30-device version tags ("0000   000    ")  

            string strHdr = "Rev.  010  00:00:00  00.00.0000  0000    000    ";

            // replace "00:00:00" by real PC archive time   
            DateTime localDate = DateTime.Now;

            string strTime = String.Format("{0:HH:mm:ss}", localDate);      // { 0:h:mm:ss tt}  for AM/PM notation 
            // "Rev.  010  " is 11 characters, so the eight-character time replaces exactly the
            // "00:00:00" placeholder and the header length stays the same.
            string strTmp = strHdr.Remove(11, 8).Insert(11, strTime);        // insert at index position 11 (0..10)
            string strDate = String.Format("{0:dd:MM:jjjj}", localDate);

            return strTmp.Remove(11, 8).Insert(11, strTime);
        }

        public Int32 createFile(string strFileSpec)
        {
            // Starts an empty file, replacing any existing one. The writers below all append, so
            // this must run first. Returns -2 for an empty path and -4 when the file cannot be
            // deleted or created.
            Int32 iRet = 0;

            if (String.IsNullOrEmpty(strFileSpec))
            {
                iRet = -2;      // argument empty 
                return iRet;
            }

            try
            {
                if (File.Exists(strFileSpec))
                {
                    File.Delete(strFileSpec);
                }

                FileStream F;
                F = new FileStream(strFileSpec, FileMode.Create);

                BinaryWriter w = new BinaryWriter(F);
                w.Close();
            }
            catch (Exception)
            {
                iRet = -4;      // error open file 
            }

            return iRet;
        }

        public Int32 WriteBinFilePascalString(string strBinFileSpec, string strOut)
        {
            // Appends one length byte and then the ASCII bytes of the text. ASCIIEncoding writes
            // '?' for characters above 127, so each character stays one byte and the length byte
            // matches. Returns -5 above 255 characters and -4 on a write failure.
            Int32 iRet = 0;

            if (strOut.Length > 255)
            {
                return -5;		// string too long for 8 bit
            }

            System.Byte[] bLen = new byte[1];

            bLen[0] = (byte)strOut.Length;
            System.Byte[] bOut = new System.Text.ASCIIEncoding().GetBytes(strOut);

            try
            {
                FileStream F;
                F = new FileStream(strBinFileSpec, FileMode.Append);

                BinaryWriter w = new BinaryWriter(F);

                w.Write(bLen, 0, bLen.Length);
                w.Write(bOut);

                w.Flush();
                w.Close();
                F.Close();
            }
            catch (Exception)
            {
                iRet = -4;      // error open file 
            }

            return iRet;
        }

        // writes header and data   
        public Int32 BinFileWriteData(string strBinFileSpec, byte[] BBufferHdr, byte[] BBufferData)
        {
            // Appends the header and then the data, with no length or separator between them.
            // Returns -6 on failure.
            Int32 iRet = 0;

            try
            {
                FileStream F;
                F = new FileStream(strBinFileSpec, FileMode.Append);

                BinaryWriter w = new BinaryWriter(F);
                w.Write(BBufferHdr, 0, BBufferHdr.Length);
                w.Write(BBufferData, 0, BBufferData.Length);

                w.Flush();
                w.Close();
                F.Close();
            }
            catch (Exception)
            {
                iRet = -6;      // error open file 
            }

            return iRet;
        }

        // write checksum to file - user is responsible to provide correct CSum value  
        public Int32 BinFileWriteCSum(string strBinFileSpec, long _uiCSum)
        {
            Int32 iRet = 0;
            byte[] bRawcSum = new byte[4];

            // Only the low 32 bits are kept, e.g. 0x100000005 is written as 5. BitConverter uses
            // the machine byte order, which on Windows x86 and x64 gives the bytes 05 00 00 00.
            UInt32 uiCSum = (UInt32)_uiCSum;

            bRawcSum = BitConverter.GetBytes(uiCSum).ToArray();

            try
            {
                FileStream F;
                F = new FileStream(strBinFileSpec, FileMode.Append);

                BinaryWriter w = new BinaryWriter(F);
                
                w.Write(bRawcSum, 0, bRawcSum.Length);

                w.Flush();
                w.Close();
                F.Close();
            }
            catch (Exception)
            {
                iRet = -6;      // error open file 
            }

            return iRet;
        }

    }
}
