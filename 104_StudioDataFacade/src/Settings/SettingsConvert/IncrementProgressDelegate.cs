/*
 * Callback taking an int step divider, passed to SetIncrementProgressDelegate.
 */
namespace Studio.Data.Facade.Settings.SettingsConvert
{
    #region Delegates
 
    public delegate void IncrementProgressDelegate(int stepDivider);
    
    #endregion
}
