/*
 * Reads an uncompressed file as text. BeginRead opens it and wraps it in a StreamReader that
 * detects a byte order mark and otherwise uses UTF-8. Dispose releases the reader, then the
 * stream, so it must follow BeginRead.
 */
using System;
using System.IO;
using System.Text;

namespace VelraBex.Common.Common.Utils
{
    public class PlainFileReader : IEPFileReader, IDisposable
    {
        private const int BufferSize = 1024;

        public PlainFileReader(ConfigurationStructure structure)
        {
            Structure = structure;
        }

        public void Dispose()
        {
            Reader.Dispose();
            Reader = null;

            Stream.Dispose();
            Stream = null;
        }

        public void BeginRead(string fileName)
        {
            Stream = FileHelper.SafeOpenRead(fileName);
            Reader = new StreamReader(Stream, Encoding.UTF8, true, BufferSize);
        }
        
        public ConfigurationStructure Structure { get; private set; }
        public StreamReader Reader { get; private set; }
        public Stream Stream { get; private set; }
    }
}
