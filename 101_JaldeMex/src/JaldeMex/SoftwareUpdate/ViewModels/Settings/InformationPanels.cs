using JaldeMex.SoftwareUpdate;
using JaldeMex.SoftwareUpdate.ViewModels.Abstracts;

namespace JaldeMex.SoftwareUpdate.ViewModels.Settings
{
    /// <summary>
    /// Settings panel without settings: the update history.
    /// </summary>
    public sealed class UpdateHistorySettingsView : IViewModelBase
    {
        public UpdateHistorySettingsView() : base(LocalizedText.General_UpdateHistory())
        {
        }
    }

    /// <summary>
    /// Settings panel without settings: the log.
    /// </summary>
    public sealed class LogSettingsView : IViewModelBase
    {
        public LogSettingsView() : base(LocalizedText.General_Log())
        {
        }
    }

    /// <summary>
    /// Settings panel without settings: about the agent.
    /// </summary>
    public sealed class AboutSettingsView : IViewModelBase
    {
        public AboutSettingsView() : base(LocalizedText.General_About())
        {
        }
    }
}
