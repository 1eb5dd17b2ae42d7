namespace VelraBex.Common.Common.Extensions
{
    public static class StringExtensions
    {
        public static string UppercaseFirst(this string text)
        {
            return string.IsNullOrEmpty(text) ? text : char.ToUpperInvariant(text[0]) + text.Substring(1);
        }
    }
}
