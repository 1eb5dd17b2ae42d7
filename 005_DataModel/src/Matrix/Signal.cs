using System;

namespace DataModel.Matrix
{
    /// <summary>
    /// Signal class is the backend for each input and output signal in the matrix
    /// </summary>
    public class Signal : VelraBex.Infrastructure.Domain.Logic.ISignal
    {
        public enum SignalType
        {
            Normal,
            LogicInput,
            LogicOutput,
            /// <summary>
            /// Logic output with Timer (short pulse)
            /// </summary>
            LogicOutputTimer,
            /// <summary>
            /// Logic output redirected to another signal
            /// </summary>
            LogicOutRedirect,
            InternalInput,
            InternalOutput,

            // The names the logic editor uses for the same kinds.
            Output = Normal,
            StartFromInput = LogicInput,
            StartFromLogicOutputTimer = LogicOutputTimer,
            StartFromLogicOutputRedirect = LogicOutRedirect,
            LogicGate = InternalInput,
            StartFromLogicGate = InternalOutput
        }

        /// <summary>
        /// -1 means no redirect. Other values are index for specifying redirect source
        /// in a cascade connection.
        /// </summary>
        public int RedirectTo { get; set; } = -1;

        /// <summary>
        /// The type can be changed later through Type; it defaults to Normal.
        /// </summary>
        public Signal(SignalType signalType = SignalType.Normal)
        {
            Type = signalType;
        }

        /// <summary>
        /// There is no setter or initializer, so Label is always null.
        /// </summary>
        public string Label { get; }
        /// <summary>
        /// Returns displayable signal description
        /// </summary>
        public string Desc { get; set; }
        /// <summary>
        /// Database name of the signal
        /// </summary>
        public string DbName { get; set; }
        /// <summary>
        /// Signal index; i.e. "glass bottle number" in the matrix
        /// </summary>
        public int ValueIndex { get; set; }
        /// <summary>
        /// Logic output signals only contain the output state (on/off) stored in a bit in this value.
        /// </summary>
        public int BitNro { get; set; }
        /// <summary>
        /// For block inputs this is set to the input position by FunctionBlock.SetType.
        /// </summary>
        public int OrderNumber { get; set; }
        /// <summary>
        /// Functionblock number where the signal belongs
        /// </summary>
        public int FunctionBlockNum { get; set; }
        /// <summary>
        /// For block inputs this is the input position; timer connections are matched by this
        /// number.
        /// </summary>
        public int SignalNro { get; set; }
        /// <summary>
        /// Reference to the lower layer data signal.
        /// </summary>
        public IDBItem LowerLayerData { get; set; }

        private SignalType m_SignalType;
        /// <summary>
        /// Type of the signal
        /// </summary>
        public SignalType Type { get { return m_SignalType; } set { m_SignalType = value; } }

        private DataModel.Logic.FunctionBlock m_FunctionBlock;
        /// <summary>
        /// Reference back to the function block that contains this signal
        /// </summary>
        public DataModel.Logic.FunctionBlock FunctionBlock { get { return m_FunctionBlock; } set { m_FunctionBlock = value; } }
        /// <summary>
        /// Falls back to Desc when there is no lower-layer data, no parameter, or no translation.
        /// </summary>
        public string TranslatedDescription { get { return LowerLayerData?.Parameter?.TranslatedDescription ?? Desc; } }
    }
}
