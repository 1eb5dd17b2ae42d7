namespace Lorvenia.MVVM.Utils
{
    /// <summary>
    /// What the program was started with: as administrator (the mapping editor) or not, and the
    /// name of the culture asked for.
    /// </summary>
    public static class StartupParameter
    {
        public static bool IsAdmin { get; set; }

        public static string CultureInfo { get; set; }
    }
}
