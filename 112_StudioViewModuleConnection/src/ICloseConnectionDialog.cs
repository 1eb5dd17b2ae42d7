/*
 * Defines a modal dialog contract: devices are loaded in, the dialog raises an event carrying a
 * device to close, and the handler reports back progress, status text and final results.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Melrovex.Common;
using Studio.Data.Library.Device;
using Studio.View.Module.Security;

namespace Studio.View.Module.Connection
{
    public interface ICloseConnectionDialog
    {
        event EventHandler<EventArgs<IDeviceProxy>> CloseOnlineDevice;

        void LoadData(List<IDeviceProxy> devices);
        void ShowResults(List<DataDeviceInfo> devices);
        void LogOffDeviceUpdateFisnished();
        void ReportProgress(int progress);
        void ChangeStatus(string message, bool isStatusMessage);

        DialogResult ShowDialog();
    }
}
