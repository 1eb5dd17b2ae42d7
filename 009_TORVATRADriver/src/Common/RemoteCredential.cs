using System;
using TORVATRA.Driver.ServiceSharedClasses;

namespace TORVATRA.Driver.Common
{
    /// <summary>
    /// Credentials the service uses to reach a remote path.
    /// </summary>
    [Serializable]
    public class RemoteCredential
    {
        public AuthData AuthObject { get; set; }

        /// <summary>
        /// The remote path the credentials are for.
        /// </summary>
        public string Path { get; set; }
    }
}
