/*
 * Device proxy for the VelraBex protocol that keeps a template file in a folder under the device's
 * path and extracts the order code from it. At construction, and again after AddTemplateFile
 * copies a new template in, ReadDeviceInfoFromTemplateFile unpacks the template into a temp file,
 * reads it as UTF-8 lines and picks the order code parameter that fits the device type. Decompress
 * first calls ReadHeader, which checks the header and leaves the stream at the start of the gzip
 * data, then inflates the rest. Failures are logged or swallowed instead of thrown, so OrderCode
 * may stay null or become empty.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;
using Studio.Data.Model;
using Studio.Settings;
using Studio.Data.Model.Configuration;
using Melrovex.Globalization;
using System.IO;
using System.IO.Compression;
using Studio.Logger;

namespace Studio.Data.Library.Device
{
    /// <summary>
    /// Device proxy for EPro device.
    /// </summary>
    public class EProDeviceProxy : AbstractDeviceProxy
    {
        /// <summary>
        /// The template path is the device's full path from FileUtilities.GetFullPath, then this
        /// folder, then this file name.
        /// </summary>
        internal static string TemplateFolderName = "template";
        internal static string TemplateFileName = "template.epz";

        /// <summary>
        /// P3 devices keep their order code under the first name, every other device type under the
        /// second.
        /// </summary>
        internal static string P3OrderCodeParamName = "OrderCode";
        internal static string P5OrderCodeParamName = "FlashOrderCode";

        /// <summary>
        /// In the unpacked template a parameter block starts with a line "PARAMETER:&lt;name&gt;"
        /// and holds a line starting with "Value:".
        /// </summary>
        private static string ParameterLabel = "PARAMETER:";
        private static string ValueLabel = "Value:";

        #region Constructor
        /// <summary>
        /// constructor.
        /// </summary>
        /// <param name="element"></param>
        public EProDeviceProxy(Studio.Data.Model.Configuration.DataDevice element)
            : base(element)
        {
            // Reads the order code at once; with no template file OrderCode stays null.
            this.ReadDeviceInfoFromTemplateFile();

            // Set true for every instance, whether a template exists or not.
            this.IsBridgeInitialized = true;
        }
        #endregion

        #region Methods

        /// <inheritdoc />
        public override string DeviceProtocol
        {
            get
            {
                return "VelraBex";
            }
        }

        /// <inheritdoc />
        public override void Validate()
        {
            //Nothing to do
        }

        [Browsable(false)]
        public string EProTemplateFolderPath
        {
            get { return System.IO.Path.Combine(FileUtilities.GetFullPath(this.Data), TemplateFolderName); }
        }

        [Browsable(false)]
        public string EProTemplateFilePath
        {
            get { return System.IO.Path.Combine(this.EProTemplateFolderPath, TemplateFileName); }
        }

        [GlobalizedCategory("DeviceInformation"), GlobalizedDisplayName("OrderCode"), GlobalizedDescription("OrderCode"), ReadOnly(true)]
        public string OrderCode { get; private set; }

        /// <summary>
        /// Add new Template file to this device
        /// </summary>
        /// <param name="srcTemplatePath">Template path to be imported</param>
        public void AddTemplateFile(string srcTemplatePath)
        {
            // Creates the folder if needed, overwrites any existing template, then re-reads the
            // order code. Any exception, such as a missing source file, is swallowed without
            // logging, so the caller gets no sign of failure and OrderCode keeps its old value if
            // the copy failed.
            try
            {
                if (!Directory.Exists(this.EProTemplateFolderPath))
                {
                    Directory.CreateDirectory(this.EProTemplateFolderPath);
                }

                System.IO.File.Copy(srcTemplatePath, this.EProTemplateFilePath, true);

                this.ReadDeviceInfoFromTemplateFile();

            }
            catch (Exception)
            {
            }
        }

        private void ReadDeviceInfoFromTemplateFile()
        {
            try
            {
                // if file doesn't exist
                if (!System.IO.File.Exists(this.EProTemplateFilePath))
                {
                    // No template: return early and leave OrderCode unchanged.
                    return;
                }

                //  Decompress Template File
                var unpackedTmpPath = System.IO.Path.GetTempFileName();
                // The result is not checked. GetTempFileName has already created an empty file, so
                // if decompression fails the read below yields no lines and OrderCode becomes an
                // empty string.
                this.Decompress(this.EProTemplateFilePath, unpackedTmpPath);

                string[] unpackedContent = System.IO.File.ReadAllLines(unpackedTmpPath, Encoding.UTF8);

                // If Data is not a DataDevice the null-conditional yields null, the comparison is
                // false and the FlashOrderCode branch is taken.
                if (
                    (this.Data as DataDevice)?.DeviceType == (int)Magellis.Devices.DeviceType.P3
                    )
                {
                    this.OrderCode = this.GetParameterValueFromFileContent(unpackedContent, P3OrderCodeParamName);
                }
                else
                {
                    this.OrderCode = this.GetParameterValueFromFileContent(unpackedContent, P5OrderCodeParamName);
                }

            }
            catch (Exception exc)
            {
                // Errors are logged, and OrderCode keeps the value it had before this call.
                EventLogger.Instance.WriteException(exc);
            }
        }

        private string GetParameterValueFromFileContent(string[] lines, string paramName)
        {
            // Example: for lines "PARAMETER:OrderCode", "Value: AB12", "PARAMETER:Next", SkipWhile
            // stops at the exact trimmed, case-sensitive header, Skip(1) drops it, and TakeWhile
            // stops before the next PARAMETER: line, leaving only "Value: AB12".
            var skippedFile =
                lines.SkipWhile(x => !x.Trim().Equals(EProDeviceProxy.ParameterLabel + paramName))
                    .Skip(1)
                    .TakeWhile(x => !x.Trim().StartsWith(EProDeviceProxy.ParameterLabel)).ToList();

            string value = string.Empty;

            if (skippedFile.Count > 0)
            {
                var valueLine = skippedFile.Where(x => x.Trim().StartsWith(EProDeviceProxy.ValueLabel)).FirstOrDefault();
                if (valueLine != null)
                {
                    // Splitting into at most two parts keeps later colons in the value: "Value:
                    // 12:34" gives "12:34".
                    string[] arrValue = valueLine.Split(new char[] { ':' }, 2);
                    if (arrValue.Length > 1)
                    {
                        value = arrValue[1].Trim(); // dont need to store "Value:" text.
                    }
                }
            }

            // Empty when the parameter or its Value line is missing.
            return value;
        }

        private bool Decompress(string epzFilePath, string decompressedFilePath)
        {
            bool success = true;

            try
            {
                using (FileStream fileStream = System.IO.File.Open(epzFilePath, FileMode.Open, FileAccess.Read))
                {
                    // GZipStream reads from the position ReadHeader leaves; on false no output
                    // file is written and false is returned.
                    success = this.ReadHeader(fileStream);

                    // if compress file is recognized
                    if (success)
                    {
                        using (FileStream decompressedStream = System.IO.File.Create(decompressedFilePath))
                        {
                            using (GZipStream decompressionStream = new GZipStream(fileStream, CompressionMode.Decompress))
                            {
                                decompressionStream.CopyTo(decompressedStream);
                            }
                        }
                    }
                }
            }
            catch (System.Exception exc)
            {
                EventLogger.Instance.WriteException(exc);
                success = false;
            }

            return success;
        }

        /// <summary>
        /// Accepts two layouts. A bare file starting with the GZipHeader bytes is rewound to offset
        /// 0. The wrapped layout has a 3-byte cookie equal to EPCCookie, a 3-byte type whose first
        /// two bytes must equal EPCFileStype, a 4-byte length and an 8-byte field, so the gzip
        /// header must start at offset 3+3+4+8 = 18, and the stream is rewound there. A short read
        /// or any mismatch returns false.
        /// </summary>
        private bool ReadHeader(FileStream stream)
        {
            int EPCCookieLen = 3;

            int EPCFileTypeLen = 3;

            int EPCDataBufferLenLen = 4;

            int EPCPreConfigLen = 8;

            byte[] EPCCookie = new byte[] { 0x45, 0x50, 0x43 }; // 'E''P''C' prefix

            byte[] GZipHeader = new byte[] { 0x1f, 0x8b, 0x08 };

            byte[] EPCFileStype = new byte[] { 0x00, 0x01 }; // normal:0x00, config:0x01

            List<byte> buffer = new List<byte>();

            //  1 - Check header [EPC]
            byte[] btEPCCookie = new byte[EPCCookieLen];
            if (stream.Read(btEPCCookie, 0, btEPCCookie.Length) == btEPCCookie.Length)
            {
                if (btEPCCookie.SequenceEqual(EPCCookie))
                {
                    buffer.AddRange(btEPCCookie);
                }
                else if (btEPCCookie.SequenceEqual(GZipHeader))
                {
                    // in order to read file as gzip.
                    stream.Position -= EPCCookieLen;
                    return true;
                }
                else
                {
                    return false; // plain file, we return
                }
            }
            else
            {
                return false;
            }

            // 2 - Check file type.
            byte[] btEPCFileType = new byte[EPCFileTypeLen];
            if (stream.Read(btEPCFileType, 0, btEPCFileType.Length) == btEPCFileType.Length)
            {
                if (btEPCFileType.Take(EPCFileStype.Length).SequenceEqual(EPCFileStype))
                {
                    buffer.AddRange(btEPCFileType);
                }
                else
                {
                    return false; // invalid file type
                }
            }
            else
            {
                return false;
            }

            // 3 - Read the data buffer length
            byte[] btEPCDataBufferLen = new byte[EPCDataBufferLenLen];
            // The length and the 8-byte field are read only to move past them; their values are
            // not checked.
            if (stream.Read(btEPCDataBufferLen, 0, btEPCDataBufferLen.Length) == btEPCDataBufferLen.Length)
            {
                buffer.AddRange(btEPCDataBufferLen);
            }
            else
            {
                return false;
            }

            // 4 - Read the PreConfiguration Size
            byte[] btEPCPreConfigSize = new byte[EPCPreConfigLen];
            if (stream.Read(btEPCPreConfigSize, 0, btEPCPreConfigSize.Length) == btEPCPreConfigSize.Length)
            {
                buffer.AddRange(btEPCPreConfigSize);
            }
            else
            {
                return false;
            }

            // 5 - Read the next gzip data header (File type Story file)
            if (stream.Read(btEPCCookie, 0, btEPCCookie.Length) == btEPCCookie.Length)
            {
                // The btEPCCookie array is reused to read the next three bytes.
                if (btEPCCookie.SequenceEqual(GZipHeader))
                {
                    // used for unpacking next epc file with gzip
                    stream.Position -= EPCCookieLen;
                }
                else
                {
                    return false; // plain file, we return
                }
            }
            else
            {
                return false;
            }

            return true;
        }
        #endregion
    }
}
