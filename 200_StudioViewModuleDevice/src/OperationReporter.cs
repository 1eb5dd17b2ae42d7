using System.Collections.Generic;
using Studio.Data.Model;

namespace Studio.View.Module.Device
{
	/// <summary>
	/// Reporter handed with each folder operation: it keeps the messages the modules log and the
	/// last progress they report, and tells them when the user cancelled.
	/// </summary>
	public class OperationReporter : IOperationReporter
	{
		private readonly List<string> mMessages = new List<string>();

		public List<string> Messages
		{
			get { return mMessages; }
		}

		public int Progress { get; private set; }

		public bool OperationCanceled { get; set; }

		public void ReportProgress(int percentage)
		{
			Progress = percentage;
		}

		public void LogMessage(string message)
		{
			mMessages.Add(message);
		}
	}
}
