using System;
using System.Reflection;

namespace Studio.Classes
{
    /// <summary>
    /// Product, company, version and build of the program, read from the assembly's attributes.
    /// </summary>
    public static class ApplicationInfo
    {
        private static Assembly Assembly
        {
            get { return typeof(ApplicationInfo).Assembly; }
        }

        private static T Attribute<T>() where T : Attribute
        {
            object[] attributes = Assembly.GetCustomAttributes(typeof(T), false);
            return attributes.Length == 0 ? null : (T)attributes[0];
        }

        public static string AssemblyProduct
        {
            get
            {
                AssemblyProductAttribute a = Attribute<AssemblyProductAttribute>();
                return a == null ? Assembly.GetName().Name : a.Product;
            }
        }

        public static string AssemblyCompany
        {
            get
            {
                AssemblyCompanyAttribute a = Attribute<AssemblyCompanyAttribute>();
                return a == null ? string.Empty : a.Company;
            }
        }

        public static string AssemblyCopyright
        {
            get
            {
                AssemblyCopyrightAttribute a = Attribute<AssemblyCopyrightAttribute>();
                return a == null ? string.Empty : a.Copyright;
            }
        }

        public static string AssemblyConfiguration
        {
            get
            {
                AssemblyConfigurationAttribute a = Attribute<AssemblyConfigurationAttribute>();
                return a == null ? string.Empty : a.Configuration;
            }
        }

        /// <summary>
        /// Major and minor version, e.g. "2.1".
        /// </summary>
        public static string AssemblyReleaseVersionShort
        {
            get
            {
                Version v = Assembly.GetName().Version;
                return string.Format("{0}.{1}", v.Major, v.Minor);
            }
        }
    }
}
