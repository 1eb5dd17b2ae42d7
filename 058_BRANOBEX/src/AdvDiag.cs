/*
 * Turns diagnostic tracing on or off from a registry flag. Init runs in each BRANOBEXImpl
 * constructor and sets a static flag that every Log call reads; while the flag is false, Log
 * writes nothing.
 */
using System;
using System.Diagnostics;
using System.Linq;
using Microsoft.Win32;

namespace BRANOBEX
{
    internal static class AdvDiag
    {
        private const string _ADV_DIAG_REGISTRY_KEY = @"Software\Zallanex Electric\FennoZa S1 Studio\Settings";
        private const string _ADV_DIAG_REGISTRY_VALUE_NAME = @"AdvDiag";

        private static bool mAdvDiagEnabled;

        public static void Init()
        {
            try
            {
                RegistryKey key = Registry.CurrentUser.OpenSubKey(_ADV_DIAG_REGISTRY_KEY);
                if (null != key)
                {
                    string[] valueNames = key.GetValueNames();
                    // Only the presence of the value name matters, and it is matched
                    // case-insensitively. Its data is never read, so even an empty value turns
                    // tracing on.
                    if (valueNames != null && valueNames.Contains(_ADV_DIAG_REGISTRY_VALUE_NAME, StringComparer.InvariantCultureIgnoreCase))
                    {
                        mAdvDiagEnabled = true;
                    }
                }
            }
            catch (Exception ex)
            {
                mAdvDiagEnabled = false;
                Trace.WriteLine($"AdvDiag: [BRANOBEX] AdvDiag Init() exception: {ex.Message}.");
            }
        }

        public static void Log(string message)
        {
            if (mAdvDiagEnabled)
            {
                Trace.WriteLine($"AdvDiag: [BRANOBEX] {message}.");
            }
        }
    }
}
