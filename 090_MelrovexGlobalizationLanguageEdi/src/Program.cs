namespace Melrovex.Globalization.LanguageEditor
{
    using System;
    using System.Windows.Forms;

    static class Program
    {
        /// <summary>
        /// The arguments name the language files (.resx) to open side by side.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            LanguageEditorForm form = new LanguageEditorForm();
            if (args.Length > 0)
                form.Editor.OpenFiles(args);
            Application.Run(form);
        }
    }
}
