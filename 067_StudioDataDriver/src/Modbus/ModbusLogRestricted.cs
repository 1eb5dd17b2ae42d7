/*
 * Keeps one lazily created AModbusErrorList for the process, plus a static AModbusLog.LogError
 * that appends messages to it. GetInstance creates the list on its first call; if construction
 * throws, the exception is logged, null is returned, and the next call tries again. LogError skips
 * null or empty messages, and when no instance exists it only fires a debug assertion and drops
 * the message.
 */
using System;

using System.Diagnostics;

namespace Studio.Data.Driver.Modbus
{
[System.Reflection.DefaultMember("Item")]
	public partial class AModbusErrorList : AErrorList, IDisposable
	{
		private static AModbusErrorList m_pInstance = (AModbusErrorList)null;

		protected AModbusErrorList() : base()
		{
		}

		private void free_managed()
		{
		}

		public static AModbusErrorList GetInstance()
		{
			Exception ex = null;

			if ((AModbusErrorList)null == m_pInstance)
            {
			    try
			    {
				    m_pInstance = new AModbusErrorList();
			    }
			    catch (Exception ex_cur)
			    {
				    ex = ex_cur;
				    Debug.WriteLine("AModbusErrorList::GetInstance(): exception occured.");
				    Debug.WriteLine(ex.Message);
			    }
            }

			return m_pInstance;
		}
		protected virtual void Dispose(bool A_0)
		{
			if (A_0)
			{
				this.free_managed();
			}
		}
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
public class AModbusLog : IDisposable
{
	public AModbusLog()
	{
	}

	private void free_managed()
	{
	}

	public static void LogError(string msg)
	{
		if (false == string.IsNullOrEmpty(msg))
		{
			Studio.Data.Driver.Modbus.AModbusErrorList pErrorList = Studio.Data.Driver.Modbus.AModbusErrorList.GetInstance();
			System.Diagnostics.Debug.Assert(null != pErrorList, "ErrorList is null.");
			if (null != pErrorList)
			{
				pErrorList.Add(msg);
			}
		}
	}
	protected virtual void Dispose(bool A_0)
	{
	}
	public void Dispose()
	{
		this.Dispose(true);
		GC.SuppressFinalize(this);
	}
}
