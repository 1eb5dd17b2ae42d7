using System;

namespace TORVATRA.Driver.ServiceSharedClasses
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
