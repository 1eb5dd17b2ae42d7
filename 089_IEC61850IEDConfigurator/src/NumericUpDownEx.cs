/*
 * Shows a numeric up-down value as plain digits with an optional unit, and checks typed input
 * against the limits. A key press sets two flags; the next UpdateEditText strips the unit, parses
 * the text, warns once if it lies outside Minimum or Maximum, clamps it into range and writes
 * Value. Every call rewrites Text as the value plus the stored unit.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace IEC61850_IED_Configurator
{
	public class NumericUpDownEx : NumericUpDown
	{
		
		// The engineering notation of the NumericUpDown control is replaced
		// so that all the digits are shown, optionally followed by a unit
		
		// redefine Text, showing the value with its unit
		public string Units
		{
			get
			{
				string _Units = string.Empty;
				if (!string.IsNullOrEmpty(m_Unit))
				{
                    _Units = m_Unit.Substring(1);
				}
				return _Units;
			}
			// The unit is stored with a leading space, which the getter drops again: setting "ms"
			// stores " ms" and reads back "ms", and Value 10 then shows "10 ms". An empty or null
			// unit is kept without a space, so Text shows only the number.
			set
			{
				m_Unit = value;
				if (!string.IsNullOrEmpty(m_Unit))
				{
					m_Unit = " " + m_Unit;
				}
				this.Text = this.Value.ToString() + m_Unit;
			}
		}

        private string m_Unit = string.Empty;
        private bool m_Manual = false; // occurred a manual update
        private bool limit_change = false; // if the value is changed by the manual update procedure

        protected override void UpdateEditText()
        {
            // effectively a key has been pressed
            if (m_Manual)
            {
                decimal tn = 0m;
                try
                {
                    // The unit is cut off at its first occurrence before parsing; if parsing
                    // fails, the exception is dropped and tn stays 0, which the clamping below
                    // then brings into range.
                    if (!string.IsNullOrEmpty(m_Unit) && this.Text.EndsWith(m_Unit))
                    {
                        tn = Conversions.ToDecimal(this.Text.Substring(0, this.Text.IndexOf(m_Unit)));
                    }
                    else
                    {
                        tn = Conversions.ToDecimal(this.Text);
                    }
                }
                catch
                {
                }

                // limit_change is set by each key press and cleared by the first warning, so one
                // edit shows at most one message.
                if (limit_change)
                {
                    if (tn > this.Maximum)
                    {
                        limit_change = false;
                        cApplicationMessageBox.Show(IEC61850_IED_Configurator.My.Resources.TheValueEnteredIsAboveTheLimit + " " + Convert.ToString(this.Maximum) + ".", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }

                    if (tn < this.Minimum)
                    {
                        limit_change = false;
                        cApplicationMessageBox.Show(IEC61850_IED_Configurator.My.Resources.TheValueEnteredIsBelowTheLimit + " " + Convert.ToString(this.Minimum) + ".", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                }

                // With Minimum 0 and Maximum 100, typed "150 ms" warns about the limit 100, then
                // becomes Value 100 and Text "100 ms".
                if (tn > this.Maximum)
                {
                    tn = this.Maximum;
                }


                if (tn < this.Minimum)
                {
                    tn = this.Minimum;
                }
                
                    this.Value = tn;
                    m_Manual = false;
                }
                this.Text = this.Value.ToString() + m_Unit;
            }
            

       

        // key has been pressed
        protected override void OnTextBoxKeyPress(object source, KeyPressEventArgs e)
		{
			m_Manual = true;
            limit_change = true;
            base.OnTextBoxKeyPress(source, e);
            
        }
    }
}
