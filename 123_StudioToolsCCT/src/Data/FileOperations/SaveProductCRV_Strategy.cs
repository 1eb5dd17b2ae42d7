/*
 * Writes a curve file in two passes to the same path. The first pass writes a text header of
 * labelled lines in Curve.Encoding_CrvFile, ended by SaveCurveCSV.CONTROL_Z. The second pass
 * reopens the file for appending and adds a binary block: the language version, template name,
 * formula name, point count, one UInt32 per point, and finally a CRC over that block. On
 * big-endian hosts, each number's bytes go through CRC16Support.ReverseByteTable before they are
 * written. SaveCurve returns -1 when the curve or its path is missing, -2 if any step throws, and
 * 0 otherwise.
 */
#region NameSpaces
using System;
using System.IO;
using System.Text;
using System.Collections.Generic;
using Studio.Tools.CCT.Data.FileOperations.Abstracts;
using Studio.Tools.CCT.Data.FileOperations.Interfaces;
#endregion

namespace Studio.Tools.CCT.Data.FileOperations
{
    public class SaveProductCRV_Strategy : ISaveCurveStrategy
    {
        public int SaveCurve(Curve cv)
        {
            if (cv == null)
                return -1;

            string strFullPath = cv.FilePath;
            if (strFullPath == null || String.Empty == strFullPath)
                return -1;

            BinaryWriter bw = null;
            FileStream fs = null;

            Encoding enc = Curve.Encoding_CrvFile;
            
            try
            {
                // The false argument overwrites any existing file. The inner finally closes this
                // writer, which flushes the text before the append stream opens, so the binary
                // block starts after CONTROL_Z.
                StreamWriter sw = new StreamWriter(strFullPath, false, enc);
                try
                {
                    sw.NewLine = SaveCurveCSV.NEW_LINE;
                    sw.WriteLine(SaveCurveCSV.APP + cv.App);
                    string curveTypeAsString = string.Empty;
                    // Curves created BySend use TypeForSend here and NameLowFormatedAsLowHigh for
                    // the reference line. All other creation methods use Type and
                    // NameLowHighFormated.
                    if (cv.CreationMethod == Curve.CurveCreationMethod.BySend)
                    {
                        curveTypeAsString = cv.TypeForSend;
                    }
                    else
                    {
                        curveTypeAsString = cv.Type;
                    }                    
                    sw.WriteLine(SaveCurveCSV.TYPE + curveTypeAsString);
                    sw.WriteLine(SaveCurveCSV.FORMAT + cv.Format);
                    sw.WriteLine(SaveCurveCSV.MODEL + cv.Model);
                    sw.WriteLine(SaveCurveCSV.VERSION + cv.Version);
                    sw.WriteLine(SaveCurveCSV.DOMAIN + cv.Domain);
                    sw.WriteLine(SaveCurveCSV.SUBDOMAIN + cv.SubDomain);
                    string referenceName = string.Empty;
                    if (cv.CreationMethod == Curve.CurveCreationMethod.BySend)
                    {
                        referenceName = cv.NameLowFormatedAsLowHigh;
                    }
                    else
                    {
                        referenceName = cv.NameLowHighFormated;
                    }
                    sw.WriteLine(SaveCurveCSV.REFERENCE + referenceName);
                    sw.WriteLine(SaveCurveCSV.DESCRIPTION + cv.Description);
                    sw.WriteLine(SaveCurveCSV.BLANC_RECORD);


                    // Write is used instead of WriteLine, so no line break follows this marker and
                    // the binary data begins directly after it.
                    sw.Write(SaveCurveCSV.CONTROL_Z);
                }
                finally
                {
                    sw.Close();
                }

                fs = new FileStream(strFullPath, FileMode.Append, FileAccess.Write);
                bw = new BinaryWriter(fs, enc);


                //creating list to calculate crc
                List<byte> dataArray = new List<byte>();

                //write lang
                byte[] dataAsByteArray = BitConverter.GetBytes(Curve.LanguageVersion);
                // BitConverter yields host byte order, and this branch runs only on big-endian
                // hosts. The same check repeats for the point count, each point and the CRC.
                if(!BitConverter.IsLittleEndian) {
                    dataAsByteArray = CRC16Support.ReverseByteTable(dataAsByteArray);
                }
                bw.Write((dataAsByteArray));
                // Every binary field is also appended to dataArray, so the CRC covers everything
                // from the language version through the last point, but not the text header.
                AddToByteArray(dataAsByteArray, dataArray);

                //write model name
                dataAsByteArray = Curve.ConvertToByteArray(cv.TemplateNameFormated);               
                // BinaryWriter.Write(byte[]) writes the converted name bytes raw, with no length
                // prefix.
                bw.Write(dataAsByteArray);
                AddToByteArray(dataAsByteArray, dataArray);

                //write formula name
                dataAsByteArray = Curve.ConvertToByteArray(cv.FormulaName);
                bw.Write(dataAsByteArray);
                AddToByteArray(dataAsByteArray, dataArray);

                //write number of records
                dataAsByteArray = BitConverter.GetBytes((UInt32)cv.Points.Count);
                // The count is taken before sorting and includes every point. No point is skipped
                // below, so it matches the number of point records written.
                if (!BitConverter.IsLittleEndian)
                    dataAsByteArray = CRC16Support.ReverseByteTable(dataAsByteArray);

                bw.Write(dataAsByteArray);
                AddToByteArray(dataAsByteArray, dataArray);


                //write curve points
                double dUnsigned = Int32.MaxValue;
                
                // The list is sorted in place, so records follow CurvePoint's comparison order.
                cv.Points.Sort();
                int counter = 0;
                foreach (CurvePoint cp in cv.Points)
                {
                    double valueA = 0.0;
                    UInt32 valueUnsigned = 0;
                    counter = counter +1;
                    try
                    {
                        valueA = (cp.Y*1000);
                    }
                    catch(Exception)
                    {
                        valueA = Double.MaxValue;
                    }
                    // An infinite Y is stored as 0 before any division.
                    if ((cp.Y == Double.PositiveInfinity) || (cp.Y == Double.NegativeInfinity))
                    {
                        valueUnsigned = 0;
                    }
                    else
                    {
                        try
                        {
                            // Each point stores Int32.MaxValue divided by Y in milliamps, rounded
                            // to nearest by Convert.ToUInt32. For example, Y = 2 gives 2147483647
                            // / 2000 = 1073741.82, which is stored as 1073742. A zero Y divides to
                            // infinity, while NaN or a quotient below -0.5 falls outside UInt32,
                            // so Convert throws and UInt32.MaxValue is stored. A very large Y
                            // rounds down to 0.
                            valueUnsigned = Convert.ToUInt32(dUnsigned / valueA);
                        }
                        catch(Exception)
                        {
                            valueUnsigned = UInt32.MaxValue;
                        }
                    }
                    dataAsByteArray = BitConverter.GetBytes(valueUnsigned);
                    if (!BitConverter.IsLittleEndian)
                        dataAsByteArray = CRC16Support.ReverseByteTable(dataAsByteArray);

                    bw.Write(dataAsByteArray);
                    AddToByteArray(dataAsByteArray, dataArray);
                }


                //write crc (field: verify code)
                dataAsByteArray = BitConverter.GetBytes(CRC16Support.GenerateCRC(dataArray.ToArray()));
                if (!BitConverter.IsLittleEndian)
                    dataAsByteArray = CRC16Support.ReverseByteTable(dataAsByteArray);

                // The CRC bytes are not added to dataArray. Their width follows the return type of
                // GenerateCRC through the matching BitConverter.GetBytes overload.
                bw.Write(dataAsByteArray);

            }
            catch (Exception)
            {                
                // Any failure in either pass returns -2. Whatever was written before the failure
                // remains in the file.
                return -2;
            }
            finally
            {
                if (bw != null)
                    bw.Close();
                if (fs != null)
                    fs.Close();
            }

            return 0;
        }

        /// <summary>
        /// Copies each byte into the CRC list. Exceptions are handed to PrintException and not
        /// rethrown, so they do not reach SaveCurve's catch.
        /// </summary>
        private void AddToByteArray(byte[] dataAsByte, List<byte> byteArray)
        {
            try
            {
                foreach (var item in dataAsByte)
                {
                    byteArray.Add(item);
                }
            }
            catch (System.Exception ex)
            {
                PrintException(ex);
            }
        }

        private void AddToByteArray(string dataAsString, List<byte> dataArray, Encoding encoding)
        {
            try
            {
                byte[] dataAsByte = encoding.GetBytes(dataAsString);
                AddToByteArray(dataAsByte, dataArray);
            }
            catch (System.Exception ex)
            {
                PrintException(ex);
            }
        }

        private static void PrintException(System.Exception e)
        {
        }
    }
}
