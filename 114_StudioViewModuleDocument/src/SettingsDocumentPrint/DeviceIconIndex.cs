namespace Studio.View.Module.Document.SettingsDocumentPrint
{
    /// <summary>
    /// Indexes of the group icons in the settings tree's image list: the closed folder for a
    /// collapsed group, the open folder for an expanded one.
    /// </summary>
    public enum DeviceIconIndex
    {
        LevelDown = 3,
        LevelUp = 4
    }
}
