using System.IO;
using VelraBex.Common.Common;

namespace VelraBex.Common.Common.Utils
{
    /// <summary>
    /// Reads a setting file line by line, whatever its packing (plain, gzip, zip).
    /// </summary>
    public interface IEPFileReader : System.IDisposable
    {
        void BeginRead(string fileName);
        ConfigurationStructure Structure { get; }
        StreamReader Reader { get; }
        Stream Stream { get; }
    }
}
