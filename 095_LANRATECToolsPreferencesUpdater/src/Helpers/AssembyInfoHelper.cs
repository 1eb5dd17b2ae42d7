using System;
using System.Linq;
using System.Reflection;

namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
    /// <summary>
    /// Helper class with static support of assembly information
    /// </summary>
    internal sealed class AssembyInfoHelper
    {
        #region Constructors

        /// <summary>
        /// The private constructor prevents creating instances; all members are static.
        /// </summary>
        private AssembyInfoHelper() { }

        #endregion

        #region Implementations

        /// <summary>
        /// This method executes dynamical loading of the assembly being referenced
        /// and searches it for an attribute of the certain type. If the attribute
        /// isn't found returns null, otherwise the file version from the AssemblyFileVersionAttribute
        /// </summary>
        /// <param name="path">The full path and name to the file with assembly</param>
        /// <returns>The assembly file version if the attribute is found, null otherwise</returns>
        public static string GetAssemblyFileVersion(string path)
        {
            // Each getter returns null on failure after logging, so callers must handle null.
            const String cannotObtainFileVersionAssemblyMessage = @"Unable to obtain assembly file version. Assembly file does not exist, path: {0}.";
            const String cannotLoadFileVersionMessage = @"Unable to obtain assembly file version. Reason: {0}, exception type: {1}, assembly file path: {2}.";

            // check if assembly file exists
            if (!System.IO.File.Exists(path))
            {
                ProgramLog.Error(String.Format(cannotObtainFileVersionAssemblyMessage, path));

                return null;
            }

            try
            {
                // load the assembly reference
                Assembly assembly = LoadAssembly(path);
                // get attributes of AssemblyFileVersioAttribute type residing in assembly
                object[] attributes = assembly.GetCustomAttributes(typeof(AssemblyFileVersionAttribute), true);

                // return the only attribute with assembly file version information
                return ((AssemblyFileVersionAttribute)attributes[0]).Version.ToString();
            }
            catch (Exception ex)
            {
                ProgramLog.Error(string.Format(cannotLoadFileVersionMessage, ex.Message, ex.GetType(), path)); 
            }

            // otherwise none was found
            return null;
        }

        /// <summary>
        /// This method executes dynamical loading of the assembly being referenced
        /// and returns its assembly version. If the assembly cannot be loaded returns null
        /// </summary>
        /// <param name="path">The full path and name to the file with assembly</param>
        /// <returns>The assembly version if the assembly is loaded, null otherwise</returns>
        public static string GetAssemblyVersion(string path)
        {
            const String cannotObtainAssemblyVersionAssemblyMessage = @"Unable to obtain assembly version. Assembly file does not exist, path: {0}.";
            const String cannotLoadAssemblyVersionMessage = @"Unable to obtain assembly version. Reason: {0}, exception type: {1}, assembly file path: {2}.";
                        
            // check if assembly file exists
            if (!System.IO.File.Exists(path))
            {
                ProgramLog.Error(String.Format(cannotObtainAssemblyVersionAssemblyMessage, path));

                return null;
            }

            try
            {
                // load the assembly reference
                Assembly assembly = LoadAssembly(path);
                
                // return the only assembly version
                return assembly.GetName().Version.ToString();
            }
            catch (Exception ex)
            {
                ProgramLog.Error(string.Format(cannotLoadAssemblyVersionMessage, ex.Message, ex.GetType(), path));
            }

            // otherwise none was found
            return null;
        }

        /// <summary>
        /// This method executes dynamical loading of the assembly being referenced
        /// and searches it for an attribute of the certain type. If the attribute
        /// isn't found returns null, otherwise the company from the AssemblyCompanyAttribute
        /// </summary>
        /// <param name="path">The full path and name to the file with assembly</param>
        /// <returns>The assembly company if the attribute is found, null otherwise</returns>
        public static string GetCompanyName(string path)
        {
            const String cannotObtainAssemblyCompanyAssemblyMessage = @"Unable to obtain assembly company name. Assembly file does not exist, path: {0}.";
            const String cannotLoadAssemblyCompanyMessage = @"Unable to obtain assembly company name. Reason: {0}, exception type: {1}, assembly file path: {2}.";

            // check if assembly file exists
            if (!System.IO.File.Exists(path))
            {
                ProgramLog.Error(String.Format(cannotObtainAssemblyCompanyAssemblyMessage, path));

                return null;
            }

            try
            {
                // load the assembly reference
                Assembly assembly = LoadAssembly(path);
                // get attributes of AssemblyCompanyAttribute type residing in assembly
                object[] attributes = assembly.GetCustomAttributes(typeof(AssemblyCompanyAttribute), true);

                // return the only attribute with assembly company information
                return ((AssemblyCompanyAttribute)attributes[0]).Company.ToString();
            }
            catch(Exception ex)
            {
                ProgramLog.Error(string.Format(cannotLoadAssemblyCompanyMessage, ex.Message, ex.GetType(), path));
            }

            // otherwise none was found
            return null;
        }

        /// <summary>
        /// This method executes dynamical loading of the assembly being referenced
        /// and searches it for an attribute of the certain type. If the attribute
        /// isn't found returns null, otherwise the copyright from the AssemblyCopyrightAttribute
        /// </summary>
        /// <param name="path">The full path and name to the file with assembly</param>
        /// <returns>The assembly copyright if the attribute is found, null otherwise</returns>
        public static string GetCopyright(string path)
        {
            const String cannotObtainAssemblyCopyrightAssemblyMessage = @"Unable to obtain assembly copyright. Assembly file does not exist, path: {0}.";
            const String cannotLoadAssemblyCopyrightMessage = @"Unable to obtain assembly copyright. Reason: {0}, exception type: {1}, assembly file path: {2}.";

            // check if assembly file exists
            if (!System.IO.File.Exists(path))
            {
                ProgramLog.Error(String.Format(cannotObtainAssemblyCopyrightAssemblyMessage, path));

                return null;
            }

            try
            {
                // load the assembly reference
                Assembly assembly = LoadAssembly(path);
                // get attributes of AssemblyCopyrightAttribute type residing in assembly
                object[] attributes = assembly.GetCustomAttributes(typeof(AssemblyCopyrightAttribute), true);

                // return the only attribute with assembly copyright information
                return ((AssemblyCopyrightAttribute)attributes[0]).Copyright.ToString();
            }
            catch(Exception ex)
            {
                ProgramLog.Error(string.Format(cannotLoadAssemblyCopyrightMessage, ex.Message, ex.GetType(), path));
            }

            // otherwise none was found
            return null;
        }

        /// <summary>
        /// This method executes dynamical loading of the assembly being referenced
        /// and searches it for an attribute of the certain type. If the attribute
        /// isn't found returns null, otherwise the title from the AssemblyTitleAttribute
        /// </summary>
        /// <param name="path">The full path and name to the file with assembly</param>
        /// <returns>The assembly title if the attribute is found, null otherwise</returns>
        public static string GetAssemblyTitle(string path)
        {
            const String cannotObtainAssemblyTitleMessage = @"Unable to obtain assembly title. Assembly file does not exist, path: {0}.";
            const String cannotLoadAssemblyTitleMessage = @"Unable to obtain assembly title. Reason: {0}, exception type: {1}, assembly file path: {2}.";

            // check if assembly file exists
            if (!System.IO.File.Exists(path))
            {
                ProgramLog.Error(String.Format(cannotObtainAssemblyTitleMessage, path));

                return null;
            }

            try
            {
                // load the assembly reference
                Assembly assembly = LoadAssembly(path);
                // get attributes of AssemblyTitleAttribute type residing in assembly
                object[] attributes = assembly.GetCustomAttributes(typeof(AssemblyTitleAttribute), true);

                // return the only attribute with assembly title information
                return ((AssemblyTitleAttribute)attributes[0]).Title.ToString();
            }
            catch(Exception ex)
            {
                ProgramLog.Error(string.Format(cannotLoadAssemblyTitleMessage, ex.Message, ex.GetType(), path));
            }

            // otherwise none was found
            return null;
        }

        #endregion

        #region Implementation Details

        /// <summary>
        /// Loading by name rather than path resolves through the normal probing rules, so the
        /// assembly found may not be the file at the given path.
        /// </summary>
        private static Assembly LoadAssembly(string path) { return Assembly.Load((AssemblyName.GetAssemblyName(path))); }
        
        #endregion
    }
}
