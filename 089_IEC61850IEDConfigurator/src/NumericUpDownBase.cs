using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace IEC61850_IED_Configurator
{
    /// <summary>
    /// The following class in inherited from the .NET framework NumericUpDown class. Se we can format the display
    /// the derivd class is changed to programme how because i does not support Hex display. So we changed the class
    /// to check for changes and reformat as required..
    /// 
    /// </summary>
    /// <remarks></remarks>

    public class NumericUpDownBase : NumericUpDown
    {

        /// <summary>
        /// Set by a keypress so that limit checking only runs for values the user typed.
        /// </summary>
        private bool CanChanged;

        /// <summary>
        /// Subroutine that will call when basic key event has even finished
        /// </summary>
        /// <param name="source"></param>
        /// <param name="e"></param>
        /// <remarks></remarks>
        protected override void OnTextBoxKeyPress(object source, KeyPressEventArgs e)
        {
            CanChanged = true;
            base.OnTextBoxKeyPress(source, e);

        }

        /// <summary>
        /// subroutine then will update the text view form that is required.
        /// </summary>
        /// <remarks></remarks>
        protected override void UpdateEditText()
        {

            //using this updates of the control for minimum checking.
            //as it cant see where the number has gone below the minimum if i does not update
            //So the principle here is that the base.updateedit is called after the limit checks

            int iVal = 0;
            // Input that is empty, a lone "-", or can't be parsed leaves iVal at 0, and 0 is then
            // checked against the limits like a typed value.
            if (CanChanged)
            {
                // Check to see if the NumericUpDown control value has been changed manually by the user
                try
                {
                    if ((!string.IsNullOrEmpty(this.Text)))
                    {
                        if (!(this.Text.Length == 1 && (this.Text == "-")))
                        {
                            if ((this.Hexadecimal))
                            {
                                // In hexadecimal mode the text is parsed as base 16, and the limit
                                // shown in the warning is also given in hex so it matches what the
                                // user sees.
                                iVal = Convert.ToInt32(this.Text, 16);
                            }
                            else
                            {
                                iVal = Convert.ToInt32(this.Text);
                            }
                        }

                    }
                }
                // Ignore everything bad, even negative values etc and just record the last number
                catch
                {
                }
                // check to see if the control value is within the min and max bounds
                if (iVal < this.Minimum | iVal > this.Maximum)
                {
                    // CanChanged is cleared on an out-of-range value, so the warning appears once
                    // until the next keypress.
                    CanChanged = false;
                }

                // In the case of the value being below the minimum we need to warn the user
                // SAME for the case of the maximum below
                if (iVal < this.Minimum)
                {
                    if (this.Hexadecimal)
                    {
                        cApplicationMessageBox.Show(
                            IEC61850_IED_Configurator.My.Resources.TheValueEnteredIsBelowTheLimit + " " +
                            Convert.ToString(Conversion.Hex(this.Minimum)) + ".", MessageBoxButtons.OK,
                            MessageBoxIcon.Asterisk);
                    }
                    else
                    {
                        cApplicationMessageBox.Show(
                            IEC61850_IED_Configurator.My.Resources.TheValueEnteredIsBelowTheLimit + " " +
                            Convert.ToString(this.Minimum) + ".", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                }

                if (iVal > this.Maximum)
                {
                    if (this.Hexadecimal)
                    {
                        cApplicationMessageBox.Show(
                            IEC61850_IED_Configurator.My.Resources.TheValueEnteredIsAboveTheLimit + " " +
                            Convert.ToString(Conversion.Hex(this.Maximum)) + ".", MessageBoxButtons.OK,
                            MessageBoxIcon.Asterisk);
                    }
                    else
                    {
                        cApplicationMessageBox.Show(
                            IEC61850_IED_Configurator.My.Resources.TheValueEnteredIsAboveTheLimit + " " +
                            Convert.ToString(this.Maximum) + ".", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                }

            }

            // The base update runs after the limit checks, so the out-of-range text can still be
            // read before the base class changes it.
            base.UpdateEditText();
        }
    }
}
