using System.Collections.Generic;

namespace VelraBex.Infrastructure.Consts
{
    /// <summary>
    /// Date formats the devices support, keyed by their separator, in the order of the device's
    /// DateStyle options.
    /// </summary>
    public static class SupportedDateTime
    {
        public static readonly IDictionary<char, string> DateStyleMapping = new Dictionary<char, string>
        {
            { '-', "yyyy-MM-dd" },
            { '.', "dd.MM.yyyy" },
            { '/', "MM/dd/yyyy" }
        };
    }
}
