/*
 * Extends the progress dialog view with one call that displays device details as string key-value
 * pairs.
 */
using System.Collections.Generic;
using Studio.View.Controls.Dialog;
using Studio.View.Library;

namespace Studio.View.Module.Connection.TestConnection
{
    internal interface ITestConnectionDialogView : IProgessDialogView, IView
    {
        void ShowDeviceInformation(Dictionary<string, string> deviceInformation);
    }
}
