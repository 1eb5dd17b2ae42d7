namespace MelbeZo.Globals
{
    /// <summary>
    /// Start records of the analogue measurement store: CT primaries (one per feeder) from 0, one-box
    /// feeder currents (four per feeder) from 21, three-box feeder currents from 49, zone bias
    /// currents (six per zone) from 70, and the VT voltages from 100.
    /// </summary>
    public enum teAnalogFields
    {
        FDR_1_BOX_BIAS_BI_1 = 21,
        FDR_3_BOX_CT_IA = 49,
        Z1_IA_BIAS = 70,
        Z2_IA_BIAS = 76,
        Z3_IA_BIAS = 82,
        Z4_IA_BIAS = 88,
        ZCZ_IA_BIAS = 94,
        Z1_VA = 100
    }
}
