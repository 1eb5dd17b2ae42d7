/*
 * Reads a VF2 file line by line through an IEPFileReader and stops at a footer line or a line
 * starting with Brake. The constructor opens the file and takes its structure, MoveNext advances
 * and counts lines, and Dispose releases the reader once.
 */
using System;
using VelraBex.Common.Common;
using VelraBex.Common.Common.Utils;
using VelraBex.Infrastructure.Exceptions;

namespace VelraBex.Common.VF2File
{
    public class VF2Enumerator : IDisposable
    {
        protected const string Footer = "*** END OF DOCUMENT ***";
        protected bool _isDisposed;
        protected VF2ErrorLogger _vf2Logger;

        /// <summary>
        /// BeginRead runs before Structure is read, so the structure comes from the opened file.
        /// </summary>
        public VF2Enumerator(IEPFileReader reader, string fileName, VF2ErrorLogger vf2Logger)
        {
            Reader = reader;
            Reader.BeginRead(fileName);
            ConfigStructure = Reader.Structure;
            _vf2Logger = vf2Logger;
        }

        public IEPFileReader Reader { get; set; }

        public string Current { get; protected set; }

        /// <summary>
        /// Returns 0 when there is no stream.
        /// </summary>
        public long Position => Reader.Stream?.Position ?? 0;

        public long LineNo { get; protected set; }
        public string Brake { get; set; }

        public ConfigurationStructure ConfigStructure { get; }

        public void Dispose()
        {
            if (_isDisposed) return;

            Reader?.Dispose();
            Reader = null;

            _isDisposed = true;
        }

        /// <summary>
        /// The footer or Brake line is still counted and kept in Current before false is returned.
        /// End of file throws instead.
        /// </summary>
        public virtual bool MoveNext()
        {
            Current = Reader.Reader.ReadLine();
            if (Current == null)
            {
                EPLogger.Current.Error(Infrastructure.Enums.LogPrefix.Core, "Unexpected end of file.");
                throw new InvalidVF2TemplateException("VF2Enumerator.MoveNext  Unexpected end of file");
            }

            LineNo++;

            return !IsEndOfEnumeration();
        }

        ~VF2Enumerator()
        {
            Dispose();
        }

        public virtual void Reset()
        {
        }

        /// <summary>
        /// Ordinal comparison, so a footer in other casing does not match.
        /// </summary>
        public bool IsEndOfEnumeration()
        {
            return Current == null || (Brake != null && Current.StartsWith(Brake, StringComparison.Ordinal)) ||
                   Current.StartsWith(Footer, StringComparison.Ordinal);
        }
    }
}
