namespace JaldeMex.SoftwareUpdate.ViewModels.MainBody
{
    /// <summary>
    /// The dialog the last download problem called for.
    /// </summary>
    public enum DialogType
    {
        Undefined,
        DiskUnavailable,
        NotPlausibleFreeSpaceHD
    }
}
