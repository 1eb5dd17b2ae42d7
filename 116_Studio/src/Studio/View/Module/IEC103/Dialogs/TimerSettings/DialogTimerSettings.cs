using System;
using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;
using PSLLib.Symbols;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.IEC103.Dialogs
{
    /// <summary>
    /// Edits a PSL timer: its mode and its T1 and T2 delays. A delay outside its setting's limits is
    /// refused.
    /// </summary>
    public class DialogTimerSettings : DialogBase
    {
        private readonly ComboBox mComboBoxMode = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly TextBox mTextBoxT1 = new TextBox();
        private readonly TextBox mTextBoxT2 = new TextBox();
        private readonly CPSLTimer.TimeParameter mT1;
        private readonly CPSLTimer.TimeParameter mT2;

        public DialogTimerSettings(CPSLTimer timer)
        {
            Text = LanguageResources.GetString("PSL_EDITOR_Caption");
            mT1 = timer.OutputT1;
            mT2 = timer.OutputT2;
            mComboBoxMode.Items.AddRange(CPSLTimer.TimerModes.ToArray());
            mComboBoxMode.SelectedIndex = timer.CurrentTimerModeIdx >= 0 && timer.CurrentTimerModeIdx < CPSLTimer.TimerModes.Count ? timer.CurrentTimerModeIdx : 0;
            mTextBoxT1.Text = (mT1.Value ?? string.Empty).Trim();
            mTextBoxT2.Text = (mT2.Value ?? string.Empty).Trim();
            AddRows(LanguageResources.GetString("Mode"), mComboBoxMode,
                string.Format("T1 ({0} .. {1} {2})", mT1.MinValue, mT1.MaxValue, mT1.Unit), mTextBoxT1,
                string.Format("T2 ({0} .. {1} {2})", mT2.MinValue, mT2.MaxValue, mT2.Unit), mTextBoxT2);
        }

        public string TimeT1Output()
        {
            return mTextBoxT1.Text.Trim();
        }

        public string TimeT2Output()
        {
            return mTextBoxT2.Text.Trim();
        }

        public int TimerModeIdx()
        {
            return mComboBoxMode.SelectedIndex;
        }

        protected override void OnOk()
        {
            if (!InRange(TimeT1Output(), mT1) || !InRange(TimeT2Output(), mT2))
            {
                ShowError(LanguageResources.GetString("ValueOutOfRange"));
                return;
            }
            base.OnOk();
        }

        private static bool InRange(string text, CPSLTimer.TimeParameter parameter)
        {
            double value, min, max;
            if (!TryParse(text, out value))
            {
                return false;
            }
            return (!TryParse(parameter.MinValue, out min) || value >= min) && (!TryParse(parameter.MaxValue, out max) || value <= max);
        }

        private static bool TryParse(string text, out double number)
        {
            number = 0;
            return !string.IsNullOrEmpty(text) && double.TryParse(text.Trim().Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out number);
        }
    }
}
