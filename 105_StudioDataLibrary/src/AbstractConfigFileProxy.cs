using System.Diagnostics.CodeAnalysis;
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Library
{
    /// <summary>
    /// AbstractConfigFileProxy provides a base class for the file proxies
    /// that can be created, read, written, extracted and sent.
    /// </summary>
    public abstract class AbstractConfigFileProxy : AbstractFileProxy
    {
        /// <summary>
        /// Subclasses must implement the whole create, read, write, extract and send cycle for
        /// their file type.
        /// </summary>
        public abstract void Create();
        public abstract void Read();
        public abstract void Write();
        public abstract void Extract();
        public abstract void Send();

        protected AbstractConfigFileProxy(DataFile element)
            : base(element)
        {
        }
    }
}
