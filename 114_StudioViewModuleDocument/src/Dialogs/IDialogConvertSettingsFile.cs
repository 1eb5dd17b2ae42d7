using Studio.View.Library;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// The view of the convert-settings-file dialog, driven by DialogConvertSettingsFilePresenterBase.
    /// </summary>
    public interface IDialogConvertSettingsFile : IView
    {
    }
}
