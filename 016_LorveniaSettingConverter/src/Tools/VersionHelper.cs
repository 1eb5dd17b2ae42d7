using System;

namespace Lorvenia.SettingConverter.Tools
{
    public static class VersionHelper
    {
        /// <summary>
        /// A version from text such as "2", "2.1" or "2.1.0.3"; a lone number gets minor 0.
        /// Text that is not a version gives null.
        /// </summary>
        public static Version Parse(string text)
        {
            text = text?.Trim();
            if (int.TryParse(text, out int major))
            {
                return new Version(major, 0);
            }
            return Version.TryParse(text, out Version version) ? version : null;
        }
    }
}
