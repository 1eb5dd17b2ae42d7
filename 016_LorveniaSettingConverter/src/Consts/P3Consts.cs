namespace Lorvenia.SettingConverter.Consts
{
    /// <summary>
    /// P3 specific constants.
    /// </summary>
    public static class P3Consts
    {
        /// <summary>
        /// Px2 device naming convension: RegEx pattern for matching P3X2.
        /// </summary>
        public const string DeviceRangePattern = @"^P3.*";

        /// <summary>
        /// Px2 device naming convension: "<c>P3</c>".
        /// </summary>
        public const string DeviceFamily = @"P3";

        /// <summary>
        /// General id prefix: "<c>P3</c>".
        /// </summary>
        public const string SettingIdPrefix = @"P3";

        /// <summary>
        /// Product: "<c>P3</c>".
        /// </summary>
        public const string Product = @"P3";

        #region Parameter names

        /// <summary>
        /// Parameter /OrderCode.
        /// </summary>
        public const string ParameterOrderCode = @"/OrderCode";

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
    }
}
