/*
 * Implements the value binder interface as a property holder with a parameter type and an inner
 * binder. IsBoolean, Range and RangeOptions have no setter, so they keep their default values.
 */
using VelraBex.Infrastructure.Enums;

namespace DataModel.G5
{
    public class EMValueBinderBinder : IValueBinder
    {
        /// <summary>
        /// G5 und G5V3 nutzen die permamenten Parameter in der Messwerteübersicht.
        /// Diese benötigen noch einen Binder.
        /// </summary>
        public enum ParamType
        {
            None,
            CurveFamily,
            DelayType
        }

        public ParamType ParameterType { get; set; }

        public EMValueBinder Binder { get; set; }

        public bool IsBoolean { get; }

        public Parameter Parameter { get; set; }

        public bool BoolValue { get; set; }

        public bool IsReadOnly { get; set; }

        public string Tooltip { get; set; }

        public RangeType Range { get; }

        public string[] RangeOptions { get; }

        public string StringValue { get; set; }

        /// <summary>
        /// Does nothing: the range limits passed in are ignored.
        /// </summary>
        public void ChangeRange(string minRange, string maxRange)
        {
        }
    }
}
