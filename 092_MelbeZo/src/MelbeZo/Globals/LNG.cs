namespace MelbeZo.Globals
{
    /// <summary>The UI languages, as culture names.</summary>
    public static class LNG
    {
        public const string ENGLISH = "en-US";
        public const string FRENCH = "fr-FR";
        public const string SPANISH = "es-ES";
        public const string GERMAN = "de-DE";
        public const string RUSSIAN = "ru-RU";
        public const string CHINESE = "zh-CHS";
    }
}
