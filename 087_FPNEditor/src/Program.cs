using System;
using System.Windows.Forms;

namespace FPN_Editor
{
    internal static class Program
    {
        /// <summary>
        /// Starts the fPN editor; a .fpn file named on the command line is opened.
        /// </summary>
        [STAThread]
        private static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            IEC61850_IED_Configurator.SettingsPropertyProxy.Settings = Settings.Default;
            frmMain main = new frmMain();
            if (args.Length > 0)
                main.Shown += (s, e) => main.OpenProject(args[0]);
            Application.Run(main);
        }
    }
}
