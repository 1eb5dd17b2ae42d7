using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Module.Document.Dialogs;

namespace Framework.WinForms.Specific
{
    /// <summary>
    /// Edits a complex Courier setting as its two settings, magnitude and angle, each between its
    /// own minimum and maximum; OK is refused while either value is not a number in its range.
    /// </summary>
    public class DialogComplex : DialogBase
    {
        private readonly TextBox mMagnitudeTextBox = new TextBox();
        private readonly TextBox mAngleTextBox = new TextBox();
        private readonly string[] mMagnitudeRange;
        private readonly string[] mAngleRange;

        public DialogComplex(string magnitudeName, string magnitudeValue, string magnitudeMin, string magnitudeMax, string magnitudeStep, string magnitudeUnit,
            string angleName, string angleValue, string angleMin, string angleMax, string angleStep, string angleUnit)
        {
            Text = magnitudeName;
            mMagnitudeRange = new[] { magnitudeMin, magnitudeMax };
            mAngleRange = new[] { angleMin, angleMax };
            mMagnitudeTextBox.Text = magnitudeValue;
            mAngleTextBox.Text = angleValue;
            AddRows(magnitudeName, mMagnitudeTextBox,
                null, RangeLabel(magnitudeMin, magnitudeMax, magnitudeStep, magnitudeUnit),
                angleName, mAngleTextBox,
                null, RangeLabel(angleMin, angleMax, angleStep, angleUnit));
        }

        public string NewMagnitudeValue
        {
            get { return mMagnitudeTextBox.Text.Trim(); }
        }

        public string NewAngleValue
        {
            get { return mAngleTextBox.Text.Trim(); }
        }

        protected override void OnOk()
        {
            if (!InRange(NewMagnitudeValue, mMagnitudeRange) || !InRange(NewAngleValue, mAngleRange))
            {
                string[] range = InRange(NewMagnitudeValue, mMagnitudeRange) ? mAngleRange : mMagnitudeRange;
                ShowError(string.Format(LanguageResources.CultureInformation, "{0}: {1} .. {2}", LanguageResources.GetString("ValueOutOfRange"), range[0], range[1]));
                return;
            }
            base.OnOk();
        }

        private static Label RangeLabel(string min, string max, string step, string unit)
        {
            return new Label
            {
                AutoSize = true,
                Text = string.Format("{0} {1} .. {2} {3}, {4} {5}", LanguageResources.GetString("Range"), min, max, unit, LanguageResources.GetString("Step"), step)
            };
        }

        private static bool InRange(string value, string[] range)
        {
            double number, limit;
            if (!TryParse(value, out number))
                return false;
            if (TryParse(range[0], out limit) && number < limit)
                return false;
            return !(TryParse(range[1], out limit) && number > limit);
        }

        private static bool TryParse(string text, out double number)
        {
            number = 0;
            return !string.IsNullOrEmpty(text) && double.TryParse(text.Trim().Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out number);
        }
    }
}
