using System;

namespace TORVATRA.Configuration
{
    /// <summary>
    /// The file with the DM servers data has no or an invalid structure.
    /// </summary>
    [Serializable]
    public class DMsServerFileException : Exception
    {
        public DMsServerFileException(string message)
            : base(message)
        {
        }
    }
}
