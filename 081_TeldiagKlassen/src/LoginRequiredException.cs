/*
 * Exception that carries only a message.
 */
using System;

public class LoginRequiredException : Exception
{
    public LoginRequiredException(string message) : base(message)
    {
    }
}
