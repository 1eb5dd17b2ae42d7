namespace VelraBex.Common
{
    /// <summary>
    /// Names the scanner list uses to tell the device families' QR scanners apart.
    /// </summary>
    public static class Constants
    {
        public const string P1Model = "P1";
        public const string P1MaxModel1 = "P1 Max";
        public const string P1MaxModel2 = "P1Max";
        public const string P2Model = "P2";

        public const string P1Comm = "P1";
        public const string P2Comm = "P2";
        public const string P5Comm = "P5";
    }
}
