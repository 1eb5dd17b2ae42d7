/*
 * Where a log message goes: to both targets, only to the UI, or only to the default target.
 */
namespace Lorvenia.Data.Logging
{
	public enum LoggingTarget
	{
		Both,
		OnlyUI,
		OnlyDefaultTarget
	}
}
