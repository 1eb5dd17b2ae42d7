/*
 * Accumulates the outcome of a conversion. Each entry passed to AddEntry is kept in order and
 * counted by its status. TotalConverted and ValueDiff are public counters that the converter
 * increments itself. LogDetails and LogStatus append localized text lines to a list supplied by
 * the caller.
 */
namespace Studio.Data.Driver.Courier
{
    using Melrovex.Globalization;
    using System.Collections.Generic;
    using System.Diagnostics;

    public class ConversionReport
    {
        /// <summary>
        /// Changed only through the TotalConverted setter, never by AddEntry.
        /// </summary>
        private int totalConvertedCount = 0;
        /// <summary>
        /// Includes the step-aligned conversions, which are also counted separately in
        /// alignedCount.
        /// </summary>
        private int convertedCount = 0;
        private int referenceOnlyCount = 0;
        private int alignedCount = 0;
        private int targetOnlyCount = 0;
        private int readOnlyCount = 0;
        /// <summary>
        /// Changed only through the ValueDiff setter.
        /// </summary>
        private int valueDiff = 0;
        private List<ConversionReportEntry> entries;
        private int incompatibleCount = 0;

        public ConversionReport()
        {
            this.entries = new List<ConversionReportEntry>();
        }

        /// <summary>
        /// ConvertedAlignedToStep increments both the aligned and the converted counts.
        /// StringNotFound and Incompatible share one counter. A None status only asserts in debug
        /// builds, but the entry is still stored.
        /// </summary>
        public void AddEntry(ConversionReportEntry reportEntry)
        {
            switch (reportEntry.Status)
            {
                case CellsPair.ConversionStatus.ReferenceOnly:
                    this.referenceOnlyCount++;
                    break;

                case CellsPair.ConversionStatus.TargetOnly:
                    this.targetOnlyCount++;
                    break;

                case CellsPair.ConversionStatus.Converted:
                    this.convertedCount++;
                    break;

                case CellsPair.ConversionStatus.ConvertedAlignedToStep:
                    this.alignedCount++;
                    this.convertedCount++;
                    break;

                case CellsPair.ConversionStatus.StringNotFound:
                    this.incompatibleCount++;
                    break;

                case CellsPair.ConversionStatus.Incompatible:
                    this.incompatibleCount++;
                    break;

                case CellsPair.ConversionStatus.TargetReadOnly:
                    this.readOnlyCount++;
                    break;

                default:
                    Debug.Assert(false);
                    break;
            }
            this.entries.Add(reportEntry);
        }

        /// <summary>
        /// Writes one line per entry that has a message. Converted and None entries leave the text
        /// empty and are skipped. Column and row are printed as two-digit uppercase hex, so column
        /// 10, row 3 becomes "0A.03" followed by the message.
        /// </summary>
        public void LogDetails(List<string> list)
        {
            foreach (ConversionReportEntry entry in this.entries)
            {
                string item = string.Empty;
                switch (entry.Status)
                {
                    case CellsPair.ConversionStatus.ReferenceOnly:
                        item = LanguageResources.GetString("CellNotFoundInTarget");
                        break;

                    case CellsPair.ConversionStatus.TargetOnly:
                        item = LanguageResources.GetString("CellNotFoundInSource");
                        break;

                    case CellsPair.ConversionStatus.Converted:
                        break;

                    case CellsPair.ConversionStatus.ConvertedAlignedToStep:
                        // Joins three resource strings, each followed by " .".
                        item = LanguageResources.GetString("TheValueOfThisCellIsNotAlignedonAStepSize") + " ." + LanguageResources.GetString("AlignmentForEachStepIsCalculatedFromTheMinimumValue") + " ." + LanguageResources.GetString("TheValueWillBeCorrected") + " .";
                        break;

                    case CellsPair.ConversionStatus.StringNotFound:
                        item = LanguageResources.GetString("CellStringNotFound");
                        break;

                    case CellsPair.ConversionStatus.Incompatible:
                        item = LanguageResources.GetString("IncompatibleCellTypes");
                        break;

                    case CellsPair.ConversionStatus.TargetReadOnly:
                        item = LanguageResources.GetString("TargerCellReadOnly");
                        break;
                }
                if (!string.IsNullOrEmpty(item))
                {
                    list.Add(string.Format("{0:X2}.{1:X2} {2}", entry.Column, entry.Row, item));
                }
            }
        }

        /// <summary>
        /// Appends exactly three lines: the value-difference count, the converted count (which
        /// includes step-aligned cells), and a closing message.
        /// </summary>
        public void LogStatus(List<string> list)
        {
            list.Add(string.Format("{0}: {1:d}", LanguageResources.GetString("NumberOfConvertedCellsWithDifferentValue"), this.valueDiff));
            list.Add(string.Format("{0}: {1:d}", LanguageResources.GetString("TotalNumberOfConvertedCells"), this.convertedCount));
            list.Add(string.Format("{0}", LanguageResources.GetString("CourierPostConvertMessage")));
        }

        /// <summary>
        /// Includes ConvertedAlignedToStep entries.
        /// </summary>
        public int Converted
        {
            get
            {
                return this.convertedCount;
            }
        }

        public int ConvertedAlignedToStep
        {
            get
            {
                return this.alignedCount;
            }
        }

        /// <summary>
        /// Includes StringNotFound entries.
        /// </summary>
        public int Incompatible
        {
            get
            {
                return this.incompatibleCount;
            }
        }

        public int ReadOnly
        {
            get
            {
                return this.readOnlyCount;
            }
        }

        public int ReferenceOnly
        {
            get
            {
                return this.referenceOnlyCount;
            }
        }

        public int TargetOnly
        {
            get
            {
                return this.targetOnlyCount;
            }
        }

        public int TotalConverted
        {
            get
            {
                return this.totalConvertedCount;
            }
            set
            {
                this.totalConvertedCount = value;
            }
        }

        public int ValueDiff
        {
            get
            {
                return this.valueDiff;
            }
            set
            {
                this.valueDiff = value;
            }
        }
    }
}
