using System;
using System.Globalization;
using System.Windows.Forms;

namespace Studio.View.Controls
{
    /// <summary>
    /// Text box taking digits only; Value is the number in it, kept between MinValue and MaxValue
    /// when the box is left.
    /// </summary>
    public class NumericTextBox : TextBox
    {
        private long mMinValue = 0;
        private long mMaxValue = long.MaxValue;

        public long MinValue
        {
            get { return mMinValue; }
            set { mMinValue = value; }
        }

        public long MaxValue
        {
            get { return mMaxValue; }
            set { mMaxValue = value; }
        }

        public long Value
        {
            get
            {
                long value;
                if (!long.TryParse(Text, NumberStyles.Integer, CultureInfo.InvariantCulture, out value))
                    return mMinValue;
                return Math.Min(Math.Max(value, mMinValue), mMaxValue);
            }
            set { Text = Math.Min(Math.Max(value, mMinValue), mMaxValue).ToString(CultureInfo.InvariantCulture); }
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            e.Handled = !(char.IsControl(e.KeyChar) || char.IsDigit(e.KeyChar));
            base.OnKeyPress(e);
        }

        protected override void OnValidating(System.ComponentModel.CancelEventArgs e)
        {
            Value = Value;
            base.OnValidating(e);
        }
    }
}
