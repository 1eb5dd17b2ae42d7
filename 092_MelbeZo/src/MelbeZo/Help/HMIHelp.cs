using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

namespace MelbeZo.Help
{
    /// <summary>Opens the user guide that ships beside the program.</summary>
    public static class HMIHelp
    {
        public const string HELP_FILE = "P746 Remote HMI User Guide.pdf";

        public static void StartHelp()
        {
            string strHelpFile = Path.Combine(Application.StartupPath, HELP_FILE);
            if (File.Exists(strHelpFile))
            {
                Process.Start(strHelpFile);
            }
        }
    }
}
