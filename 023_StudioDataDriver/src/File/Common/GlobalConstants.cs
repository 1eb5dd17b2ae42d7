namespace Studio.Data.Driver.File.Common
{
    /// <summary>
    /// Constants the drivers' callers pass to them.
    /// </summary>
    public static class GlobalConstants
    {
        /// <summary>
        /// Which relay types a driver is asked for (IDriverManager.GetRelayTypes).
        /// </summary>
        public static class TypeStructureRequest
        {
            /// <summary>The relay types that settings files are made for.</summary>
            public const int ConcreteTypes = (int)Studio.Data.Model.Configuration.FileFolderEnum.Settings;
        }
    }
}
