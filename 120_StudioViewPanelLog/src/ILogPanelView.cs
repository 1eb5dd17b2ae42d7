/*
 * Defines what the presenter needs from the log panel: a batch pass of
 * PrepareToCollectInformation, CollectInformation per entry and ApplyCollectedInformation, plus
 * InsertEvent for single live entries.
 */
using System.Diagnostics;

using Studio.View.Library;

namespace Studio.View.Panel.Log
{
    internal interface ILogPanelView : IView
    {
        void Install();
        void Uninstall();
        void PrepareToCollectInformation();
        void ApplyCollectedInformation();
        void CollectInformation(EventLogEntry entry);
        void InsertEvent(EventLogEntry entry);
        void InsertEvent(string message, EventLogEntryType type);
    }
}
