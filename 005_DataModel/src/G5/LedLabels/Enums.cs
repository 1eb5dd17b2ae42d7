/*
 * Groups the byte-backed enumerations used by the LED label model: alignment, button colours,
 * colour schemes, device label kinds, font sizing mode, label kind, LED colour and a flag set of
 * selectable LED colours. Every enum here reserves 0 for None.
 */
using System;

namespace DataModel.G5.LedLabels
{
    public class Enums
    {
        public enum AlignType : byte
        {
            None = 0,
            Left = 1,
            Right = 2,
            Center = 3,
            ScreenEdges = 4
        }

        public enum ButtonColors : byte
        {
            None = 0,
            GreenRed = 1,
            RedGreen = 2
        }

        public enum ColorScheme : byte
        {
            None = 0,
            DarkOnLight = 1,
            LightOnDark = 2,
            ColorOnLight = 3,
            ColorOnDark = 4
        }

        public enum DeviceLabel : byte
        {
            None = 0,
            MainLocation = 1,
            Sublocation = 2,
            DeviceName = 3
        }

        public enum FontSizeType : byte
        {
            None = 0,
            Fixed = 1,
            Dynamic = 2
        }

        public enum LabelType : byte
        {
            None = 0,
            Led = 1,
            FunctionBtn = 2,
            Obj = 3,
            Description = 4
        }

        public enum LedColor : byte
        {
            None = 0,
            Red = 1,
            Green = 2,
            Orange = 3
        }

        /// <summary>
        /// Values combine bitwise, so GreenRed is 3 and GreenRedOrange is 7. Checking for one
        /// colour therefore needs a bit test rather than an equality test.
        /// </summary>
        [Flags]
        public enum LedLabelSelect : byte
        {
            None = 0,
            Green = 1,
            Red = 2,
            Orange = 4,
            GreenRed = Green | Red,
            GreenRedOrange = Green | Red | Orange
        }
    }
}
