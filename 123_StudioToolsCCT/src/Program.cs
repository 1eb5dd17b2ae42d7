using System;
using System.Windows.Forms;
using Studio.Tools.CCT.Properties;
using UserCurveTool.Languages;

namespace Studio.Tools.CCT
{
    internal static class Program
    {
        /// <summary>
        /// Starts the curve tool in the language the user chose last; a .crv, .csv or formula .xml file
        /// named on the command line is opened by the graph window.
        /// </summary>
        [STAThread]
        private static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            LanguageResources.Language = Settings.Default.AppLanguagePrefered;
            Application.Run(MainForm.Instance);
        }
    }
}
