using System;

namespace TORVATRA.Driver.Exceptions
{
    /// <summary>
    /// The registry holds no data-model folder to install into.
    /// </summary>
    [Serializable]
    public class DataModelPathRegistryNotFound : Exception
    {
        public DataModelPathRegistryNotFound(string message)
            : base(message)
        {
        }
    }
}
