/*
 * Root composite of the spreadsheet tree. The constructor creates a workbook with the requested
 * number of sheets in Excel 97-2003 format and exposes its worksheets so child nodes can be built
 * on them; Serialize first runs the base composite serialization, then saves to the given path and
 * closes the workbook.
 */
using Studio.Data.Facade.DevicesList.Utilities;
using Syncfusion.XlsIO;

namespace Studio.Data.Facade.DevicesList.Data.Xls
{
    internal class Workbook : ExComposite
    {
        private IWorkbook iXlsWorkbook;
        public Syncfusion.XlsIO.IWorksheets XlsWorksheets
        {
            get
            {
                return iXlsWorkbook.Worksheets;
            }
        }

        private OperationStatus operationStatus;
        private string filePath;

        public Workbook(int sheetCountIn, string filePathIn, OperationStatus operationStatusOut)
        {
            this.iXlsWorkbook = ExcelUtils.CreateWorkbook(sheetCountIn);
            // create the worksheets in Excel 97-2003 format by default.
            this.iXlsWorkbook.Version = ExcelVersion.Excel97to2003;

			this.filePath = filePathIn;
			this.operationStatus = operationStatusOut;
        }

        public override void Serialize()
        {
            // Children must be serialized before Save, because Save closes the workbook.
            base.Serialize();
			Save();
        }

		private void Save()
		{
			try
			{
                iXlsWorkbook.SaveAs(this.filePath);
                iXlsWorkbook.Close();
                ExcelUtils.Close();
			}
			catch (System.Exception)
			{
				// Break sets the shared status to Aborted, so CanContinue turns false for every
				// holder of that object; the exception is then rethrown with its stack trace.
				operationStatus.Break();
				throw;
			}
		}
    }
}
