using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using System.Resources;
using System.Threading;
using System.Globalization;
using System.Diagnostics;
using P746RHMI.InitCS;
using MelbeZo.Communication_Settings;
using MelbeZo.Splash_Screen;
using MelbeZo.Globals;

namespace MelbeZo.Main
{
    static class Program
    {
        /* Multi language support
         * List of localized languages: German ,English(us) ,Spanish ,French ,Chinese ,Russian */
        #region Culture initialization
        public static ResourceManager m_ResourceManager = new ResourceManager("MelbeZo.Localization.Language", Assembly.GetExecutingAssembly());
        public static CultureInfo m_EnglishCulture = new CultureInfo("en-US");
        public static CultureInfo m_FrenchCulture = new CultureInfo("fr-FR");
        public static CultureInfo m_SpanishCulture = new CultureInfo("es-ES");
        public static CultureInfo m_GermanCulture = new CultureInfo("de-DE");
        public static CultureInfo m_RussianCulture = new CultureInfo("ru-Ru");
        public static CultureInfo m_ChineseCulture = new CultureInfo("zh-CHS");
        #endregion
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            //Multi-language: set the last used language, if not set it to English
            try
            {
                // If stored language settings cannot be applied, the UI culture falls back to
                // en-US.
                LNG_SEL.UpdateLanguageSettings();
            }
            catch
            {
                Thread.CurrentThread.CurrentUICulture = m_EnglishCulture;
            }
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            /* Change culture for accessing the string file entries */
            MSG.ChangeLanguage();

            //verify the courier dll exists
            try
            {
                // Without the courier settings nothing can talk to the relay, so startup stops
                // here after the error box.
                Communication.InitCourierSettings();
            }
            catch
            {
                MsgBox.Show(MSG.COURIER_DLL_MISSING, MsgType.Error, MsgBoxButtons.Ok);
                return;
            }

            //verify that the user communication settings sets are valid and set them
            Communication.InitCommunicationSettings();

            //load user settings
            try
            {
                // A failure to load user settings is ignored and startup continues.
                UserSettings.LoadUserSettings();
            }
            catch
            {
                /* Nothing */
            }

            //read the database and parse it:
            try
            {
                // The database must parse before the splash screen appears; with no objects there
                // is nothing to show, so the app exits.
                CELL_REF.ReadP746Database();
            }
            catch
            {
                MsgBox.Show(MSG.NO_OBJECTS_FOUND, MsgType.Error, MsgBoxButtons.Ok);
                return;
            }

            //show the splash screen
            SplashScreen spl = new SplashScreen();
            spl.Show();
            // Refresh paints the splash right away, because the message loop is not running yet
            // during initialization.
            spl.Refresh();

            //initialize, report a missing file
            string missingFile = string.Empty;
            // On failure, missingFile names the absent file for the message, and UnInit runs
            // before exit.
            if (InitClass.Init(ref missingFile) == false)
            {
                MessageBox.Show(string.Format("{0}. {1} {2}.",
                   string.Format(m_ResourceManager.GetString("IsMissing"), missingFile),
                   m_ResourceManager.GetString("Closing"),
                   m_ResourceManager.GetString("AF_lblProductName")),
                   m_ResourceManager.GetString("Error"),
                   MessageBoxButtons.OK,MessageBoxIcon.Error);
                InitClass.UnInit();
                return;
            }

            //run the application
            try
            {
                // The splash is handed to the main form, which takes over closing it.
                Application.Run(new Syncfusion.Windows.Forms.Diagram.MelbeZo.MainForm(spl));
            }
            catch (Exception ex)
            {
                // The full exception goes to the trace log, while the user sees only a localized
                // generic message.
                Trace.WriteLine(string.Format("Exception occurred:\n{0}", ex.ToString()));
                MsgBox.Show(m_ResourceManager.GetString("MAIN_UNEXPECTED_ERROR"), MsgType.Error, MsgBoxButtons.Ok);
            }
        }
    }
}
