using System;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// What the user is to be told about; several kinds can be combined.
    /// </summary>
    [Flags]
    public enum InformOnUpdateKind
    {
        DoNotInform = 0,
        InformOnNewCritical = 1,
        InformOnAvailableCritical = 2,
        InformOnNewNormal = 4,
        TrayIconClicked = 8
    }

    public enum CheckForUpdatesResult
    {
        Succeeded,
        NoConnection,
        NoInternet,
        WrongServerUrl,
        NoSuchCollectionFncError,
        UnexpectedError
    }
}
