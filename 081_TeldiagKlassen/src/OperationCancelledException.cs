/*
 * Exception with no message or data of its own.
 */
using System;

public class OperationCancelledException : Exception
{
	public OperationCancelledException()
	{
	}
}
