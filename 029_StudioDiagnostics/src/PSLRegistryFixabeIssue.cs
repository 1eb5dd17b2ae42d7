/*
 * Compares the registry entries of an out-of-process COM server and its proxy/stub DLL with values
 * built from the install path in the application registry, and re-registers them when they do not
 * match. The constructor fills a list of two components, each with a main path value and optional
 * extra expected values. Detect stops at the first component whose CheckComponent returns false,
 * and Fix registers each such component by its expected path and checks it again. All three
 * members report through the shared Status and Message.
 */
using Melrovex.Diagnostics;
using Melrovex.Registry;
using System.Collections.Generic;
using System.IO;

namespace Studio.Diagnostics
{
    public class PSLRegistryFixabeIssue : AbstractFixableIssue
    {
        /// <summary>
        /// Empty only when no install path was found, so Detect and Fix treat Count == 0 as the
        /// not-installed case and return without touching Status.
        /// </summary>
        private List<ComponentInfo> components;

        public PSLRegistryFixabeIssue()
            : base("PSL Editor COM Server", "PSL COM server not registered properly")
        {
            components = new List<ComponentInfo>();

            // Get the application path
            string appPath = AppRegistry.GetValueAsString("Path");

            // With no install path none of the expected registry values can be built, so the issue
            // stays in Error with an empty component list.
            if (string.IsNullOrEmpty(appPath))
            {
                this.Status = IssueStatus.Error;
                this.Message = "Tortenor Studio is not installed.";
                return;
            }

            // Don't know why the ConfigurationTool detects the registry failure, so reinit to Correct
            this.Status = IssueStatus.Correct;

            // PSL Editor
            ComponentInfo pslEditor = new ComponentInfo();
            // An empty value name targets the key's default value. Path.Combine puts the relative
            // part under the install path, so "C:\App" gives "C:\App\Courier\PSL\PSL Editor.exe".
            pslEditor.ComponentPath = new ExpectedStringRegistryValue(@"HKEY_CLASSES_ROOT\CLSID\{13BF7353-851B-4FC7-9C62-382BBBDC4E0F}\LocalServer32",
                string.Empty,
                Path.Combine(appPath, @"Courier\PSL\PSL Editor.exe"));
            components.Add(pslEditor);

            // Proxy Stub
            ComponentInfo proxyStub = new ComponentInfo();
            // Fix passes this ExpectedValue to ComponentRegistration.Register, so it must be the
            // DLL's full path and not a key name.
            proxyStub.ComponentPath = new ExpectedStringRegistryValue(@"HKEY_CLASSES_ROOT\CLSID\{5388104A-A3AD-4CC5-B9AF-79A70CB7FA7B}\InProcServer32",
                string.Empty,
                Path.Combine(appPath, @"Courier\PSL\IPSLEdProxyStub.dll"));
            // The extra values go in a separate list from ComponentPath. Only ComponentPath is
            // handed to registration in Fix.
            proxyStub.ComponentRegistryValues.Add(new ExpectedStringRegistryValue(@"HKEY_CLASSES_ROOT\CLSID\{5388104A-A3AD-4CC5-B9AF-79A70CB7FA7B}\InProcServer32",
                @"ThreadingModel",
                "Both"));
            proxyStub.ComponentRegistryValues.Add(new ExpectedStringRegistryValue(@"HKEY_CLASSES_ROOT\CLSID\{5388104A-A3AD-4CC5-B9AF-79A70CB7FA7B}",
                string.Empty,
                "PSFactoryBuffer"));
            // Each interface adds three expected entries: its name as the default value, a
            // NumMethods subkey and a ProxyStubClsid32 subkey. The ProxyStubClsid32 subkey names
            // the proxy stub's CLSID from the entries above.
            proxyStub.ComponentRegistryValues.Add(new ExpectedStringRegistryValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Interface\{20E25AE3-8AF3-4122-B8D1-CD91ADDDDE01}",
                string.Empty,
                "IPSLEdRemote"));
            proxyStub.ComponentRegistryValues.Add(new ExpectedStringRegistryValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Interface\{20E25AE3-8AF3-4122-B8D1-CD91ADDDDE01}\NumMethods",
                string.Empty,
                "10"));
            proxyStub.ComponentRegistryValues.Add(new ExpectedStringRegistryValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Interface\{20E25AE3-8AF3-4122-B8D1-CD91ADDDDE01}\ProxyStubClsid32",
                string.Empty,
                "{5388104A-A3AD-4CC5-B9AF-79A70CB7FA7B}"));
            proxyStub.ComponentRegistryValues.Add(new ExpectedStringRegistryValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Interface\{87FA7ED9-65ED-4BD7-B112-ACDAAA6B994F}",
                string.Empty,
                "IPSLEdRemote2"));
            proxyStub.ComponentRegistryValues.Add(new ExpectedStringRegistryValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Interface\{87FA7ED9-65ED-4BD7-B112-ACDAAA6B994F}\NumMethods",
                string.Empty,
                "13"));
            proxyStub.ComponentRegistryValues.Add(new ExpectedStringRegistryValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Interface\{87FA7ED9-65ED-4BD7-B112-ACDAAA6B994F}\ProxyStubClsid32",
                string.Empty,
                "{5388104A-A3AD-4CC5-B9AF-79A70CB7FA7B}"));
            // This interface key reuses the same GUID as the proxy stub CLSID, so the same GUID
            // appears under both CLSID and Interface.
            proxyStub.ComponentRegistryValues.Add(new ExpectedStringRegistryValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Interface\{5388104A-A3AD-4CC5-B9AF-79A70CB7FA7B}",
                string.Empty,
                "IPSLEdRemote3"));
            proxyStub.ComponentRegistryValues.Add(new ExpectedStringRegistryValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Interface\{5388104A-A3AD-4CC5-B9AF-79A70CB7FA7B}\NumMethods",
                string.Empty,
                "16"));
            proxyStub.ComponentRegistryValues.Add(new ExpectedStringRegistryValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Interface\{5388104A-A3AD-4CC5-B9AF-79A70CB7FA7B}\ProxyStubClsid32",
                string.Empty,
                "{5388104A-A3AD-4CC5-B9AF-79A70CB7FA7B}"));
            components.Add(proxyStub);
        }

        public override bool Detect()
        {
            // Not installed: the constructor's Error stands and is reported.
            if (components.Count == 0)
            {
                return true;
            }

            try
            {
                // Reset first so a run with no failing component reports Correct even after an
                // earlier RepairNeed or Error.
                this.Status = IssueStatus.Correct;

                // Components are checked in list order, with the editor first. The first failure
                // ends the scan, so later components are not examined in that run.
                foreach (ComponentInfo component in components)
                {
                    // Check if the issue has occurred
                    if (false == component.CheckComponent())
                    {
                        this.Status = IssueStatus.RepairNeed;
                        return true;
                    }
                }
            }
            catch (System.Exception exc)
            {
                // something bad happened with the detection
                this.Status = IssueStatus.Error;
                this.Message = exc.Message;
                // A detection failure returns true so the issue is still shown, but with Error
                // status and the exception message.
                return true;
            }

            // Returning false means no issue was found, and Status stays Correct.
            return false;
        }

        public override bool Fix()
        {
            // Not installed: nothing can be registered, so the constructor's Error stands.
            if (components.Count == 0)
            {
                return false;
            }

            try
            {
                // If no component is repaired and nothing throws, this value is replaced by Fixed
                // at the end of the loop.
                this.Status = IssueStatus.RepairNeed;

                foreach (ComponentInfo component in components)
                {
                    // Check if the issue has occurred
                    if (false == component.CheckComponent())
                    {
                        // The component is registered from its path value alone. The extra
                        // expected values are not passed.
                        ComponentRegistration.Register(component.ComponentPath.ExpectedValue);

                        // A second check right after registration decides success. If the editor
                        // still fails here, the proxy stub is never attempted.
                        if (false == component.CheckComponent())
                        {
                            this.Status = IssueStatus.Error;
                            this.Message = "PSL COM server registration failed";
                            return false;

                        }
                    }
                }

                // Fixed is also set when every component already passed and nothing was
                // registered.
                this.Status = IssueStatus.Fixed;
            }
            catch (System.Exception exc)
            {
                // something bad happened with the fix
                this.Status = IssueStatus.Error;
                this.Message = exc.Message;
                return false;
            }

            // Only reached after Status became Fixed. Every failure path returns false with Status
            // set to Error.
            return true;
        }
    }
}
