using Studio.Data.Model;

namespace Studio.View.Module.Device
{
	/// <summary>
	/// Reporter handed with each folder operation: it tells the modules when the user cancelled.
	/// </summary>
	public class OperationReporter : IOperationReporter
	{
		public bool OperationCanceled { get; set; }

		public void ReportProgress(int percentage)
		{
		}

		public void LogMessage(string message)
		{
		}
	}
}
