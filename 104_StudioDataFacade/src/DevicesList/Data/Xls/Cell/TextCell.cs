/*
 * Leaf that writes one string into its bound cell, taking it from an AbstractText provider when
 * Serialize runs.
 */
using Studio.Data.Facade.DevicesList.Source.Text;
using Syncfusion.XlsIO;

namespace Studio.Data.Facade.DevicesList.Data.Xls.Cell
{
    public class TextCell : AbstractCell
    {
        private AbstractText textProvider;

        public TextCell(IRange cellIn, AbstractText textProviderIn)
            : base(cellIn)
        {
            this.textProvider = textProviderIn;
        }

        public override void Serialize()
        {
            // Only the first string is used, so the provider must return at least one; any further
            // strings are ignored.
            this.Cell.Text = this.textProvider.GetSrcData()[0];
        }
    }
}
