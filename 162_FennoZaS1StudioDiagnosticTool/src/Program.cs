using System;
using System.IO;
using System.Windows.Forms;

namespace FennoZa.S1.Studio.DiagnosticTool
{
    static class Program
    {
        /// <summary>
        /// The tool works in its own folder, the Studio installation: the inquiry (Questions.xml)
        /// and the registry fixing tool are found there.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new MainForm());
        }
    }
}
