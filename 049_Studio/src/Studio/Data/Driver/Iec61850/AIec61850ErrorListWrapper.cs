/*
 * IEC 61850 error list whose init and fill steps do nothing, so the list holds only what the base
 * class provides.
 */
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;

namespace Studio.Data.Driver.Iec61850
{
	public class AIec61850ErrorListWrapper : AErrorListWrapper
	{
		public AIec61850ErrorListWrapper(AErrorListWrapper.ErrorListSource eSource) : base(eSource)
		{
		}
		
		private void ReleaseManagedResources()
		{
		}
		
		public override void InitErrorList()
		{
		}
		
		public override void FillErrorList()
		{
		}
		
		/// <summary>
		/// The finally block makes base.Dispose(true) run even if releasing managed resources
		/// throws.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				try
				{
					this.ReleaseManagedResources();
				}
				finally
				{
					base.Dispose(true);
				}
			}
			else
			{
				base.Dispose(false);
			}
		}
	}
}
