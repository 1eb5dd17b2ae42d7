/*
 * Callback with no arguments, passed to ISettingsDocumentsConverter.SetCancellationDelegate.
 */
namespace Studio.Data.Facade.Settings.SettingsConvert
{
    #region Delegates
 
    public delegate void CancellationDelegate();
    
    #endregion
}
