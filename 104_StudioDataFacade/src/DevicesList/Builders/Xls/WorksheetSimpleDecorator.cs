using Syncfusion.XlsIO;

namespace Studio.Data.Facade.DevicesList.Builders.Xls
{
	/// <summary>
    /// Decorator for Common Worksheet
    /// </summary>
    internal class WorksheetSimpleDecorator : WorksheetDecorator
    {
        #region Fields

        //number of columns in worksheet
        int columnsToFitCount = 0;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Constructor.
        /// </summary>
        public WorksheetSimpleDecorator(int columnsToFitCountIn)
        {
            columnsToFitCount = columnsToFitCountIn;
        }

        #endregion Constructors

        #region Public Methods

        /// <summary>
        /// Method overridden from WorksheetDecorator.
        /// </summary>
        /// <param name="AWorksheetOut">The worksheet to which the decoration is applied.</param>
        public override void AfterSerialization(IWorksheet AWorksheetOut)
        {
            // Excel columns are 1-based, so columns 1 through columnsToFitCount are fitted; a
            // count of zero or less fits nothing.
            for (int i = 1; i <= columnsToFitCount; i++)
            {
                AWorksheetOut.AutofitColumn(i);
            }
        }

        #endregion Public Methods
    }
}
