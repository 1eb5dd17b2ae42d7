using Syncfusion.XlsIO;

namespace Studio.Data.Facade.DevicesList.Builders.Xls
{
    /// <summary>
    /// Abstract class for all worksheet decorator.
    /// </summary>
    public abstract class WorksheetDecorator
    {
        /// <summary>
        /// Runs once the worksheet content has been written, for formatting afterwards.
        /// </summary>
        public abstract void AfterSerialization(IWorksheet AWorksheetOut);
    }
}
