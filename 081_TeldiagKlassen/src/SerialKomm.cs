/*
 * A serial transport built on SerialPort: each constructor configures and opens the port, and
 * ReadString and WriteString move the bytes. When the inherited stream is set, they also copy the
 * buffer there. Most failures close the port before the exception is rethrown, so the instance
 * must be recreated to communicate again. A write timeout is the exception and leaves the port
 * open.
 */
using System;
using System.IO;
using System.IO.Ports;

public class SerialKomm : IKomm
{
	protected SerialPort port;

	public SerialKomm(SerialPortSettings settings)
	{
		try
		{
			SerialPort val = new SerialPort(settings.ComNr);
			port = val;
			val.BaudRate = settings.baudrate;
			port.Parity = settings.parity;
			// DataBits is first set to 8 and then to the configured value, so the port opens with
			// the configured value.
			port.DataBits = 8;
			port.StopBits = settings.stopBits;
			port.DataBits = settings.dataBits;
			// Both timeouts are in milliseconds, as SerialPort defines them.
			port.ReadTimeout = settings.timeout;
			port.WriteTimeout = settings.timeout;
			if (!port.IsOpen)
			{
				port.Open();
			}
		}
		catch (IOException ex)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex;
		}
		catch (ArgumentOutOfRangeException ex2)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex2;
		}
		catch (ArgumentNullException ex3)
		{
			if (port != null && port.IsOpen)
			{
				port.Close();
			}
			throw ex3;
		}
		catch (ArgumentException ex4)
		{
			if (port != null && port.IsOpen)
			{
				port.Close();
			}
			throw ex4;
		}
		catch (InvalidOperationException ex5)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex5;
		}
	}

	/// <summary>
	/// Same setup and failure handling as the settings constructor, with the values taken as
	/// arguments.
	/// </summary>
	public SerialKomm(string ComNr, int baudrate, Parity parity, int dataBits, StopBits stopBits, int timeout)
	{
		try
		{
			SerialPort val = new SerialPort(ComNr);
			port = val;
			val.BaudRate = baudrate;
			port.Parity = parity;
			port.DataBits = 8;
			port.StopBits = stopBits;
			port.DataBits = dataBits;
			port.ReadTimeout = timeout;
			port.WriteTimeout = timeout;
			if (!port.IsOpen)
			{
				port.Open();
			}
		}
		catch (IOException ex)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex;
		}
		catch (ArgumentOutOfRangeException ex2)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex2;
		}
		catch (ArgumentNullException ex3)
		{
			if (port != null && port.IsOpen)
			{
				port.Close();
			}
			throw ex3;
		}
		catch (ArgumentException ex4)
		{
			if (port != null && port.IsOpen)
			{
				port.Close();
			}
			throw ex4;
		}
		catch (InvalidOperationException ex5)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex5;
		}
	}

	/// <summary>
	/// Returns the count from SerialPort.Read, which can be less than nMaxRead because Read returns
	/// once some bytes are available. A timeout closes the port and rethrows.
	/// </summary>
	public override int ReadString(byte[] BufBytes, int nMaxRead)
	{
		FileStream val;
		int num;
		try
		{
			num = port.Read(BufBytes, 0, nMaxRead);
		}
		catch (TimeoutException ex)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex;
		}
		catch (ArgumentOutOfRangeException ex2)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex2;
		}
		catch (ArgumentNullException ex3)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex3;
		}
		catch (ArgumentException ex4)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex4;
		}
		catch (InvalidOperationException ex5)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex5;
		}
		val = stream;
		if (val != null)
		{
			// Logs BufBytes.Length bytes whatever num is: reading 3 bytes into a 256-byte buffer
			// writes 256 bytes to the stream.
			val.Write(BufBytes, 0, BufBytes.Length);
		}
		return num;
	}

	/// <summary>
	/// Returns nWrite unchanged, because SerialPort.Write either sends everything or throws.
	/// </summary>
	public override int WriteString(byte[] Buf, int nWrite)
	{
		try
		{
			port.Write(Buf, 0, nWrite);
		}
		catch (ArgumentOutOfRangeException ex)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex;
		}
		catch (ArgumentNullException ex2)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex2;
		}
		catch (ArgumentException ex3)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex3;
		}
		catch (TimeoutException val)
		{
			throw val;
		}
		catch (InvalidOperationException ex4)
		{
			if (port.IsOpen)
			{
				port.Close();
			}
			throw ex4;
		}
		FileStream val2 = stream;
		if (val2 != null)
		{
			// Logs Buf.Length bytes, not nWrite.
			val2.Write(Buf, 0, Buf.Length);
		}
		return nWrite;
	}

	/// <summary>
	/// port is nulled after closing, so a second Close does nothing, but a later read or write
	/// throws NullReferenceException.
	/// </summary>
	public override void Close()
	{
		SerialPort val = port;
		if (val != null)
		{
			val.Close();
			port = null;
		}
	}
}
