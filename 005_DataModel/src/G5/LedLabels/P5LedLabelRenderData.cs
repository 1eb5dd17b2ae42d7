/*
 * Mutable holder for rendering one P5 LED label set: the panel display type, the function-button
 * labels, the two object labels, the device label, and alignment and colour choices.
 */
using System.Collections.Generic;
using static DataModel.G5.LedLabels.Enums;
using LocalPanelType = VelraBex.Infrastructure.Enums.LocalPanelType;

namespace DataModel.G5.LedLabels
{
    public class P5LedLabelRenderData
    {
        public LocalPanelType DisplayType { get; set; }
        public List<SingleLabelData> FunctionButtons { get; set;}
        public SingleLabelData Obj1Open { get; set; }
        public SingleLabelData Obj2Closed { get; set; }
        public AlignType AlignmentType { get; set; }
        public ColorScheme FunctionColorScheme { get; set; }
        public ButtonColors ButtonColorsGroup { get; set; }
        public SingleLabelData DeviceLabel { get; set; }
    }
}
