namespace Lorvenia.SettingConverter.Consts
{
    /// <summary>
    /// S20 specific constants.
    /// </summary>
    public static class S20Consts
    {
        /// <summary>
        /// Application type group name "<c>IDENTIFICATIONAPPLICATION</c>".
        /// </summary>
        public const string ApplicationTypeGroup = @"IDENTIFICATIONAPPLICATION";

        /// <summary>
        /// Application type parameter name "<c>TYPEAPPLI</c>".
        /// </summary>
        public const string ApplicationTypeParameter = @"TYPEAPPLI";
    }
}
