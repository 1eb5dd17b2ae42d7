using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Windows.Input;
using App.Resources;
using JaldeMex.SoftwareUpdate.ViewModels.Abstracts;

namespace JaldeMex.SoftwareUpdate.ViewModels.TabSettings
{
    /// <summary>
    /// ViewModel for displaying Language Settings.
    /// </summary>
    public sealed class LanguageSettingsViewModel : IViewModelBase
    {
        /// <summary>
        /// The restart button stays disabled until a different culture is picked in the combobox.
        /// </summary>
        private bool _restartButtonEnabled;
        private static readonly LanguageSetting Lrs = new LanguageSetting();
        /// <summary>
        /// Starts from the stored language, so the combobox shows the current choice before the
        /// user changes anything.
        /// </summary>
        private CultureInfo _selectedCulture = Lrs.Language;

        public LanguageSettingsViewModel() : base(LocalizedText.General_Language(), new Collection<ISettingValue> { Lrs })
        {
            InitRegistrySetting();
        }
        public CultureInfo SelectedCulture
        {
            get
            {
                return _selectedCulture;
            }
            set
            {
                // Only the pending choice changes here; the stored language is written in Restart,
                // so nothing takes effect until the restart.
                _selectedCulture = value;
                RestartButtonEnabled = true;
                OnPropertyChanged(StringDecoder.GetEntry767());
                OnPropertyChanged(StringDecoder.GetEntry768());
            }
        }

        public CultureInfo CultureFromRegistry
        {
            get
            {
                return Lrs.Language;
            }
            set
            {
                Lrs.Language = value;
                OnPropertyChanged(StringDecoder.GetEntry769());
            }
        }

        public bool RestartButtonEnabled
        {
            get
            {
                return _restartButtonEnabled;
            }
            set
            {
                _restartButtonEnabled = value;
                OnPropertyChanged(StringDecoder.GetEntry768());
            }
        }

        public CultureInfo SelectedCultureForUnitTestOnly
        {
            get
            {
                return Lrs.Language;
            }
            set
            {
                Lrs.Language = value;
            }
        }

        /// <summary>
        /// RestartCommand.
        /// </summary>
        public ICommand RestartSesuCommand => new RelayCommand(Restart);

        // Restart button can only be clicked if another cultureInfo was
        // selected in the combobox.
        private void Restart()
        {
            // The chosen culture must be persisted before restarting, or the new process would
            // start with the old language.
            Lrs.Language = _selectedCulture;
            RestartSesu.RestartSesuWithArguments(string.Empty);
        }

        public Collection<CultureInfo> AllSupportedCultures => Lrs.SupportedCultures;

        /// <summary>
        /// Runs only when no language value is stored yet and no legacy value was found; otherwise
        /// the stored or legacy language is kept.
        /// </summary>
        private void InitRegistrySetting()
        {
            if (!RegistryUtilities.ValueExistInRegistry(SettingNames.Language) && !SetCultureByLegacySesuLanguage())
            {
                Global.Log.Info(StringDecoder.GetEntry770());

                //NOTE: The legacy language should never be saved on a machine without an installed language pack.
                //If Windows language pack is missing the InstalledUICulture will default to EN.
                Global.Log.Info(StringDecoder.GetEntry771() + CultureInfo.InstalledUICulture.EnglishName);
                Global.Log.Info(StringDecoder.GetEntry772() + CultureInfo.InstalledUICulture.LCID);
                Global.Log.Info(StringDecoder.GetEntry773() + CultureInfo.InstalledUICulture.Parent);
                Global.Log.Info(StringDecoder.GetEntry774() + CultureInfo.InstalledUICulture.Parent.LCID);
                // Compares against the parent (neutral) culture, so a regional UI culture still
                // matches a supported neutral language; if nothing matches, the default language
                // is left unchanged.
                if (AllSupportedCultures.Contains(CultureInfo.InstalledUICulture.Parent))
                {
                    Global.Log.Info(StringDecoder.GetEntry775());

                    //en-United States defaults to English but has a different LCID (1033 vs default is 1) why?!
                    //Maybe because the English entry in the language dictionaries was made with the neutral
                    //culture by default. Manually make SU default to a neutral culture (English).
                    Lrs.Language = AllSupportedCultures.First(x=> x.LCID == CultureInfo.InstalledUICulture.Parent.LCID);
                }
                else
                {
                    Global.Log.Info(StringDecoder.GetEntry776());
                }
            }
        }

        //Check if the language is set by a previous Sesu version.
        //Find the culture that is set by Sesu version 2.6.1 or older.
        private bool SetCultureByLegacySesuLanguage()
        {
            string languageSesuOldVersion;
            CultureInfo languageOldSesu;
            var isOldFound = false;
            languageSesuOldVersion = RegistryUtilities.HKLM_TryGetString(StringDecoder.GetEntry777(), StringDecoder.GetEntry778());
            string lang;
            lang = StringDecoder.GetEntry779() + languageSesuOldVersion;
            Global.Log.Info(lang);
            if (!string.IsNullOrEmpty(languageSesuOldVersion))
            {
                try
                {
                    // First throws when no supported LCID occurs in the legacy string; the catch
                    // below logs this and the method returns false. Because the match is a
                    // substring test, a short LCID can match inside a longer number.
                    languageOldSesu = AllSupportedCultures.First(dd => languageSesuOldVersion.Contains(dd.LCID.ToString()));
                    if (languageOldSesu != null)
                    {
                        Lrs.Language = languageOldSesu;
                        Global.Log.Info(StringDecoder.GetEntry780() + languageOldSesu + StringDecoder.GetEntry781() + languageOldSesu.LCID);
                        isOldFound = true;
                    }
                }
                catch (Exception e)
                {
                    Global.Log.Error(StringDecoder.GetEntry782() + e);
                }
            }

            return isOldFound;
        }

        /// <summary>
        /// Raises the SelectedCulture change notification as well, so the combobox picks up the
        /// overwritten setting.
        /// </summary>
        public override void CopySettingOverwritingOriginal()
        {
            base.CopySettingOverwritingOriginal();
            OnPropertyChanged(StringDecoder.GetEntry767());
        }
    }
}
