using Lorvenia.MVVM;
using System;
using System.Windows;

namespace Lorvenia.UI
{
    /// <summary>
    /// Logique d'interaction pour App.xaml
    /// </summary>
    public partial class App : Application
    {
        /// <summary>
        /// Runs once at startup, before the main window is created.
        /// </summary>
        protected override void OnStartup(StartupEventArgs e)
        {
            string CultureSelector = string.Empty;
            if (!(string.IsNullOrWhiteSpace(Lorvenia.UI.Properties.Settings.Default.CurrentLanguage)))
            {
                CultureSelector = Lorvenia.UI.Properties.Settings.Default.CurrentLanguage;
            }
            // Checked after the saved setting, so a startup argument wins over it.
            if (!(string.IsNullOrWhiteSpace(Lorvenia.MVVM.Utils.StartupParameter.CultureInfo)))
            {
                CultureSelector = Lorvenia.MVVM.Utils.StartupParameter.CultureInfo;
            }
            if (!(string.IsNullOrEmpty(CultureSelector)))
            {
                System.Threading.Thread.CurrentThread.CurrentCulture
                    = new System.Globalization.CultureInfo(CultureSelector);
            }
            if (!(string.IsNullOrEmpty(CultureSelector)))
            {
                System.Threading.Thread.CurrentThread.CurrentUICulture
                    = new System.Globalization.CultureInfo(CultureSelector);
            }
            // WPF formats bindings as en-US unless Language is set, so this makes them follow
            // CurrentCulture. Overriding metadata twice for one type throws.
            try { FrameworkElement.LanguageProperty.OverrideMetadata(typeof(FrameworkElement), new FrameworkPropertyMetadata(System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag))); }
            catch { }
            base.OnStartup(e);
        }
    }
}
