namespace Lorvenia.SettingConverter.Consts
{
    /// <summary>
    /// P5 specific constants.
    /// </summary>
    public static class P5Consts
    {
        /// <summary>
        /// Px3 device naming convension: RegEx pattern for matching P5.
        /// </summary>
        public const string DeviceRangePattern = @"^P5.*";

        /// <summary>
        /// Px3 device naming convension: "<c>P5</c>".
        /// </summary>
        public const string DeviceFamily = @"P5";

        /// <summary>
        /// General id prefix: "<c>P5</c>".
        /// </summary>
        public const string SettingIdPrefix = @"P5";

        /// <summary>
        /// Product: "<c>P5</c>".
        /// </summary>
        public const string Product = @"P5";

        #region Parameter names

        /// <summary>
        /// Parameter /FlashOrderCode.
        /// </summary>
        public const string ParameterFlashOrderCode = @"/FlashOrderCode";

        /// <summary>
        /// Parameter /PrgVersion.
        /// </summary>
        public const string ParameterFirmwareVersion = @"/PrgVersion";

        /// <summary>
        /// Parameter /BuildVersion.
        /// </summary>
        public const string ParameterBuildVersion = @"/BuildVersion";

        /// <summary>
        /// Parameter /ApplOption.
        /// </summary>
        public const string ParameterApplOption = @"/ApplOption";

        #endregion Parameter names

        #region Firmware versions

        /// <summary>
        /// Firmware and build versions format: "<c>{0}.{1}</c>" where '{0}' is the major firmware version and '{1}' is the build version.
        /// </summary>
        public const string FirmwareAndBuildVersionsFormat = @"{0}.{1}";

        #endregion Firmware versions

        #region Device names

        /// <summary>
        /// Device: "<c>P5F30</c>".
        /// </summary>
        public const string DeviceP5F30 = @"P5F30";

        /// <summary>
        /// Device: "<c>P5M30</c>".
        /// </summary>
        public const string DeviceP5M30 = @"P5M30";

        /// <summary>
        /// Device: "<c>P5U20</c>".
        /// </summary>
        public const string DeviceP5U20 = @"P5U20";

        /// <summary>
        /// Device: "<c>P5V20</c>".
        /// </summary>
        public const string DeviceP5V20 = @"P5V20";

        #endregion Device names

        #region Table names

        /// <summary>
        /// Group name: "<c>VS_LED_Name_3xx_P52</c>".
        /// </summary>
        public const string GroupLedNamesP52 = @"VS_LED_Name_3xx_P52";

        /// <summary>
        /// Group name: "<c>VS_LED_Name_3xx_P53</c>".
        /// </summary>
        public const string GroupLedNamesP53 = @"VS_LED_Name_3xx_P53";

        #endregion Table names

        #region Parameter names

        /// <summary>
        /// Parameter name: "<c>VSM_DlyTyp</c>".
        /// </summary>
        public const string ParamterVSM_DlyTyp = @"VSM_DlyTyp";

        /// <summary>
        /// Group name: "<c>VS_Recorder</c>".
        /// </summary>
        public const string GroupDisturbanceRecorder = @"VS_Recorder";

        /// <summary>
        /// Parameter name: "<c>RecLinksString</c>".
        /// </summary>
        public const string ParameterRecLinksString = @"RecLinksString";

        /// <summary>
        /// Parameter name: "<c>RecLinkAdd</c>".
        /// </summary>
        public const string ParameterRecLinkAdd = @"RecLinkAdd";

        /// <summary>
        /// Parameter name: "<c>RecLinkDel</c>".
        /// </summary>
        public const string ParameterRecLinkDel = @"RecLinkDel";

        #endregion Parameter names
    }
}
