using System;

namespace Studio.Data.Model
{
	/// <summary>
	/// Progress delegate for calls to external platform
	/// </summary>
  /// Method parameters are:
  ///   Number of objects which will be read or written.
  ///   Actual number read or written.
  ///   Counter to stop the read or write operation.
  ///   the action which is beeing performed currently.
  public delegate int ExtPlatformReportProgressDelegate(int maxCount, int actualCount, int stop, int actualAction, string file); 
}
