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
