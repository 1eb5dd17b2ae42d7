using System.Collections.Generic;

using VelraBex.Infrastructure.Enums.Logic;
using DataModel.Matrix;

namespace DataModel.Logic
{
    /// <summary>
    /// The FunctionBlock class  represents the back-end front-layer element of the matrix.
    // This includes for example the OR and AND blocks.
    /// </summary>
    public class FunctionBlock
    {
        /// <summary>
        /// A value of -1 means unset, the same as the order fields below.
        /// </summary>
        public int RedirectSignalNro { get; set; } = -1;
        protected LogicGateType m_Type;
        public int OutputSignalNro { get; set; } = -1;
        protected List<Signal> m_InputSignals = new List<Signal>();
        /// <summary>
        /// Created with the block and never replaced, so its FunctionBlock back-reference stays
        /// valid.
        /// </summary>
        protected Signal m_OutputSignal = new Signal(Signal.SignalType.InternalOutput);
        public int MajorOrder { get; set; } = -1;
        public int MinorOrder { get; set; } = -1;
        /// <summary>
        /// The initial mask holds four zero ints.
        /// </summary>
        public G5.Logic.BitMaskExtended OutputMask { get; set; } = new G5.Logic.BitMaskExtended(new int[4]); // When binding this block

        /// <summary>
        /// Creates an instance and sets the output signal reference to this block
        /// </summary>
        public FunctionBlock()
        {
            // Sets the back-reference so the output signal can find its owning block.
            m_OutputSignal.FunctionBlock = this;
        }

        /// <summary>
        /// Returns the logic gate type for this function block
        /// </summary>
        public LogicGateType Type
        { 
            get 
            {
                return m_Type;
            }
            set
            {
                // An out-of-range value is ignored silently, because the bool result of SetType is
                // discarded.
                SetType((int)value);
            }
        }

        public bool HasSignalOutput { get; set; }
        public object UIObject { get; set; }
        public bool InvertedOutput { get; set; }
        public int DelayON { get; set; }
        public int DelayOFF { get; set; }
        public string InfoText { get; set; }
        public int CounterSetting { get; set; }
        public bool CanSetInfoText { get; set; }

        /// <summary>
        /// Return the number of input signals this block supports
        /// This can be used to verify and query connections made to this block
        /// </summary>
        public int InputSignalNumber
        {
            get
            {
                // Unlisted gate types have one input.
                switch (m_Type)
                {
                    case LogicGateType.RS:
                    case LogicGateType.ST:
                    case LogicGateType.J:
                    case LogicGateType.JK:
                    case LogicGateType.RST:
                    case LogicGateType.JKR1:
                        return 2;
                    case LogicGateType.Counter:
                        return 4;
                }
                return 1;
            }
        }

        /// <summary>
        /// Returns the input signal in a given index
        /// </summary>
        /// <param name="index">The index</param>
        /// <returns>The input signal of this block</returns>
        public Signal GetInputSignal(int index)
        {
            return m_InputSignals[index];
        }

        /// <summary>
        /// Get the input signal collection for the block
        /// </summary>
        public List<Signal> InputSignals { get { return m_InputSignals; } }

        /// <summary>
        /// Get the output signal for this block
        /// </summary>
        public Signal OutputSignal { get { return m_OutputSignal; } }

        /// <summary>
        /// Sets the block type
        /// This call will generate/remove input signals and is meant for block creation use only.
        /// Use SetType() to change the function blocks gate type afterwards.
        /// </summary>
        /// <param name="type">The type of the gate as defined in LogicGateType</param>
        /// <returns></returns>
        public bool SetType(int type)
        {
            // Endpoint is the exclusive upper bound. Rejected values leave the block unchanged.
            if (type < 0 || type >= (int)LogicGateType.Endpoint)
                return false;

            // An empty input list forces creation even when the type matches, because a new
            // block's default type would otherwise get no inputs.
            if ((int)m_Type == type && m_InputSignals.Count > 0)
                return true; // No change

            m_Type = (LogicGateType)type;
            int signalCnt = this.InputSignalNumber;
            // Existing inputs are kept and only missing ones are appended, numbered by position.
            // For example, going from 1 to 4 inputs adds inputs 1, 2 and 3.
            for (int i = m_InputSignals.Count; i < signalCnt; i++)
            {
                var nSrcSignal = new Signal(Signal.SignalType.InternalInput);
                nSrcSignal.FunctionBlock = this;
                nSrcSignal.SignalNro = i;
                nSrcSignal.OrderNumber = i;
                m_InputSignals.Add(nSrcSignal);
            }
            //
            // Need to remove some item(s)?
            //
            while (m_InputSignals.Count > signalCnt)
            {
                // Trailing inputs are removed first. Connections that still point at them are not
                // touched here.
                m_InputSignals.RemoveAt(m_InputSignals.Count - 1);
            }
            return true;
        }

        /// <summary>
        /// Returns the block gate type
        /// </summary>
        /// <returns>Logic gate type as defined in GateType.cs</returns>
        public int GetBlockType()
        {
            return (int)m_Type;
        }

        /// <summary>
        /// Returns the function blocks output signal
        /// </summary>
        /// <returns>The signal</returns>
        public Signal GetOutputSignal()
        {
            return m_OutputSignal;
        }
    }
}
