using System.Reflection;

namespace MelbeZo.Utils
{
    public static class AppAssemblyInfo
    {
        /// <summary>Major.minor of the program's version.</summary>
        public static string AssemblyVersionShort
        {
            get
            {
                System.Version v = Assembly.GetExecutingAssembly().GetName().Version;
                return v.Major + "." + v.Minor;
            }
        }
    }
}
