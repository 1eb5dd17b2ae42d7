using Syncfusion.XlsIO;

namespace Studio.Data.Facade
{
    /// <summary>
    /// Holds the one Excel engine the exporters and importers share: workbooks are created or
    /// opened through it, and Close releases it.
    /// </summary>
    internal static class ExcelUtils
    {
        private static ExcelEngine excelEngine;

        private static IApplication Application
        {
            get
            {
                if (excelEngine == null)
                {
                    excelEngine = new ExcelEngine();
                }
                return excelEngine.Excel;
            }
        }

        public static IWorkbook CreateWorkbook(int sheetsCount)
        {
            return Application.Workbooks.Create(sheetsCount);
        }

        public static IWorkbook Open(string filePath)
        {
            return Application.Workbooks.Open(filePath);
        }

        public static void Close()
        {
            if (excelEngine != null)
            {
                excelEngine.Dispose();
                excelEngine = null;
            }
        }
    }
}
