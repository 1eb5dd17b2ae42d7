/*
 * Base class for the byte transports. When stream is set, SerialKomm copies the buffers it reads
 * and writes into it.
 */
using System.IO;

public abstract class IKomm
{
	protected bool bSuccess;

	protected bool bKommStatus;

	protected int dwErr;

	protected static int ErrorCode;

	protected FileStream stream;

	public abstract int ReadString(byte[] buffer, int maxRead);

	public abstract int WriteString(byte[] buffer, int bytesToWrite);

	public abstract void Close();
}
