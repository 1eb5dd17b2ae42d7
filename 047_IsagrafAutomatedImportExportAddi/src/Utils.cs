/*
 * Resolves Visual Studio services from the automation object, either through the managed
 * ServiceProvider wrapper or by a raw COM QueryService call. It also decodes Base64 text into a
 * UTF-8 string.
 */
using System;
using EnvDTE80;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.OLE.Interop;
using System.Runtime.InteropServices;
using System.Text;

namespace IsagrafAutomatedImportExportAddin
{
    internal static class Utils
    {
        internal static T GetServiceGeneric<T>(DTE2 application) where T : class{
            var sp = new ServiceProvider((Microsoft.VisualStudio.OLE.Interop.IServiceProvider)application);
            return sp.GetService(typeof(T)) as T;
        }

        /// <summary>
        /// Looks the service up by the GUID of the given type.
        /// </summary>
        internal static object GetService(DTE2 serviceProvider, Type serviceType)
        {
            return GetService(serviceProvider, serviceType.GUID);
        }

        private static object GetService(DTE2 serviceProvider, Guid guid)
        {
            object service = null;
            IntPtr pService;
            // The GUID is passed as the service id and IUnknown is requested as the interface id.
            Guid tempGuid = guid;
            Guid guidIUnknown = new Guid("00000000-0000-0000-C000-000000000046");
            int hr = ((Microsoft.VisualStudio.OLE.Interop.IServiceProvider)serviceProvider).QueryService(ref tempGuid, ref guidIUnknown, out pService);

            // A failing HRESULT becomes a thrown exception, and a success that returns a null
            // pointer yields null.
            if (hr != 0)
            {
                Marshal.ThrowExceptionForHR(hr);        
            }
            else if (!pService.Equals(IntPtr.Zero))
            {
                service = Marshal.GetObjectForIUnknown(pService);
                // The runtime wrapper holds its own reference, so the one returned by QueryService
                // is released here.
                Marshal.Release(pService);
            }
            return service;
        }

        /// <summary>
        /// Input that is not valid Base64 throws a FormatException.
        /// </summary>
        public static string Base64Decode(string base64Data)
        {
            var base64EncodedBytes = System.Convert.FromBase64String(base64Data);
            return System.Text.Encoding.UTF8.GetString(base64EncodedBytes);
        }
    }
}
