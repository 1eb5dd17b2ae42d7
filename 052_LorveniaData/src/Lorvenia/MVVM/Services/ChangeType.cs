/*
 * Mirrors three FileSystemWatcher change kinds with the same numeric values, so a cast between the
 * two enums keeps its meaning.
 */
using System.IO;

namespace Lorvenia.MVVM.Services
{
	public enum ChangeType
	{
		Deleted = WatcherChangeTypes.Deleted,
		Changed = WatcherChangeTypes.Changed,
		Renamed = WatcherChangeTypes.Renamed
	}
}
