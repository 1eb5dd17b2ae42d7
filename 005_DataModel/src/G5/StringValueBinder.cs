/*
 * Implements the value binder interface as a plain property holder. IsBoolean, Range and
 * RangeOptions stay at their defaults, and ChangeRange ignores its arguments.
 */
using VelraBex.Infrastructure.Enums;

namespace DataModel.G5
{
    public class StringValueBinder : IValueBinder
    {
        public bool IsBoolean { get; }

        public Parameter Parameter { get; set; }

        public bool BoolValue { get; set; }

        public bool IsReadOnly { get; set; }

        public string Tooltip { get; set; }

        public RangeType Range { get; }

        public string[] RangeOptions { get; }

        public string StringValue { get; set; }

        public void ChangeRange(string minRange, string maxRange)
        {
        }
    }
}
