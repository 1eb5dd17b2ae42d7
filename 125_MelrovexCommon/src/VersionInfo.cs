using System.Reflection;

namespace Melrovex.Common
{
    /// <summary>
    /// Product name and version of the running program (its entry assembly); the stage is the informational version's suffix after the version, e.g. " Beta".
    /// </summary>
    public static class VersionInfo
    {
        private static Assembly Program
        {
            get { return Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly(); }
        }

        public static string AssemblyProduct
        {
            get
            {
                AssemblyProductAttribute attribute = Program.GetCustomAttribute<AssemblyProductAttribute>();
                return attribute == null ? Program.GetName().Name : attribute.Product;
            }
        }

        public static string AssemblyTitle
        {
            get
            {
                AssemblyTitleAttribute attribute = Program.GetCustomAttribute<AssemblyTitleAttribute>();
                return attribute == null ? Program.GetName().Name : attribute.Title;
            }
        }

        public static string AssemblyVersion
        {
            get { return Program.GetName().Version.ToString(); }
        }

        public static string AssemblyDescription
        {
            get
            {
                AssemblyDescriptionAttribute attribute = Program.GetCustomAttribute<AssemblyDescriptionAttribute>();
                return attribute == null ? string.Empty : attribute.Description;
            }
        }

        public static string AssemblyCompany
        {
            get
            {
                AssemblyCompanyAttribute attribute = Program.GetCustomAttribute<AssemblyCompanyAttribute>();
                return attribute == null ? string.Empty : attribute.Company;
            }
        }

        public static string AssemblyCopyright
        {
            get
            {
                AssemblyCopyrightAttribute attribute = Program.GetCustomAttribute<AssemblyCopyrightAttribute>();
                return attribute == null ? string.Empty : attribute.Copyright;
            }
        }

        public static string AssemblyVersionWithStage
        {
            get { return Program.GetName().Version.ToString() + Stage; }
        }

        /// <summary>
        /// Major, minor and build, e.g. "1.2.3", with the stage.
        /// </summary>
        public static string AssemblyVersionShortWithStage
        {
            get { return Program.GetName().Version.ToString(3) + Stage; }
        }

        private static string Stage
        {
            get
            {
                AssemblyInformationalVersionAttribute attribute = Program.GetCustomAttribute<AssemblyInformationalVersionAttribute>();
                if (attribute == null)
                {
                    return string.Empty;
                }
                string version = Program.GetName().Version.ToString();
                return attribute.InformationalVersion.StartsWith(version) ? attribute.InformationalVersion.Substring(version.Length) : string.Empty;
            }
        }
    }
}
