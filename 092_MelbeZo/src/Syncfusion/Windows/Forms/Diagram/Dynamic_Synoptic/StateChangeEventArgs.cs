/*
 * Defines five event-data classes, each pairing an integer index with a new state from the
 * MelbeZo.Globals enums. The two isolator classes and BusCtStateChangeEventArgs also carry a
 * Diagram_Wrapper enum giving the element's type. All fields are public readonly and set only in
 * the constructors, so handlers cannot alter the data.
 */
using System;
using MelbeZo;
namespace Syncfusion.Windows.Forms.Diagram.Dynamic_Synoptic
{
	#region CtStateChangeEventArgs
	public class CtStateChangeEventArgs : EventArgs
	{
		public readonly Int32 i32CtIndex;
		public readonly global::MelbeZo.Globals.teCtState eCtNewState;
		public CtStateChangeEventArgs(Int32 i32CtIndex, global::MelbeZo.Globals.teCtState eCtState)
		{
			this.i32CtIndex = i32CtIndex;
			this.eCtNewState = eCtState;
		}
	}
	#endregion

	#region IsolatorStateChangeEventArgs
	public class IsolatorStateChangeEventArgs : EventArgs
	{
		public readonly Int32 i32IsolatorIndex;
		public readonly global::MelbeZo.Globals.teIsoState eIsolatorNewState;
		/// <summary>
		/// Lets a handler tell which isolator type the index refers to; the constructor takes it as
		/// its third argument.
		/// </summary>
		public readonly Diagram_Wrapper.teIsoType eIsolator;
		public IsolatorStateChangeEventArgs(Int32 i32IsoIndex, global::MelbeZo.Globals.teIsoState eIsoState, Diagram_Wrapper.teIsoType eIsolator)
		{
			this.i32IsolatorIndex = i32IsoIndex;
			this.eIsolatorNewState = eIsoState;
			this.eIsolator = eIsolator;
		}
	}
	#endregion

	#region Bus

	#region BusCouplerStateChangeEventArgs
	public class BusCouplerStateChangeEventArgs : EventArgs
	{
		public readonly Int32 i32BusCouplerIndex;
		public readonly global::MelbeZo.Globals.teBusCouplerState eBusCouplerNewState;
		public BusCouplerStateChangeEventArgs(Int32 i32BusCouplerIndex, global::MelbeZo.Globals.teBusCouplerState eBusCouplerState)
		{
			this.i32BusCouplerIndex = i32BusCouplerIndex;
			this.eBusCouplerNewState = eBusCouplerState;
		}
	}
	#endregion

	#region BusCtStateChangeEventArgs
	public class BusCtStateChangeEventArgs : EventArgs
	{
		public readonly Int32 i32CtIndex;
		/// <summary>
		/// The constructor takes this second, between index and state, unlike the isolator classes
		/// where the type comes last, so positional callers must keep that order.
		/// </summary>
		public readonly Diagram_Wrapper.teBbCtType eBbCtType;
		public readonly global::MelbeZo.Globals.teCtState eBusCtNewState;
		public BusCtStateChangeEventArgs(Int32 i32CtIndex, Diagram_Wrapper.teBbCtType eBbCtType, global::MelbeZo.Globals.teCtState eBusCtState)
		{
			this.i32CtIndex = i32CtIndex;
			this.eBbCtType = eBbCtType;
			this.eBusCtNewState = eBusCtState;
		}
	}
	#endregion

	#region BusIsolator
	public class BusIsolatorStateChangeEventArgs : EventArgs
	{
		/// <summary>
		/// Unlike IsolatorStateChangeEventArgs, the index is named for a tie group; the other two
		/// fields match that class in type and constructor order.
		/// </summary>
		public readonly Int32 i32TieGrpIndex;
		public readonly global::MelbeZo.Globals.teIsoState eBusIsolatorNewState;
		public readonly Diagram_Wrapper.teIsoType eIsolator;
		public BusIsolatorStateChangeEventArgs(Int32 i32TieGrpIndex, global::MelbeZo.Globals.teIsoState eBusIsoState, Diagram_Wrapper.teIsoType eIsolator)
		{
			this.i32TieGrpIndex = i32TieGrpIndex;
			this.eBusIsolatorNewState = eBusIsoState;
			this.eIsolator = eIsolator;
		}
	}
	#endregion
	#endregion
}
