/*
 * Carries one unsigned 32-bit error code as event data, fixed once by the constructor.
 */
using System;
namespace Syncfusion.Windows.Forms.Diagram.Dynamic_Synoptic
{
	#region CommErrEventArgs
	public class CommErrEventArgs : EventArgs
	{
		public readonly UInt32 u32CommErr;
		public CommErrEventArgs(UInt32 u32CommErrCode)
		{
			this.u32CommErr = u32CommErrCode;
		}
	}
	#endregion
}
