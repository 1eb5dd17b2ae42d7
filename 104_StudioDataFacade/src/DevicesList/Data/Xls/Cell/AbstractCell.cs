/*
 * Base leaf bound to one spreadsheet range given at construction; subclasses reach that range
 * through the protected Cell property when they serialize.
 */
using Syncfusion.XlsIO;

namespace Studio.Data.Facade.DevicesList.Data.Xls.Cell
{
    public abstract class AbstractCell : ExLeaf
    {
        private IRange cell;

        protected IRange Cell
        {
            get
            {
                return this.cell;
            }
        }

        public AbstractCell(IRange cellIn)
        {
            this.cell = cellIn;
        }
    }
}
