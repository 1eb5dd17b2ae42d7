using System;

namespace JaldeMex.SesuBrick.Logger
{
    public static class ExceptionExtensions
    {
        /// <summary>
        /// Writes the exception to the error log and returns its message for the user.
        /// </summary>
        public static string Log(this Exception exception)
        {
            ErrorLogger.Invoke(exception.ToString());
            return exception.Message;
        }
    }
}
