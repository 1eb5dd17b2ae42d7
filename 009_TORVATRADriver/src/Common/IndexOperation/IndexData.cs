using System;
using System.Linq;
using TORVATRA.Driver.Common.IndexOperation.Readers;
using TORVATRA.Driver.Common.IndexOperation.Updaters;

namespace TORVATRA.Driver.Common.IndexOperation
{
    /// <summary>
    /// A Service class
    /// </summary>
    public abstract class IndexData : IDisposable
    {       
        /// <summary>
        /// read data from index
        /// </summary>
        /// <param name="reader">Reader class implemantation</param>
        public abstract void Read(IReader reader);

        /// <summary>
        /// update data in index
        /// </summary>
        /// <param name="updater">Updater class implemantation</param>
        public abstract void Update(IUpdater updater);

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public abstract void Dispose();
    }
}
