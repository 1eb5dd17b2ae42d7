/*
 * Carries an index and its new teCbState value as event data; both public fields are readonly and
 * set once by the constructor.
 */
using System;
using MelbeZo;
namespace Syncfusion.Windows.Forms.Diagram.Dynamic_Synoptic
{
	#region CbStateChangeEventArgs
	public class CbStateChangeEventArgs : EventArgs
	{
		public readonly Int32 i32CbIndex;
		public readonly global::MelbeZo.Globals.teCbState eCbNewState;
		public CbStateChangeEventArgs(Int32 i32CbIndex, global::MelbeZo.Globals.teCbState eCbState)
		{
			this.i32CbIndex = i32CbIndex;
			this.eCbNewState = eCbState;
		}
	}
	#endregion 
}
