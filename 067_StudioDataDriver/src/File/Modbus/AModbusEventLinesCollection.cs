/*
 * A list of text lines that can be disposed; disposing only clears its contents, so the same
 * instance can be filled again afterward.
 */
using System;
using System.Reflection;
using System.Collections.Generic;

namespace Studio.Data.Driver.File.Modbus
{
	[DefaultMember("Item")]
	public class AModbusEventLinesCollection : List<string>, IDisposable
	{
		public AModbusEventLinesCollection() : base()
		{
		}

		private void free_managed()
		{
			Clear();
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
