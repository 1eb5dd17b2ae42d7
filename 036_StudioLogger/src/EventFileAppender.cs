/*
 * log4net calls Append with the SecurityEvent queued by AsyncLogger as the message object. Append
 * packs the event into a StudioEvent and appends it to a per-device, per-day file under the
 * event's PathToLogfile.
 */
using System;
using System.IO;
using log4net;
using log4net.Core;
using log4net.Appender;
using log4net.Layout;

namespace Studio.Logger
{
	/// <summary>
	/// Log4Net file <em>Security Events</em> appender
	/// </summary>
	public class EventFileAppender : AppenderSkeleton
	{
   		/// <summary>
		/// This method is called by the <see cref="AppenderSkeleton.DoAppend(LoggingEvent)"/> method.
		/// </summary>
		/// <param name="loggingEvent">Secutiry event</param>
		protected override void Append(LoggingEvent loggingEvent)
        {
            // The cast throws if a message of another type reaches this appender.
            SecurityEvent secEvent = (SecurityEvent)loggingEvent.MessageObject;

            // Each char is narrowed to its low 8 bits. The timestamp must be exactly 7 chars, or
            // the StudioEvent constructor throws.
            byte[] timestampBytes = new byte[secEvent.Timestamp.Length];
            int i = 0;
            foreach (char c in secEvent.Timestamp)
            {
                timestampBytes[i++] = (byte)c;
            }

            byte[] valueBytes = new byte[secEvent.Value.Length];
            i = 0;
            foreach (char c in secEvent.Value)
            {
                valueBytes[i++] = (byte)c;
            }

            StudioEvent studioEvent = new StudioEvent(
                timestampBytes,
                secEvent.ModelNumber,
                secEvent.Text,
                (byte)secEvent.Row,
                (byte)secEvent.Column,
                (byte)secEvent.ValueType,
                valueBytes);

            DateTime timestamp = studioEvent.Time;

            // The path is built as
            // PathToLogfile\S1-Studio\{ModelType}-{SerialNumber}\{ModelType}-{SerialNumber}-{year}-{MM}-{dd}-S1S.evt.
            // Month 3 and day 5 become 03 and 05, and ModelType and SerialNumber are trimmed.
            string path = Path.Combine(secEvent.PathToLogfile, "S1-Studio");
            string subdir = string.Format("{0}-{1}", secEvent.ModelType.Trim(), secEvent.SerialNumber.Trim());
            path = Path.Combine(path, subdir);

            string filename = String.Format(
                "{0}-{1}-{2}-{3}-{4}-S1S.evt",
                secEvent.ModelType.Trim(),
                secEvent.SerialNumber.Trim(),
                timestamp.Year,
                timestamp.Month.ToString().PadLeft(2, '0'),
                timestamp.Day.ToString().PadLeft(2, '0'));

            path = Path.Combine(path, filename);
            StudioEventFile.AppendEvent(path, studioEvent);
        }
    }
}
