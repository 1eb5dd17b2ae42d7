/*
 * Runs the bundled program from a throwaway folder. Main hides its own window, and
 * DeployMonitoring writes the embedded executable, libraries and ini files into a fresh folder
 * under the temp path. Main then starts the unpacked executable, waits for it to exit and traces
 * its exit code. The finally block hands the folder to UndeployMonitoring on success and failure
 * alike. The satellite DLL language comes from the registry, current user first and then local
 * machine, falling back to en-GB.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Monitoring
{
    class Program
    {
        const int SW_HIDE = 0;
        const int SW_SHOW = 5;

        [DllImport("user32.dll", SetLastError = true)]
        private static extern IntPtr SetParent(IntPtr hWndChild, IntPtr hWndNewParent);

        [DllImport("user32.dll", SetLastError = false)]
        private static extern IntPtr GetShellWindow();

        [DllImport("User32.dll")]
        static extern bool ShowWindow(IntPtr hWnd, int nCmdShow);

        static void Main(string[] args)
        {

            // Starts empty so the finally block has a value even when an exception comes before
            // the folder path is built. The delete of that path then throws, and the handler only
            // traces it.
            string d = string.Empty;

            try
            {
                // Reparents this process's main window under the shell's desktop window and hides
                // it. The return values of these calls are not checked.
                IntPtr curStudioINIWnd = Process.GetCurrentProcess().MainWindowHandle;
                IntPtr sHwnd = GetShellWindow();
                SetParent(curStudioINIWnd, sHwnd);
                ShowWindow(curStudioINIWnd, SW_HIDE);

                // A GUID name gives each run its own folder, so the recursive delete in
                // UndeployMonitoring removes only this run's files.
                d = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());

                // DeployMonitoring has already shown its own message. The return still passes
                // through finally, which removes any files written before the failure.
                if (!DeployMonitoring(d))
                {
                    MessageBox.Show(string.Format("Preparing to start {0} failed.", ConstsNames.FILE_NAME_MONITORING_EXE), "Error");
                    return;
                }

                ProcessStartInfo processStartInfo = new ProcessStartInfo();
                // Passes this launcher's command-line arguments on to the child, joined with
                // single spaces.
                processStartInfo.Arguments = string.Join(" ", args);
                processStartInfo.FileName = Path.Combine(d, ConstsNames.FILE_NAME_MONITORING_EXE);
                // Path.GetDirectoryName(d) is the temp folder that contains d, not d itself, so
                // the child starts in the temp directory.
                processStartInfo.WorkingDirectory = Path.GetDirectoryName(d);
                processStartInfo.UseShellExecute = true;

                using (Process startedProcess = Process.Start(processStartInfo))
                {
                    // Blocking here keeps the finally block from deleting the unpacked files while
                    // the child is still running.
                    startedProcess.WaitForExit();
                    Trace.Write(string.Format("Exit code: {0}", startedProcess.ExitCode.ToString()));
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("Exception: '{0}'. Closing {1}", ex.Message, ConstsNames.FILE_NAME_MONITORING_EXE), "Error");
                Trace.WriteLine(string.Format("Main exception: {0}", ex.ToString()));
            }
            finally
            {
                UndeployMonitoring(d);
            }
        }

        private static void UndeployMonitoring(string path)
        {
            try
            {
               // The recursive delete removes the files and the folder. If a file is still locked,
               // it throws, and the folder stays in temp after only a trace.
               Directory.Delete(path, true);
            }
            catch (Exception ex)
            {
                Trace.WriteLine(string.Format("Exception during undeployment: {0}", ex.ToString()));
            }
        }

        private static bool DeployMonitoring(string path)
        {
            try
            {
                Directory.CreateDirectory(path);

                // The empty default makes a missing current-user value fall through to the
                // machine-wide value. For example, if the user has no value and the machine has
                // de-DE, the German DLLs are written. If both are absent, en-GB is used.
                string usrLang = AppRegistry.GetValue("Language", string.Empty, true);
                if (string.IsNullOrEmpty(usrLang))
                {
                    usrLang = AppRegistry.GetValue("Language", "en-GB", false);
                }

                // Executables and DLLs come from byte resources via WriteAllBytes. The ini files
                // come from string resources via WriteAllText, which writes UTF-8 without a byte
                // order mark.
                DeployResourceDlls(path, usrLang);

                File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ACOMMON_DLL), Properties.Resources.ACommon);
                File.WriteAllText(Path.Combine(path, ConstsNames.FILE_NAME_ACOMMON_INI), Properties.Resources.ACommon1);
                File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ASETTINGS_DLL), Properties.Resources.ASettings);
                File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ASETTINGS_DLG_DLL), Properties.Resources.ASettingsDlg);
                File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ASYSTEM_DLL), Properties.Resources.ASystem);
                File.WriteAllText(Path.Combine(path, ConstsNames.FILE_NAME_ASYSTEM_INI), Properties.Resources.ASystem1);
                File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_AUTILITIES_DLL), Properties.Resources.AUtilities);
                File.WriteAllText(Path.Combine(path, ConstsNames.FILE_NAME_AUTILITIES_INI), Properties.Resources.AUtilities1);
                File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_MONITORING_EXE), Properties.Resources.Monitoring);
                File.WriteAllText(Path.Combine(path, ConstsNames.FILE_NAME_SR_MODBUS_INI), Properties.Resources.S_R_Modbus);
                File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_SRMODBUS_DLL), Properties.Resources.SRModBus);
                File.WriteAllText(Path.Combine(path, ConstsNames.FILE_NAME_SRMODBUS_INI), Properties.Resources.SRModbus1);
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("{0} could not be deployed and started.", ConstsNames.FILE_NAME_MONITORING_EXE), "Error");
                Trace.WriteLine(string.Format("Exception during deployment: {0}", ex.ToString()));
                // Any write failure ends deployment here. Files already written stay until Main's
                // finally deletes the folder.
                return false;
            }

            return true;
        }

        private static void DeployResourceDlls(string path, string language)
        {
            // The match is exact and case-sensitive, so a value such as en-US or de-AT goes to the
            // default branch and gets the English DLLs. Write errors are not caught here; they
            // reach the catch in DeployMonitoring.
            switch (language)
            {
                case "en-GB":
                    {
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ACOMMON_ENGLISH_DLL), Properties.Resources.ACommon_English);
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ASETTINGS_DLG_ENGLISH_DLL), Properties.Resources.ASettingsDlg_English);
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_SRMODBUS_ENGLISH_DLL), Properties.Resources.S_R_Modbus_English);
                        break;
                    }
                case "de-DE":
                    {
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ACOMMON_GERMAN_DLL), Properties.Resources.ACommon_German);
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ASETTINGS_DLG_GERMAN_DLL), Properties.Resources.ASettingsDlg_German);
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_SRMODBUS_GERMAN_DLL), Properties.Resources.S_R_Modbus_German);
                        break;
                    }
                case "ru-RU":
                    {
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ACOMMON_RUSSIAN_DLL), Properties.Resources.ACommon_Russian);
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ASETTINGS_DLG_RUSSIAN_DLL), Properties.Resources.ASettingsDlg_Russian);
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_SRMODBUS_RUSSIAN_DLL), Properties.Resources.S_R_Modbus_Russian);
                        break;
                    }
                case "es-ES":
                    {
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ACOMMON_SPANISH_DLL), Properties.Resources.ACommon_Spanish);
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ASETTINGS_DLG_SPANISH_DLL), Properties.Resources.ASettingsDlg_Spanish);
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_SRMODBUS_SPANISH_DLL), Properties.Resources.S_R_Modbus_Spanish);
                        break;
                    }
                default:
                    {
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ACOMMON_ENGLISH_DLL), Properties.Resources.ACommon_English);
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_ASETTINGS_DLG_ENGLISH_DLL), Properties.Resources.ASettingsDlg_English);
                        File.WriteAllBytes(Path.Combine(path, ConstsNames.FILE_NAME_SRMODBUS_ENGLISH_DLL), Properties.Resources.S_R_Modbus_English);
                        break;
                    }
            }
        }
    }
}
