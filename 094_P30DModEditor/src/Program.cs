using System;
using System.Windows.Forms;

namespace P30DModEditor
{
    /// <summary>
    /// start of the data model editor; FORM_Main reads the command line itself
    /// </summary>
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new FORM_Main());
        }
    }
}
