using CommonsLib.Registry;
using Microsoft.Win32;

namespace CommonsLib.SclMngWrapper
{
    /// <summary>
    /// The SCL transformation chain the programs apply, kept in the registry key of the program: the machine's
    /// chain (local machine, written by the installer) and the user's own (current user), each with the file
    /// version of the program that wrote it.
    /// </summary>
    public static class SclMngTransformationsConfig
    {
        private const string TRANSFORMATIONS_VALUE = "SclMngTransformations";
        private const string TRANSFORMATIONS_VERSION_VALUE = "SclMngTransformationsVersion";

        public static string GetUserTransformations()
        {
            return new AppRegistry().GetValue(TRANSFORMATIONS_VALUE, string.Empty, true);
        }

        public static string GetUserTransformationsVersion()
        {
            return new AppRegistry().GetValue(TRANSFORMATIONS_VERSION_VALUE, string.Empty, true);
        }

        public static string GetMachineTransformations()
        {
            return new AppRegistry().GetValue(TRANSFORMATIONS_VALUE, string.Empty, false);
        }

        public static string GetMachineTransformationsVersion()
        {
            return new AppRegistry().GetValue(TRANSFORMATIONS_VERSION_VALUE, string.Empty, false);
        }

        /// <summary>
        /// The user's chain where the user has set one, else the machine's.
        /// </summary>
        public static string GetTransformations()
        {
            string transformations = GetUserTransformations();
            return string.IsNullOrEmpty(transformations) ? GetMachineTransformations() : transformations;
        }

        public static void SetUserTransformations(string transformations)
        {
            new AppRegistry().SetValue(TRANSFORMATIONS_VALUE, transformations, RegistryValueKind.String);
        }

        public static void SetUserTransformationsVersion(string version)
        {
            new AppRegistry().SetValue(TRANSFORMATIONS_VERSION_VALUE, version, RegistryValueKind.String);
        }
    }
}
