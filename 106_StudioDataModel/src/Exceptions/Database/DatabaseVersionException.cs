/*
 * Serializable exception for a database version mismatch, keeping the expected and existing
 * versions as read-only properties.
 */
using System;

namespace Studio.Data.Model.Exceptions.Database
{
    [Serializable]
    public class DatabaseVersionException : Exception
    {
        /// <summary>
        /// The expected version doubles as the exception message, so Message shows it without the
        /// existing version.
        /// </summary>
        public DatabaseVersionException(string expectedVersion, string existVersion)
            : base(expectedVersion)
        {
            this.ExpectedVersion = expectedVersion;
            this.ExistVersion = existVersion;
        }

        public string ExpectedVersion
        {
            get;
            private set;
        }

        public string ExistVersion
        {
            get;
            private set;
        }
    }
}
