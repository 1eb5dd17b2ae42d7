/*
 * Provides one process-wide lock through static methods and logs a counter of entries to debug
 * output. Calls must be paired on the same thread: Monitor.Exit throws
 * SynchronizationLockException if the calling thread does not hold the lock, and an enter with no
 * matching exit leaves other threads blocked.
 */
using System;
using System.Diagnostics;
using System.Threading;

namespace Studio.Data.Driver.File.Modbus
{
	public class AModbusMonitor
    {
        private static object m_oMonitoredObject = new Object();
        private static int m_iCounter = 0;

        public static void EnterMonitorSection()
        {
            // AutoFlush writes each debug line at once, so the trace shows where a thread is
            // waiting for the lock.
            Debug.AutoFlush = true;
            Debug.WriteLine("*** Before entering Monitor section. ***");
            Monitor.Enter(m_oMonitoredObject);
            m_iCounter++;
            Debug.WriteLine("*** Monitor section entered [" + m_iCounter.ToString() + "] ***");
        }

        public static void ExitMonitorSection()
        {
            Monitor.Exit(m_oMonitoredObject);
            Debug.WriteLine("*** Monitor section lived [" + m_iCounter.ToString() + "] ***");
            m_iCounter--;
        }
    }
}
