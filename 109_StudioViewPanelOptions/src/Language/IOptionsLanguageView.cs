using Melrovex.Globalization;

namespace Studio.View.Panel.Options.Language
{
    /// <summary>
    /// Define View related to PanelOptionLanguagePresenter
    /// which allows to manage language preferences on right panel from MainForm
    /// </summary>
    public interface IOptionsLanguageView : Library.IView
    {
        #region Events

        /// <summary>
        /// Exposed for language changes. The current name is pushed back only through the
        /// write-only CurrentLanguageName.
        /// </summary>
        event LanguageChangedEventHandler LanguageChanged;

        #endregion

        #region properties

        /// <summary>
        /// Get and Set Language Name of CurrentLanguage
        /// </summary>
        string CurrentLanguageName{ set; }
        #endregion

        #region Methods

        void Initialize();

        #endregion

    }
}
