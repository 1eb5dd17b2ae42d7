using System;

namespace VelraBex.Common.Common.Extensions
{
    /// <summary>
    /// The clock the date helpers read; it can be set to a fixed time.
    /// </summary>
    public static class DateTimeExtension
    {
        public static Func<DateTime> NowProvider { get; set; } = () => DateTime.Now;

        public static DateTime Now => NowProvider();
    }
}
