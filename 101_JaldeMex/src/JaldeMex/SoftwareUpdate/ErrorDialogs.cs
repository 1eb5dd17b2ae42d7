using System.Windows;

namespace JaldeMex.SoftwareUpdate
{
    public static class ErrorDialogs
    {
        public static void ShowError(string message, string detail)
        {
            Global.Log.Error(message + " " + detail);
            new MessageBox { Title = Localizer.Localizer.GetString("DownloadFileHeaderError"), Message = message + "\n" + detail }.ShowDialog();
        }
    }
}
