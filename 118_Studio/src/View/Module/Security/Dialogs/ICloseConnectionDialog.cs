/*
 * Declares a dialog for closing device connections. It is loaded with device proxies and raises
 * CloseOnlineDevice with one device at a time. Callers feed back progress, status text, results
 * and completion, and ShowDialog returns a WinForms DialogResult.
 */
using System;
using System.Windows.Forms;
using Melrovex.Common;
using Studio.Data.Library.Device;

namespace Studio.View.Module.Security.Dialogs
{
    public interface ICloseConnectionDialog
    {
        #region Events

        event EventHandler<EventArgs<IDeviceProxy>> CloseOnlineDevice;

        #endregion

        #region Methods

        void LoadData(IDeviceProxy[] devices);

        void ShowResults(DataDeviceInfo[] devices);

        void LogOffDeviceUpdateFisnished();

        void ReportProgress(int progress);

        void ChangeStatus(string message, bool isStatusMessage);

        DialogResult ShowDialog();

        #endregion
    }
}
