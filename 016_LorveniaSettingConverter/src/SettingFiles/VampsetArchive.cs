/*
 * Detects whether a setting file is a plain VF2 text document, a gzip stream with or without an
 * EPC header, or a zip archive. It then makes the VF2 content available at VampsetFilePath: the
 * source itself for VF2, a temporary file otherwise. Compress writes an edited VF2 file back in
 * the shape of the source, as an EPC-wrapped gzip stream, as a copy of the zip with its setting
 * entry replaced, or as a moved VF2 file. Failures go into the inherited error collection and show
 * as a false return instead of being thrown.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Properties;

namespace Lorvenia.SettingConverter.SettingFiles
{
    public class VampsetArchive : ErrorCollection
    {
        /// <summary>
        /// A plain VF2 document starts with three asterisks, matching the header line that
        /// IsVampsetFile looks for in zip entries.
        /// </summary>
        private readonly static byte[] Vf2FileSignatureBytes = new byte[] { (byte)'*', (byte)'*', (byte)'*' };
        /// <summary>
        /// Checked both at the very start of the file and right after the EPC header.
        /// </summary>
        private readonly static byte[] GZipDeflateFileSignatureBytes = new byte[] { 0x1F, 0x8B, 8 };
        private readonly static byte[] ZipDeflateFileSignatureBytes = new byte[] { (byte)'P', (byte)'K' };

        /// <summary>
        /// The signature, version and reserved bytes form the EPC header that CompressGZip writes;
        /// ReadHeader checks only the signature and the length of the other fields.
        /// </summary>
        private readonly static byte[] VelraBexFileSignatureBytes = new byte[] { (byte)'E', (byte)'P', (byte)'C' };
        private readonly static byte[] VelraBexFileVersionBytes = new byte[] { (byte)0, (byte)1, (byte)0 };
        private readonly static byte[] VelraBexFileReservedBytes = new byte[] { (byte)0, (byte)0, (byte)0, (byte)0 };

        private const int FileSignatureByteCount = 3;
        /// <summary>
        /// The data length is stored as the 8 bytes BitConverter produces for a long.
        /// </summary>
        private const int CompressedDataLengthByteCount = 8;

        private readonly string filePath;
        /// <summary>
        /// Set by Decompress and Compress; Clear relies on it to tell a temporary VampsetFilePath
        /// from the user's own source file.
        /// </summary>
        private VampsetArchiveType fileType;

        /// <summary>
        /// Null until Decompress runs for a known type. For VF2 it is the source path; otherwise it
        /// is a temporary file, which stays set even when unpacking fails so that Clear can remove
        /// it.
        /// </summary>
        public string VampsetFilePath { get; private set; }

        public VampsetArchive(string filePath)
        {
            this.filePath = filePath;
            // Unknown keeps Clear from deleting anything before the first detection.
            this.fileType = VampsetArchiveType.Unknown;
        }

        public void Clear()
        {
            // Only gzip and zip sources produce a temporary file; a VF2 path is the source and
            // must not be deleted.
            if (VampsetFilePath != null)
            {
                switch (fileType)
                {
                    case VampsetArchiveType.GZipDeflate:
                    case VampsetArchiveType.ZipDeflate:
                        try
                        {
                            if (File.Exists(VampsetFilePath))
                            {
                                File.Delete(VampsetFilePath);
                            }
                        }
                        catch (Exception ex)
                        {
                            AddException(Resources.AnExceptionOccurredWhileDeletingTheFile, VampsetFilePath, ex.Message);
                        }
                        break;
                }
            }

            // The path is dropped even when deletion failed, so a later Clear will not retry it.
            VampsetFilePath = null;
        }

        public bool Decompress()
        {
            bool retVal = true;

            // Clearing first removes the temporary file of an earlier call, so repeated Decompress
            // calls leave no files behind.
            ClearErrors();
            Clear();

            fileType = GetArchiveType(this.filePath);

            switch (fileType)
            {
                case VampsetArchiveType.Vf2:
                    VampsetFilePath = this.filePath;
                    break;
                case VampsetArchiveType.GZipDeflate:
                    retVal = DecompressGZipDeflate();
                    break;
                case VampsetArchiveType.ZipDeflate:
                    retVal = DecompressZipDeflate();
                    break;
                // Unknown types fail here; GetArchiveType has already recorded an error when it
                // could not read the file or enough header bytes.
                default:
                    retVal = false;
                    break;
            }

            return retVal;
        }

        private bool DecompressGZipDeflate()
        {
            bool retVal = true;

            try
            {
                // The temporary file exists before any reading starts, so a failure still leaves a
                // path for Clear to delete.
                VampsetFilePath = Path.GetTempFileName();

                using (FileStream sourceStream = File.Open(this.filePath, FileMode.Open, FileAccess.Read))
                {
                    // ReadHeader leaves the stream on the gzip signature, with or without an EPC
                    // header before it, so GZipStream starts at the compressed data.
                    retVal = ReadHeader(sourceStream);

                    if (retVal)
                    {
                        using (FileStream targetStream = File.Create(VampsetFilePath))
                        {
                            using (GZipStream decompressionStream = new GZipStream(sourceStream, CompressionMode.Decompress))
                            {
                                decompressionStream.CopyTo(targetStream);
                            }
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                AddException(Resources.AnExceptionOccurredWhileReadingTheFile, this.filePath, ex.Message);
                retVal = false;
            }

            return retVal;
        }

        private bool DecompressZipDeflate()
        {
            bool retVal = true;

            try
            {
                VampsetFilePath = Path.GetTempFileName();

                using (ZipArchive archive = ZipFile.OpenRead(this.filePath))
                {
                    // The first root-level entry whose text begins with the VF2 header line is
                    // taken; other entries are ignored.
                    ZipArchiveEntry entry = archive.Entries.FirstOrDefault(x => IsVampsetFile(x));

                    if (entry != null)
                    {
                        // Overwrite must be true because GetTempFileName has already created the
                        // empty target file.
                        entry.ExtractToFile(VampsetFilePath, true);
                    }
                    else
                    {
                        AddError(Resources.FileDoesNotContainSettingData, this.filePath);
                        retVal = false;
                    }
                }

            }
            catch (Exception ex)
            {
                AddException(Resources.AnExceptionOccurredWhileReadingTheFile, this.filePath, ex.Message);
                retVal = false;
            }

            return retVal;
        }

        /// <summary>
        /// Writes vampsetFilePath to targetArchiveFilePath in a format chosen by the target
        /// extension, compared case-insensitively. With .epz the output follows the source file's
        /// own type: a VF2 or gzip source becomes an EPC-wrapped gzip file, and a zip source
        /// becomes a zip copy. With .vf2 the file is simply moved. Clear runs first and deletes any
        /// temporary file left by an earlier Decompress of a gzip or zip source.
        /// </summary>
        public bool Compress(string vampsetFilePath, string targetArchiveFilePath)
        {
            bool retVal = true;

            ClearErrors();
            Clear();

            // Delete target archive file

            try
            {
                // Removing an existing target lets File.Move and File.Copy, which refuse to
                // overwrite, succeed later.
                if (File.Exists(targetArchiveFilePath))
                {
                    File.Delete(targetArchiveFilePath);
                }
            }
            catch (Exception ex)
            {
                // A failed delete stops here, before any output is written.
                AddException(Resources.AnExceptionOccurredWhileDeletingTheFile, targetArchiveFilePath, ex.Message);
                retVal = false;
            }

            if (retVal)
            {
                string sourceExtension = Path.GetExtension(this.filePath);
                string targetExtension = Path.GetExtension(targetArchiveFilePath);

                if (string.Compare(targetExtension, ".epz", StringComparison.OrdinalIgnoreCase) == 0)
                {
                    // The source path, not the file being written, decides between gzip and zip
                    // output.
                    fileType = GetArchiveType(this.filePath);

                    switch (fileType)
                    {
                        case VampsetArchiveType.Vf2:
                        case VampsetArchiveType.GZipDeflate:
                            retVal = CompressGZip(vampsetFilePath, targetArchiveFilePath);
                            break;
                        case VampsetArchiveType.ZipDeflate:
                            retVal = CompressZip(vampsetFilePath, targetArchiveFilePath);
                            break;
                        default:
                            AddError(string.Format(Globals.ErrorMessageFormatProvider, Resources.ConversionFileTypeToFileTypeIsNotSupported, sourceExtension, targetExtension));
                            retVal = false;
                            break;
                    }
                }
                else if (string.Compare(targetExtension, ".vf2", StringComparison.OrdinalIgnoreCase) == 0)
                {
                    // Target file is a VF2 file
                    retVal = CompressVf2(vampsetFilePath, targetArchiveFilePath);
                }
                else
                {                    
                    AddError(string.Format(Globals.ErrorMessageFormatProvider, Resources.ConversionFileTypeToFileTypeIsNotSupported, sourceExtension, targetExtension));
                    retVal = false;
                }
            }

            return retVal;
        }

        private bool CompressVf2(string vampsetFilePath, string targetArchiveFilePath)
        {
            bool retVal = true;

            try
            {
                // After a successful move vampsetFilePath no longer exists; on failure it is left
                // in place.
                File.Move(vampsetFilePath, targetArchiveFilePath);
            }
            catch (Exception ex)
            {
                AddException(Resources.AnExceptionOccurredWhileWritingTheFile, targetArchiveFilePath, ex.Message);
                retVal = false;
            }

            return retVal;
        }

        private bool CompressGZip(string vampsetFilePath, string targetArchiveFilePath)
        {
            bool retVal = true;

            try
            {
                // Compressing into memory first gives the compressed length, which the header
                // needs before the data.
                using (MemoryStream memoryStream = new MemoryStream(1024))
                {
                    // Compress decompressed vampset file to a memory stream

                    using (FileStream sourceStream = File.Open(vampsetFilePath, FileMode.Open, FileAccess.Read))
                    {
                        // Disposing the GZipStream flushes its final block before ToArray, and
                        // ToArray still works after the MemoryStream is closed along with it.
                        using (var compressionStream = new GZipStream(memoryStream, CompressionMode.Compress))
                        {
                            sourceStream.CopyTo(compressionStream);
                        }
                    }

                    // Write compressed vampset file to EPZ file

                    byte[] compressedData = memoryStream.ToArray();
                    byte[] dataLength = BitConverter.GetBytes((long)compressedData.Length);

                    using (var hashAlgorithm = SHA256.Create())
                    {
                        // The SHA-256 hash covers only the compressed bytes and is appended after
                        // them. The file is 3 + 3 + 4 + 8 = 18 header bytes, then the data, then
                        // 32 hash bytes, so 1000 compressed bytes give a 1050-byte file.
                        byte[] checksum = hashAlgorithm.ComputeHash(compressedData);

                        using (FileStream fileStream = File.Create(targetArchiveFilePath))
                        {
                            // Write EPC signature, data and checksum 
                            fileStream.Write(VelraBexFileSignatureBytes, 0, VelraBexFileSignatureBytes.Length);
                            fileStream.Write(VelraBexFileVersionBytes, 0, VelraBexFileVersionBytes.Length);
                            fileStream.Write(VelraBexFileReservedBytes, 0, VelraBexFileReservedBytes.Length);
                            fileStream.Write(dataLength, 0, dataLength.Length);
                            fileStream.Write(compressedData, 0, compressedData.Length);
                            fileStream.Write(checksum, 0, checksum.Length);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                AddException(Resources.AnExceptionOccurredWhileWritingTheFile, targetArchiveFilePath, ex.Message);
                retVal = false;
            }

            // The input file is deleted whether or not writing succeeded, and a failed delete also
            // makes the result false.
            try
            {
                if (File.Exists(vampsetFilePath))
                {
                    File.Delete(vampsetFilePath);
                }
            }
            catch (Exception ex)
            {
                AddException(Resources.AnExceptionOccurredWhileDeletingTheFile, vampsetFilePath, ex.Message);
                retVal = false;
            }

            return retVal;
        }

        private bool CompressZip(string vampsetFilePath, string targetArchiveFilePath)
        {
            bool retVal = true;

            try
            {
                // Copying the original archive keeps its other entries; Compress has already
                // deleted any existing target, since File.Copy will not overwrite.
                File.Copy(this.filePath, targetArchiveFilePath);

                using (ZipArchive archive = ZipFile.Open(targetArchiveFilePath, ZipArchiveMode.Update))
                {
                    ZipArchiveEntry entry = archive.Entries.FirstOrDefault(x => IsVampsetFile(x));

                    if (entry != null)
                    {
                        string fileName = entry.Name;

                        // The old entry is removed before the new one is added under the same
                        // name, because ZipArchive would otherwise keep both entries.
                        entry.Delete();
                        archive.CreateEntryFromFile(vampsetFilePath, fileName);
                    }
                    else
                    {
                        AddError(Resources.FileDoesNotContainSettingData, targetArchiveFilePath);
                        retVal = false;
                    }
                }
            }
            catch (Exception ex)
            {
                AddException(Resources.AnExceptionOccurredWhileWritingTheFile, targetArchiveFilePath, ex.Message);
                retVal = false;
            }

            try
            {
                if (File.Exists(vampsetFilePath))
                {
                    File.Delete(vampsetFilePath);
                }
            }
            catch (Exception ex)
            {
                AddException(Resources.AnExceptionOccurredWhileDeletingTheFile, vampsetFilePath, ex.Message);
                retVal = false;
            }

            return retVal;
        }

        /// <summary>
        /// Reads a fixed 18-byte prefix (signature, version, reserved and length fields) and checks
        /// signatures in order: VF2, then EPC or bare gzip, then the two-byte zip signature. A file
        /// shorter than 18 bytes is reported as unsupported even when its first bytes match.
        /// Example: a long enough file starting with P and K returns ZipDeflate.
        /// </summary>
        private VampsetArchiveType GetArchiveType(string filePath)
        {
            try
            {
                // FileShare.Read lets other readers keep the file open while it is inspected.
                using (FileStream stream = File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    int bytesToRead = FileSignatureByteCount + VelraBexFileVersionBytes.Length + VelraBexFileReservedBytes.Length + CompressedDataLengthByteCount;

                    byte[] signatureBytes = new byte[bytesToRead];
                    int bytesRead = stream.Read(signatureBytes, 0, signatureBytes.Length);

                    if (bytesRead != bytesToRead)
                    {
                        AddError(Resources.FileHasUnsupportedFileFormat, filePath);
                        return VampsetArchiveType.Unknown;
                    }

                    if (Enumerable.SequenceEqual(signatureBytes.Take(Vf2FileSignatureBytes.Length), Vf2FileSignatureBytes))
                    {
                        return VampsetArchiveType.Vf2;
                    }
                    else if (Enumerable.SequenceEqual(signatureBytes.Take(VelraBexFileSignatureBytes.Length), VelraBexFileSignatureBytes) ||
                        Enumerable.SequenceEqual(signatureBytes.Take(GZipDeflateFileSignatureBytes.Length), GZipDeflateFileSignatureBytes))
                    {
                        return VampsetArchiveType.GZipDeflate;
                    }
                    else if (Enumerable.SequenceEqual(signatureBytes.Take(ZipDeflateFileSignatureBytes.Length), ZipDeflateFileSignatureBytes))
                    {
                        return VampsetArchiveType.ZipDeflate;
                    }
                }
            }
            catch (Exception ex)
            {
                AddException(Resources.AnExceptionOccurredWhileReadingTheFile, filePath, ex.Message);
            }

            return VampsetArchiveType.Unknown;
        }

        /// <summary>
        /// Accepts two layouts. The first is a bare gzip stream, rewound by three bytes so
        /// GZipStream sees its signature. The second is an 18-byte EPC header, whose version,
        /// reserved and length fields are read and skipped, followed by a gzip signature that is
        /// rewound the same way. Any short read adds an unsupported-format error and returns false.
        /// </summary>
        private bool ReadHeader(FileStream stream)
        {
            try
            {
                byte[] signatureBytes = new byte[FileSignatureByteCount];

                // Read file signature bytes
                int bytesRead = stream.Read(signatureBytes, 0, signatureBytes.Length);

                if (bytesRead != signatureBytes.Length)
                {
                    AddError(Resources.FileHasUnsupportedFileFormat, stream.Name);
                    return false;
                }

                if (Enumerable.SequenceEqual(signatureBytes, GZipDeflateFileSignatureBytes))
                {
                    // Pro 4.0 compatibility (no EPC header)

                    stream.Position = stream.Position - FileSignatureByteCount;
                    return true;
                }
                else if (!Enumerable.SequenceEqual(signatureBytes, VelraBexFileSignatureBytes))
                {
                    AddError(Resources.FileHasUnsupportedFileFormat, stream.Name);
                    return false;
                }

                // Read VelraBex version bytes
                byte[] versionBytes = new byte[VelraBexFileVersionBytes.Length];

                bytesRead = stream.Read(versionBytes, 0, versionBytes.Length);

                if (bytesRead != versionBytes.Length)
                {
                    AddError(Resources.FileHasUnsupportedFileFormat, stream.Name);
                    return false;
                }

                // Read reserved bytes
                byte[] reservedBytes = new byte[VelraBexFileReservedBytes.Length];

                bytesRead = stream.Read(reservedBytes, 0, reservedBytes.Length);

                if (bytesRead != reservedBytes.Length)
                {
                    AddError(Resources.FileHasUnsupportedFileFormat, stream.Name);
                    return false;
                }

                // Read data length bytes
                byte[] dataLengthBytes = new byte[CompressedDataLengthByteCount];

                bytesRead = stream.Read(dataLengthBytes, 0, dataLengthBytes.Length);

                if (bytesRead != dataLengthBytes.Length)
                {
                    AddError(Resources.FileHasUnsupportedFileFormat, stream.Name);
                    return false;
                }

                // Read file signature bytes to verify it is a GZIP file
                bytesRead = stream.Read(signatureBytes, 0, signatureBytes.Length);

                if (bytesRead != signatureBytes.Length)
                {
                    AddError(Resources.FileHasUnsupportedFileFormat, stream.Name);
                    return false;
                }

                if (Enumerable.SequenceEqual(signatureBytes, GZipDeflateFileSignatureBytes))
                {
                    stream.Position = stream.Position - FileSignatureByteCount;
                    return true;
                }
            }
            catch (Exception ex)
            {
                AddException(Resources.AnExceptionOccurredWhileReadingTheFile, stream.Name, ex.Message);
            }

            return false;
        }

        /// <summary>
        /// Only entries at the archive root qualify. Peek guards against an empty entry, where
        /// ReadLine would return null; the first line is read as UTF-8 and must start with the
        /// document header text.
        /// </summary>
        private static bool IsVampsetFile(ZipArchiveEntry entry)
        {
            if (string.IsNullOrEmpty(Path.GetDirectoryName(entry.FullName)))
            {
                using (StreamReader stream = new StreamReader(entry.Open(), Encoding.UTF8))
                {
                    if (stream.Peek() != -1 && stream.ReadLine().StartsWith("*** VAMPSET DOCUMENT ***"))
                    {
                        return true;
                    }
                }
            }

            return false;
        }
    }
}
