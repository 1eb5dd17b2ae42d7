using System.Collections.Generic;
using Studio.Data.Facade.DevicesList.Source.Text;
using Syncfusion.XlsIO;

namespace Studio.Data.Facade.DevicesList.Data.Xls.Range
{
    /// <summary>
    /// Domain class that acts as a Leaf in the Composite pattern and the
    /// ExcelRow object from the ExcelCompositeSerialization program in the Design
    /// Patterns in C# course.
    /// </summary>
    internal class TextRow : AbstractRow
    {
        private AbstractText textProvider;

        public TextRow(IRange rowRangeIn, AbstractText textProviderIn)
            : base(rowRangeIn)
        {
            this.textProvider = textProviderIn;
        }

        public override void Serialize()
        {
            // if we have just one "Row" in the Range
            // and if we have the same numer of Text as we have Cells
            // Populate every Cell in the "Row" with the
            // corresponding Text
            int rowsCount = this.RowRange.Rows.Length;
            List<string> dataTexts = this.textProvider.GetSrcData();
            int startIndex = 0;
            int textCount = dataTexts.Count;
            int cellLength = this.RowRange.Cells.GetLength(startIndex);
            if ((rowsCount == 1) && (textCount == cellLength))
            {
                int i = 0;
                foreach (IRange currentCell in this.RowRange.Cells)
                {
                    // Texts are assigned in the order in which the range enumerates its cells.
                    currentCell.Text = dataTexts[i++];
                }
            }
        }
    }
}
