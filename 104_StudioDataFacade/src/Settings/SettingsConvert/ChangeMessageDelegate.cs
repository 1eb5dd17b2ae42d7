/*
 * One-string message callback, passed to ISettingsDocumentsConverter.SetMessageDelegate.
 */
namespace Studio.Data.Facade.Settings.SettingsConvert
{
    #region Delegates
 
    public delegate void ChangeMessageDelegate(string msg);
    
    #endregion
}
