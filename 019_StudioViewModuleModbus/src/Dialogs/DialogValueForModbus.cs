/*
 * Value dialog for Modbus settings that hides bits the mask excludes and allows several checked
 * bits unless the property is exclusive.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Library;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.Modbus.Dialogs
{
    public class DialogValueForModbus : DialogValue
    {

        #region Constructors

        protected DialogValueForModbus() : base()
        { }

        public DialogValueForModbus(string header, string currentValue, IList list, string bitsMask, bool exclusivePropriety)
            : base(header, currentValue, list, bitsMask, false)
        {
            base.MultiCheck = !exclusivePropriety;
        }

        #endregion

        #region Protected Members

        /// <summary>
        /// Overrriden to show mask in modbus edit
        /// </summary>
        protected override bool IsBitValueVisible(int bitIdx)
        {
            bool visible = true;

            try
            {
                // Bit indexes count from the right end of the value, so for an eight-character
                // value bit 0 reads mask character 7; a 0 in the mask hides the bit.
                if (Mask.Length < bitIdx || Mask[CurrentValue.Length - bitIdx - 1].Equals('0'))
                {
                    visible = false;
                }
            }
            catch (Exception)
            {
                // Any failure while reading the mask, such as an index out of range, hides the
                // bit.
                visible = false;
            }

            return visible;
        }

        #endregion

    }
}
