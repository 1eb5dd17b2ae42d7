/*
 * How a worker run ended; install and uninstall strategies return it.
 */
namespace TORVATRA.Driver.Common
{
	public enum WorkerEndState
	{
		None,
		Succeeded,
		Cancelled
	}
}
