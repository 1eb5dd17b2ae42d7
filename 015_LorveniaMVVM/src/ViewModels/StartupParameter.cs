using System.Globalization;

namespace Lorvenia.MVVM.ViewModels
{
    /// <summary>
    /// What the program was started with: as administrator (the mapping editor) or not, and the
    /// culture asked for.
    /// </summary>
    public static class StartupParameter
    {
        public static bool IsAdmin { get; set; }

        public static CultureInfo CultureInfo { get; set; }
    }
}
