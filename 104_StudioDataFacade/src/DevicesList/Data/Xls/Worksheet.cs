/*
 * Composite node for one sheet: the constructor renames the wrapped worksheet, and Serialize runs
 * the base composite serialization before passing the sheet to an optional WorksheetDecorator for
 * final changes.
 */
using Studio.Data.Facade.DevicesList.Builders.Xls;
using Syncfusion.XlsIO;

namespace Studio.Data.Facade.DevicesList.Data.Xls
{
    internal class Worksheet : ExComposite
    {
        private IWorksheet worksheet;
        private WorksheetDecorator worksheetDecorator;

        public Worksheet(IWorksheet worksheetIn, string workSheetNameIn, WorksheetDecorator worksheetDecoratorIn)
        {
            this.worksheet = worksheetIn;
            // Rename the worksheet
            this.worksheet.Name = workSheetNameIn;
            this.worksheetDecorator = worksheetDecoratorIn;
        }

        public override void Serialize()
        {
            base.Serialize();
            // With no decorator the sheet is left as the children wrote it.
            if (this.worksheetDecorator != null)
            {
                this.worksheetDecorator.AfterSerialization(this.worksheet);
            }
        }
    }
}
