/*
 * Binds the functions of the Studio.CourierPSLBridge library that the PSL catalogue classes use to
 * list relay types, models and languages, and tells that library which directories to read from.
 * SetDataModelsPath reads an install directory from the registry and builds the data-model and RDF
 * subdirectories under it. It checks all three directories with ADll.CheckDirectory, then hands
 * the two subdirectory paths to CFWSetGlobalOffline as native wide strings. Each native string it
 * allocates is freed after the call that uses it. All imports use the Cdecl convention, and any
 * function returning char* leaves it to the caller to turn the pointer into a string.
 */
namespace Studio.Data.Driver.Courier
{
    using global::Studio.Data.Driver.File;
    using global::Studio.Logger;
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    internal struct ACourierPSLDll
    {
        public static int m_iMaxDataLen = 81;

        /// <summary>
        /// Every import below binds by name into the bridge library, so a missing library raises
        /// DllNotFoundException on the first call; SetDataModelsPath catches that case.
        /// </summary>
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern unsafe char* CFWGetLastError();
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern unsafe char* CFWGetErrorText(int iError);
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern unsafe int CFWSetGlobalOffline(char* pName, char* pValue);
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern int CFWGetDeviceTypesCount(CFWFileType eFileType);
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern int CFWGetDeviceTypeNameLength(int iId, CFWFileType eFileType);
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern unsafe int CFWGetDeviceTypeName(char* dst, int iId, CFWFileType eFileType);
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern unsafe int CFWGetDeviceModelsCount(char* wRelayType, CFWFileType eFileType);
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern int CFWGetDeviceModelNameLength(int iId, CFWFileType eFileType);
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern unsafe int CFWGetDeviceModelName(char* dst, int iId, CFWFileType eFileType);
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern unsafe int CFWGetDeviceLanguagesCount(char* wRelayType, int nModelIndex, CFWFileType eFileType);
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern unsafe char* CFWGetDeviceLanguageName(int nModelIndex, int nLanguageIndex, CFWFileType eFileType);
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern unsafe char* CFWGetDeviceDataModelDescription(int nModelIndex, int nLanguageIndex, CFWFileType eFileType);
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern unsafe char* CFWGetDeviceDataModelFullPath(int nModelIndex, int nLanguageIndex, CFWFileType eFileType);
        [DllImport("Studio.CourierPSLBridge.dll", CallingConvention=CallingConvention.Cdecl)]
        public static extern unsafe char* CFWGetDeviceDataModelFullPathByModelName(char* wModelName, char* wModelIssue, char* wLanguage, char* wDataModel, CFWFileType eFileType);
        /// <summary>
        /// Returns 0 after both paths are set and -1 when no install directory was read from the
        /// registry. It returns -2 when passing the data-models path to the bridge throws,
        /// including when the bridge library cannot be loaded; in that case the RDF path is not
        /// set.
        /// </summary>
        public static unsafe int SetDataModelsPath()
        {
            string directoryValue;
            char* numPtr;
            string regPath = ACourierDll.CourierDataModelsRegistryKey;
            directoryValue = ADll.GetValueFromRegistry(regPath, ACourierDll.StudioInstallDirRegistryName, string.Empty);
            if (directoryValue != null)
            {
                string dataModDir = System.IO.Path.Combine(directoryValue, ACourierDll.CourierPslDataModelsDir);
                string rdfDir = System.IO.Path.Combine(directoryValue, ACourierDll.CourierPslRdfDir);
                // The root is checked as well as both subdirectories, although only the two
                // subdirectories are passed to the bridge.
                ADll.CheckDirectory(directoryValue);
                ADll.CheckDirectory(dataModDir);
                ADll.CheckDirectory(rdfDir);
                // This buffer is released in the finally below, so it is freed on the success path
                // and on both exception paths.
                numPtr = Module1._Wcs(dataModDir);
                try
                {
                    CFWSetGlobalOffline(ACourierDll.CfwPslDataModelsPathKey, numPtr);
                }
                catch (DllNotFoundException exception1)
                {
                    // The missing-library case is caught first and logs only the message, while
                    // the general handler below writes the full exception text to the debug
                    // output.
                    Exception exception2 = exception1;
                    System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Courier::ACourierPSLDll::SetDataModelsPath(): " + exception2.Message);
                    EventLogger.Instance.WriteError(exception2.Message);
                    return -2;
                }
                catch (Exception exception3)
                {
                    Exception exception4 = exception3;
                    System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Courier::ACourierPSLDll::SetDataModelsPath(): " + exception4.ToString());
                    EventLogger.Instance.WriteError(exception4.Message);
                    return -2;
                }
                finally
                {
                    if (numPtr != null)
                    {
                        Module1._FreeWcs((void*) numPtr);
                    }
                }
                // Reached only if setting the data-models path succeeded; this second buffer is
                // freed right after the bridge call returns.
                char* buffer = Module1._Wcs(rdfDir);
                CFWSetGlobalOffline(ACourierDll.CfwPslRdfPathKey, buffer);
                Module1._FreeWcs((void*) buffer);
                return 0;
            }
            return -1;
        }
    }
}
