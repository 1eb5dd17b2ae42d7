using System;
using System.IO;
using System.Reflection;

internal class Commons
{
	/// <summary>
	/// Returns dllName unchanged if it starts with "\\" or a drive letter and ":\"; otherwise it is
	/// prefixed with the entry assembly's directory.
	/// </summary>
	public static string GetFullyQualifiedLibraryPath(string dllName)
	{
		if (dllName.Length > 2 && (dllName.Substring(0, 2).Equals("\\\\") || (char.IsLetter(dllName[0]) && dllName.Substring(1, 2).Equals(":\\"))))
		{
			return dllName;
		}
		return Path.GetDirectoryName(Assembly.GetEntryAssembly().Location) + Path.DirectorySeparatorChar + dllName;
	}
}
