using System;
using System.Diagnostics;
using System.Threading;

namespace DataModel.ISaGRAF.Models
{
    /// <summary>
    /// Holds a timer together with the action to run for an inactive process.
    /// </summary>
    public class TimerInactiveObj : IDisposable
    {
        /// <summary>
        /// Takes ownership of the timer: Dispose releases it.
        /// </summary>
        public TimerInactiveObj(Timer timer, Action<Process> inactiveEvent)
        {
            Timer = timer;
            InactiveEvent = inactiveEvent;
        }

        /// <summary>
        /// Timer instance.
        /// </summary>
        public Timer Timer { get; private set; }

        /// <summary>
        /// Action to be executed when timer gets triggered.
        /// </summary>
        public Action<Process> InactiveEvent { get; private set; }

        /// <summary>
        /// Can be called more than once. After the first call the timer is null and the action
        /// reference is cleared as well.
        /// </summary>
        public void Dispose()
        {
            Timer?.Dispose();
            Timer = null;
            InactiveEvent = null;
        }
    }
}
