using B = Studio.Data.Model;
using C = Studio.Data.Model.Configuration;

namespace Studio.Data.Library.File
{
	/// <summary>
	/// File proxy for exported or temporary files that live outside the storage, at ExternalPath.
	/// </summary>
	public interface IExternalFileProxy : IFileProxy, IElementProxy<C.DataFile>, IElementProxy, B.IProtocolType
    {
        /// <summary>
        /// Gets or sets whether export or temporary file attribute.
        /// </summary>
        bool IsTemporary { get; set; }

        /// <summary>
        /// Gets or sets external path of export or temporary file.
        /// </summary>
        string ExternalPath { get; set; }
    }
}
