using System.Windows;

namespace JaldeMex.SoftwareUpdate
{
    public static partial class LaunchManager
    {
        private sealed partial class WindowFlags
        {
            /// <summary>
            /// Shows the main window, or leaves it hidden (run on the UI thread).
            /// </summary>
            public void ApplyMainWindowVisibility()
            {
                GetMainWindow().ShowWindow(ShowMainWindow);
            }
        }

        private sealed partial class BackgroundSesuService
        {
            public bool EvaluateCommandLine(string[] args)
            {
                HandleCommandLine(args);
                return true;
            }

            public bool Ping(int processId)
            {
                Global.Log.Info("Ping from process " + processId.ToString());
                return true;
            }
        }
    }
}
