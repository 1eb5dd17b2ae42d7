/*
 * Encodes each point of a product CSV line as one unsigned number derived from Y alone:
 * Int32.MaxValue divided by Y in milliamps. An infinite Y gives 0 and a zero Y gives
 * UInt32.MaxValue. Values that cannot be converted make a message box ask the user whether to go
 * on.
 */
#region NameSpaces
using System;
using System.Windows.Forms;
using Studio.Tools.CCT.Data.FileOperations.Abstracts;
using UserCurveTool.Languages;
using Studio.Tools.CCT.Data.FileOperations.Interfaces;
#endregion

namespace Studio.Tools.CCT.Data.FileOperations
{
    public class SaveProductCSV_Strategy : SaveCurveCSV, ISaveCurveStrategy
    {
        protected override string GetDataLine(CurvePoint cp)
        {
            UInt32 ONE_SECOND = Int32.MaxValue;
            UInt32 valueUnsigned;

            // Infinity and zero are handled before the conversion, which would otherwise throw and
            // raise the dialog.
            if ((cp.Y == Double.PositiveInfinity) || (cp.Y == Double.NegativeInfinity))
            {
                valueUnsigned = 0;
            }
            else if (cp.Y == 0)
            {
                valueUnsigned = UInt32.MaxValue;
            }
            else
            {
                double value = cp.Y * 1000;  //[A] => [mA]
                try
                {
                    // Convert.ToUInt32 rounds to nearest; e.g. Y = 2 gives 2000 and 2147483647 /
                    // 2000 = 1073741. Negative values overflow; Y below 0.0005 rounds to 0 and
                    // is encoded like zero.
                    UInt32 divisor = Convert.ToUInt32(value);
                    // Integer division truncates here, unlike the rounded quotient in
                    // SaveProductCRV_Strategy. The same Y = 2 yields 1073741 here but 1073742
                    // there.
                    valueUnsigned = (divisor == 0) ? UInt32.MaxValue : ONE_SECOND / divisor;
                }
                catch (OverflowException)
                {
                    DialogResult result = DialogResult.None;
                    result = MessageBox.Show(String.Format(LanguageResources.GetString("ValueIsLessThanZeroOrGreaterThanMaxValue"), value.ToString()),
                                            LanguageResources.GetString("Error"),
                                            MessageBoxButtons.OKCancel,
                                            MessageBoxIcon.Error);
                    // A negative, NaN or oversized value returns an empty line. Cancel also sets
                    // mOperationCancelled, while OK leaves it as it was.
                    if (DialogResult.Cancel == result)
                    {
                        mOperationCancelled = true;
                    }
                    return String.Empty;
                }
            }
            return valueUnsigned.ToString();
        }
    }
}
