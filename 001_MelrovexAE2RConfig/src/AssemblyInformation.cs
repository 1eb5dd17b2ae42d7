using System.Reflection;

namespace Melrovex.AE2RConfig
{
    /// <summary>
    /// Product details read from the attributes of this assembly.
    /// </summary>
    public static class AssemblyInformation
    {
        public static string AssemblyTitle
        {
            get { return GetAttribute<AssemblyTitleAttribute>()?.Title ?? string.Empty; }
        }

        public static string AssemblyVersion
        {
            get { return typeof(AssemblyInformation).Assembly.GetName().Version.ToString(); }
        }

        /// <summary>
        /// The file version.
        /// </summary>
        public static string Build
        {
            get { return GetAttribute<AssemblyFileVersionAttribute>()?.Version ?? string.Empty; }
        }

        public static string AssemblyCopyright
        {
            get { return GetAttribute<AssemblyCopyrightAttribute>()?.Copyright ?? string.Empty; }
        }

        public static string AssemblyCompany
        {
            get { return GetAttribute<AssemblyCompanyAttribute>()?.Company ?? string.Empty; }
        }

        public static string AssemblyDescription
        {
            get { return GetAttribute<AssemblyDescriptionAttribute>()?.Description ?? string.Empty; }
        }

        private static T GetAttribute<T>() where T : System.Attribute
        {
            object[] attributes = typeof(AssemblyInformation).Assembly.GetCustomAttributes(typeof(T), false);
            return attributes.Length == 0 ? null : (T)attributes[0];
        }
    }
}
