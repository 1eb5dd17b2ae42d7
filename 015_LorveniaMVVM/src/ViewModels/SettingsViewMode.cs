/*
 * Enumerates four view modes named for settings, variables, both, or advanced.
 */
namespace Lorvenia.MVVM.ViewModels
{
    public enum SettingsViewMode
    {
        SettingsOnly,
        Variables,
        SettingsAndVariables,
        Advanced
    }
}
