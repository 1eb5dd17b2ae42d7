/*
 * Per-label render state with public setters: type, column and order position, font size, column
 * measurements, bound value, selection, LED colour, rendered text lines, a line count and a
 * view-box scale.
 */
using static DataModel.G5.LedLabels.Enums;

namespace DataModel.G5.LedLabels
{
    public class SingleLabelData
    {
        public LabelType LabelType { get; set; }
        public int ColumnNumber { get; set; }
        public int OrderNumber { get; set; }
        public double FontSize { get; set; }
        public double DefaultLabelWidth { get; set; }
        public double ColumnSymbolWidth { get; set; }
        public double ColumnTextWidth { get; set; }
        public double ColumnTextHeight { get; set; }
        public ValueBinder Binder { get; set; }
        public bool IsSelected { get; set; }
        public LedColor Led { get; set; }
        public string[] RenderedTextLines { get; set; }
        public int LinesCount { get; set; }
        public double ViewBoxScale { get; set; }
    }
}
