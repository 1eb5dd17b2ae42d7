/*
 * Base leaf bound to one spreadsheet range treated as a row, fixed at construction and exposed to
 * subclasses through the protected RowRange property.
 */
using Syncfusion.XlsIO;

namespace Studio.Data.Facade.DevicesList.Data.Xls.Range
{
    public abstract class AbstractRow : ExLeaf
    {
        private IRange rowRange;

        protected IRange RowRange
        {
            get
            {
                return this.rowRange;
            }
        }

        public AbstractRow(IRange rowRangeIn)
        {
            this.rowRange = rowRangeIn;
        }
    }

}
