namespace JaldeMex.SoftwareUpdate.SystrayManagement
{
    public enum NotifyIconVisibility
    {
        Visible,
        Hidden
    }
}
