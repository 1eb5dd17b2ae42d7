/*
 * Carries a downloaded document's content stream, file name and size; the size is nullable and may
 * be unknown.
 */
using System.IO;

namespace SR.Services.WebAPI.Contracts.Data
{
    public class DocumentDownloadResult
    {
        public Stream ContentStream { get; set; }

        public string Filename { get; set; }

        public long? Size { get; set; }
    }
}
