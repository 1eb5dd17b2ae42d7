/*
 * Builds fixed LED label geometry and per-panel layout presets. Each GridLength is read from a
 * centimetre string. These lengths are grouped into three LabelsDimensionConfig objects, which are
 * then combined with orientation, three integer settings, a minimum font size and a font offset
 * into four LedLabelsConfig presets. Static readonly fields initialise in textual order, so each
 * config must stay below the lengths it uses or it would capture default values.
 */
using System.Windows;
using System.Windows.Controls;
using VelraBex.Common.Utils;

namespace DataModel.G5.LedLabels
{
    public static class Constants
    {
        /// <summary>
        /// A zero symbol width makes TextColumnWidth equal to the full P5 label width.
        /// </summary>
        public static readonly GridLength P5SymbolWidth = GridConverter.ConvertFromString("0.0cm");
        public static readonly GridLength P5TextColumnHeight = GridConverter.ConvertFromString("0.5733333333333333cm");
        public static readonly GridLength P5DefaultLabelWidth = GridConverter.ConvertFromString("2.4cm");
        public static readonly GridLength P5DefaultRowWidth = GridConverter.ConvertFromString("2.4cm");
        public static readonly GridLength P5DefaultRowHeight = GridConverter.ConvertFromString("1.72cm");

        public static readonly GridLength SymbolWidthP3 = GridConverter.ConvertFromString("0.3cm");
        public static readonly GridLength P3UTextColumnHeight = GridConverter.ConvertFromString("0.5cm");
        public static readonly GridLength P3XTextColumnHeight = GridConverter.ConvertFromString("0.6cm");
        public static readonly GridLength P3XDefaultLabelWidth = GridConverter.ConvertFromString("3.15cm");
        public static readonly GridLength P3UDefaultLabelWidth = GridConverter.ConvertFromString("4.3cm");
        /// <summary>
        /// This is twice P3XDefaultLabelWidth (2 × 3.15cm). P3U has no separate row width and
        /// reuses its label width instead.
        /// </summary>
        public static readonly GridLength P3XDefaultRowWidth = GridConverter.ConvertFromString("6.3cm");


        public static readonly double MinFontSizeP5 = 5.5;
        public static readonly Point calcFontOffset = new(-14.0, 0.0);
        /// <summary>
        /// The P3U dimensions pass the label width as both label and row width, and the text column
        /// height as both label and row height.
        /// </summary>
        public static readonly LabelsDimensionConfig dimensionP3U = new(SymbolWidthP3, P3UTextColumnHeight, P3UDefaultLabelWidth, P3UDefaultLabelWidth, P3UTextColumnHeight);
        public static readonly LabelsDimensionConfig dimensionP3X = new(SymbolWidthP3, P3XTextColumnHeight, P3XDefaultLabelWidth, P3XDefaultRowWidth, P3XTextColumnHeight);
        public static readonly LabelsDimensionConfig dimensionP5 = new(P5SymbolWidth, P5TextColumnHeight, P5DefaultLabelWidth, P5DefaultRowWidth, P5DefaultRowHeight);
        /// <summary>
        /// Both P5 presets share the P5 dimensions, MinFontSizeP5 and calcFontOffset. The P3
        /// presets below carry their own font sizes and offsets.
        /// </summary>
        public static readonly LedLabelsConfig LedLabelsConfigP520 = new(Orientation.Vertical, 1, 6, 3, MinFontSizeP5, dimensionP5, calcFontOffset);
        public static readonly LedLabelsConfig LedLabelsConfigP530 = new(Orientation.Vertical, 4, 10, 3, MinFontSizeP5, dimensionP5, calcFontOffset);
        public static readonly LedLabelsConfig LedLabelsConfigP3X = new(Orientation.Horizontal, 0, 7, 2, 6.0, dimensionP3X, new(-30.0, -4.0));
        public static readonly LedLabelsConfig LedLabelsConfigP3U = new(Orientation.Horizontal, 0, 5, 1, 5.5, dimensionP3U, new(-19.0, -4.0));

    }

}
