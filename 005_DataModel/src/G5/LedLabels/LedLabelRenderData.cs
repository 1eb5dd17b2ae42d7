/*
 * Holds label layout data. LabelsDimensionConfig stores a preset's cell sizes and derives the text
 * column width. LedDocumentData collects the parameters placed on a panel as function buttons,
 * LEDs, object buttons and location texts. LedLabelRenderData carries the display options and
 * per-LED data used for drawing.
 */
using VelraBex.Infrastructure.Enums;
using System.Collections.Generic;

namespace DataModel.G5.LedLabels
{
    public class LabelsDimensionConfig
    {
        /// <summary>
        /// Argument order differs from the property names: columnHeight becomes
        /// DefaultSingleLabelHeight, and the row width and row height arguments come last.
        /// </summary>
        public LabelsDimensionConfig(System.Windows.GridLength symbolColumnWidth, System.Windows.GridLength columnHeight, System.Windows.GridLength defaultLabelWidth, System.Windows.GridLength defaultRowWidth, System.Windows.GridLength defaultRowHeight)
        {
            SymbolWidth = symbolColumnWidth;
            DefaultSingleLabelWidth = defaultLabelWidth;
            DefaultRowWidth = defaultRowWidth;
            DefaultSingleLabelHeight = columnHeight;
            DefaultRowHeight = defaultRowHeight;
        }

        public System.Windows.GridLength SymbolWidth { get; private set; }

        public System.Windows.GridLength TextColumnWidth
        {
            // This is the label width minus the symbol width, for example 3.15cm less 0.3cm for
            // P3X. It is built with the GridLength(double) constructor, which produces a
            // pixel-unit length whatever the source unit was.
            get { return new System.Windows.GridLength(DefaultSingleLabelWidth.Value - SymbolWidth.Value); }
        }

        public System.Windows.GridLength DefaultSingleLabelWidth { get; private set; }

        public System.Windows.GridLength DefaultSingleLabelHeight { get; private set; }

        public System.Windows.GridLength DefaultRowWidth { get; private set; }
        public System.Windows.GridLength DefaultRowHeight { get; private set; }
    }

    public class LedDocumentData
    {
        /// <summary>
        /// The lists start empty so callers can add items without null checks. The three location
        /// items start null.
        /// </summary>
        public LedDocumentData()
        {
            FunctionButton = new List<FunctionBtnItem>();
            Labels = new List<LedLabelItem>();
            ObjButton = new List<DescriptionItem>();
        }

        public LocalPanelType PanelType { get; set; }

        public List<FunctionBtnItem> FunctionButton { get; set; }

        public List<LedLabelItem> Labels { get; set; }

        public List<DescriptionItem> ObjButton { get; set; }

        public DescriptionItem MainLocation { get; set; }

        public DescriptionItem Sublocation { get; set; }

        public DescriptionItem DeviceName { get; set; }
    }

    public class LedLabelRenderData
    {
        public LocalPanelType DisplayType { get; set; }
        public List<SingleLabelData> Leds { get; set; }
        public Enums.AlignType AlignmentType { get; set; }

        public Enums.ColorScheme LedColorScheme { get; set; }

        public bool ShowSymbol { get; set; }
        public Enums.FontSizeType FontMode { get; set; }

        public P5LedLabelRenderData P5Data { get; set; }
    }
}
