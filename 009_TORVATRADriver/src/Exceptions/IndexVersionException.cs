using System;

namespace TORVATRA.Driver.Exceptions
{
    /// <summary>
    /// An index written by another version than the one this driver reads.
    /// </summary>
    [Serializable]
    public class IndexVersionException : Exception
    {
        public IndexVersionException(string message, string expectedVersion, string foundVersion)
            : base(message)
        {
            ExpectedVersion = expectedVersion;
            FoundVersion = foundVersion;
        }

        protected IndexVersionException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
            ExpectedVersion = info.GetString("ExpectedVersion");
            FoundVersion = info.GetString("FoundVersion");
        }

        public string ExpectedVersion { get; private set; }

        public string FoundVersion { get; private set; }

        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("ExpectedVersion", ExpectedVersion);
            info.AddValue("FoundVersion", FoundVersion);
        }
    }
}
