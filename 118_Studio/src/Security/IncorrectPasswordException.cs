using System;

namespace Studio.Security
{
    /// <summary>
    /// Raised by <see cref="PasswordManager.ChangePassword"/> when the old password does not match.
    /// </summary>
    public class IncorrectPasswordException : Exception
    {
        public IncorrectPasswordException(string message)
            : base(message)
        {
        }
    }
}
