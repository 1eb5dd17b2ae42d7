using VelraBex.Infrastructure.Enums.Comparison;

namespace DataModel.G5
{
    /// <summary>
    /// A matrix cell: its connection bit, and for latchable outputs a second (latched) bit.
    /// </summary>
    public partial class ValueBinder
    {
        public BitValueBinder UnlatchedBinder { get; set; }

        public BitValueBinder LatchedBinder { get; set; }

        /// <summary>
        /// Latched connection: Slot; plain connection: Value; none: Empty. A cell without a
        /// parameter has no value (None).
        /// </summary>
        public void GetValueState(out ValueState state, out bool hasValue)
        {
            hasValue = m_Parameter != null;
            if (!hasValue)
            {
                state = ValueState.None;
                return;
            }

            if (LatchedBinder != null && LatchedBinder.BoolValue)
            {
                state = ValueState.Slot;
            }
            else if (UnlatchedBinder != null ? UnlatchedBinder.BoolValue : BoolValue)
            {
                state = ValueState.Value;
            }
            else
            {
                state = ValueState.Empty;
            }
        }
    }
}
