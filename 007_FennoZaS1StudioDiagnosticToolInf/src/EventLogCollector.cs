/*
 * Reads every entry of one named event log on the local machine and queues one item per entry.
 * Each item is titled by severity and holds the time plus the message flattened to one line. If
 * the log cannot be read, a single "Log not available" item is queued instead.
 */
#region Using Directives

using System;
using System.Diagnostics;

#endregion

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
	/// <summary>
	/// Collects the entries of the application's event log.
	/// </summary>
	public class EventLogCollector : AbstractCollector
	{
		#region Ctor

		public EventLogCollector() : base("Event Log")
		{
		}
		#endregion // Ctor

		#region Methods

        protected override void OnCollect()
		{
			EventLog eventLog = new EventLog();
			try
			{
				eventLog.Log = "Zallanex Electric Tortenor Studio";// Must keep the same with the event log name defined in Studio
				eventLog.MachineName = ".";
				foreach (EventLogEntry entry in eventLog.Entries)
				{
					string logKey;
					// Only Error and Warning keep their own titles; audit entries also fall under
					// Information.
					switch (entry.EntryType)
					{
						case EventLogEntryType.Error:
							logKey = "Error";
							break;
				
						case EventLogEntryType.Warning:
							logKey = "Warning";
							break;
				
						default:
							logKey = "Information";
							break;
					}
                    Report(logKey, entry.TimeGenerated.ToString() + " " + FormatMessage(entry.Message));
				}
			}
			catch (InvalidOperationException)
			{
                Report("Log not available", "");
			}
		}

        /// <summary>
        /// Example: "a\r\nb" first becomes "a\r, b", then "a, b" once the \r is dropped.
        /// </summary>
        private string FormatMessage(string message)
        {
            message = message.Replace("\n", ", ");
            message = message.Replace("\r", "");
            return message;
        }
		#endregion // Methods
	}
}
