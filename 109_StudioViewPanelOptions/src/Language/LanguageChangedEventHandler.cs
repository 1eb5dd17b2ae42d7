using System;

namespace Studio.View.Panel.Options.Language
{
    /// <summary>
    /// Handler of the options language view's LanguageChanged event.
    /// </summary>
    public delegate void LanguageChangedEventHandler(object sender, EventArgs e);
}
