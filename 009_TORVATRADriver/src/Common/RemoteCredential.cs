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
    }
}
