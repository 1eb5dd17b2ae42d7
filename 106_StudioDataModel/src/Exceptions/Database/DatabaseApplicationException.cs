/*
 * Serializable exception that carries only a message string for database application failures.
 */
using System;

namespace Studio.Data.Model.Exceptions.Database
{
    [Serializable]
    public class DatabaseApplicationException : Exception
    {
        public DatabaseApplicationException(string message)
            : base(message)
        {
        }
    }
}
