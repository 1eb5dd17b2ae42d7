/*
 * Records the column and row keys of one cell pair and the status its conversion produced.
 */
namespace Studio.Data.Driver.Courier
{
    public class ConversionReportEntry
    {
        private CellsPair.ConversionStatus conversionStatus;
        private int column;
        private int row;

        /// <summary>
        /// The position is fixed here. Status starts as None until CellsPair.Convert assigns it.
        /// </summary>
        public ConversionReportEntry(int column, int row)
        {
            this.column = column;
            this.row = row;
            this.conversionStatus = CellsPair.ConversionStatus.None;
        }

        public int Column
        {
            get
            {
                return this.column;
            }
        }

        public int Row
        {
            get
            {
                return this.row;
            }
        }

        public CellsPair.ConversionStatus Status
        {
            get
            {
                return this.conversionStatus;
            }
            set
            {
                this.conversionStatus = value;
            }
        }
    }
}
