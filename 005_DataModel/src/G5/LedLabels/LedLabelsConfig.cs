/*
 * Holds LED label layout settings that are set once by the constructor through private setters:
 * row count, colour number, font sizing, sub-label orientation and function-button columns. Every
 * width and height is forwarded to the LabelsDimensionConfig passed in.
 */
using System.Windows;
using System.Windows.Controls;

namespace DataModel.G5.LedLabels
{
    public class LedLabelsConfig
    {
        private readonly LabelsDimensionConfig labelDimension;

        /// <summary>
        /// labelDimension is stored as given; a null value only fails later, when one of the
        /// dimension properties is read.
        /// </summary>
        public LedLabelsConfig(Orientation subLabelsOrientation, int functionBtnColumns, int rowsCount, int colorNumber, 
            double minFontSize, LabelsDimensionConfig labelDimension, Point calcFontOffset)
        {
            this.labelDimension = labelDimension;
            RowsCount = rowsCount;
            ColorNumber = colorNumber;
            // DefaultFontSize is always 12, whatever the arguments are; MinFontSize comes from
            // minFontSize.
            DefaultFontSize = 12d;
            MinFontSize = minFontSize;
            SubLabelsOrientation = subLabelsOrientation;
            FunctionButtonsColumn = functionBtnColumns;
            CalculateFontOffset = calcFontOffset;
        }

        public double DefaultFontSize { get; private set; }
        public double MinFontSize { get; private set; }
        public Point CalculateFontOffset { get; private set; }
        /// <summary>
        /// Each dimension getter reads the stored LabelsDimensionConfig on every access instead of
        /// keeping its own value.
        /// </summary>
        public GridLength SymbolWidth => labelDimension.SymbolWidth;
        public GridLength TextColumnWidth => labelDimension.TextColumnWidth;
        public GridLength DefaultSingleLabelWidth => labelDimension.DefaultSingleLabelWidth;
        public GridLength DefaultSingleLabelHeight => labelDimension.DefaultSingleLabelHeight;
        public GridLength DefaultRowWidth => labelDimension.DefaultRowWidth;
        public GridLength DefaultRowHeight => labelDimension.DefaultRowHeight;
        public int RowsCount { get; private set; }
        public int ColorNumber { get; private set; }
        public Orientation SubLabelsOrientation { get; private set; }
        public int FunctionButtonsColumn { get; private set; }
    }
}
