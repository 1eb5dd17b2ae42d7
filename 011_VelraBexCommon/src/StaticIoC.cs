/*
 * Holds one process-wide, settable reference to the main window menu items status object.
 */
using VelraBex.Infrastructure.Domain;

namespace VelraBex.Common
{
    public static class StaticIoC
    {
        public static IMainWindowMenuItemsViewModelStatus MainWindowMenuItemsViewModelStatus { get; set; }
    }
}
