using System.Reflection;

namespace FennoZa.S1.Studio.DiagnosticTool.Base
{
    /// <summary>
    /// Product name and version of the running tool (its entry assembly).
    /// </summary>
    public static class VersionInfo
    {
        private static Assembly Tool
        {
            get { return Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly(); }
        }

        public static string AssemblyProduct
        {
            get
            {
                object[] attributes = Tool.GetCustomAttributes(typeof(AssemblyProductAttribute), false);
                return attributes.Length == 0 ? Tool.GetName().Name : ((AssemblyProductAttribute)attributes[0]).Product;
            }
        }

        /// <summary>
        /// Major and minor version, e.g. "1.2".
        /// </summary>
        public static string AssemblyVersionShort
        {
            get { return Tool.GetName().Version.ToString(2); }
        }
    }
}
