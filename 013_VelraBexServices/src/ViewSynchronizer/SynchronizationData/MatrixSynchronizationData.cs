/*
 * Holds the logic outputs for a matrix synchronization, with the timer of each timer-enabled
 * output added as an extra entry.
 */
using System.Collections.Generic;
using System.Linq;

using VelraBex.DomainModel.Logic;

namespace VelraBex.Services.ViewSynchronizer.SynchronizationData
{
    public class MatrixSynchronizationData : ISynchronizationData
    {
        public List<LogicOutput> LogicOutputs { get; }

        public MatrixSynchronizationData(List<LogicOutput> logicOutputs)
        {
            LogicOutputs = logicOutputs;
            // The timers are appended to the list passed in, so the caller's list grows as well.
            // ToList collects the timers first, so the list is not changed while it is being read.
            // For example, two outputs with one timer-enabled give three entries.
            LogicOutputs.AddRange(logicOutputs.Where(x => x.IsTimerModeEnabled).
                Select(x => x.LogicOutputTimer).ToList());
        }
    }
}
