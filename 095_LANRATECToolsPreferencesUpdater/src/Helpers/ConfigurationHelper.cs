using System;
using System.IO;

namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
	/// <summary>
	/// Class providing additional configuration methods (enumerating Windows users, etc.)
	/// </summary>
	public sealed class ConfigurationHelper
	{
		/// <summary>
		/// Gets array with all users existing in Windows having profile in 
		/// Application Data folder
		/// </summary>
		/// <returns>
		/// Array of strings, where each stands for a user in Windows
		/// </returns>
		internal static string[] GetAppDataUsers()
		{
			// Enumerates siblings of the current user's profile folder, so it relies on the
			// profile path containing the user name.
			return GetUsers(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData));
		}
		
		/// <summary>
		/// Gets array with all users existing in Windows having profile in 
		/// Local Application Data folder
		/// </summary>
		/// <returns>
		/// Array of strings, where each stands for a user in Windows
		/// </returns>
		internal static string[] GetLocalAppDataUsers()
		{
			return GetUsers(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData));
		}
		
		/// <summary>
		/// Gets application data path (typically: C:\Documents and Settings\&lt;user&gt;\Application Data)
		/// </summary>
		/// <param name="username">
		/// String containing username
		/// </param>
		/// <returns>
		/// Returns application data path + username replacement
		/// </returns>
		internal static string ConstructAppData(string username)
		{
			// Null or empty means the current user's own folder, unchanged.
			if (username == null || username == string.Empty)
				return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
			
			return GetUpdatedPath(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), username);
		}
		
		/// <summary>
		/// Gets local application data path (typically: C:\Documents and Settings\&lt;user&gt;\Local Settings\Application Data)
		/// </summary>
		/// <param name="username">
		/// String containing username
		/// </param>
		/// <returns>
		/// Returns local application data path + username replacement
		/// </returns>
		internal static string ConstructLocalAppData(string username)
		{
			if (username == null || username == string.Empty)
				return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
			
			return GetUpdatedPath(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), username);
		}
		
		/// <summary>
		/// Gets updated path e.g. "D:\Documents and Settings\&lt;current user&gt;\Application Data" 
		/// (actual path) becomes "D:\Documents and Settings\otheruser\Application Data" 
		/// (if username is set to "otheruser"). 
		/// </summary>
		/// <param name="path">
		/// Path to be updated
		/// </param>
		/// <param name="username">
		/// Updated user name
		/// </param>
		/// <returns>
		/// Returns updated path
		/// </returns>
		private static string GetUpdatedPath(string path, string username)
		{
			if (string.IsNullOrEmpty(path) || string.IsNullOrEmpty(username))
				return string.Empty;
			
			// Finds "\<current user>\"; for example "C:\Users\me\AppData\Roaming" with username
			// "bob" becomes "C:\Users\bob\AppData\Roaming".
			string userFolder = Path.GetFileName(Environment.GetEnvironmentVariable("USERPROFILE") ?? string.Empty);
			if (string.IsNullOrEmpty(userFolder))
				userFolder = Environment.UserName;
			int iPos = path.IndexOf(
				string.Format("{0}{1}{0}", Path.DirectorySeparatorChar, userFolder),
				StringComparison.OrdinalIgnoreCase);
			
			if (iPos < 0)
			{
				ProgramLog.Warn(string.Format(
					"Unable to find index of '{0}' in '{1}'.", userFolder, path));
				// Empty rather than the original path, so a later placeholder expansion yields a
				// relative path.
				return string.Empty;
			}
			string rootFolder = path.Substring(0, iPos);
			// The +2 skips both separators around the name.
			string subFolder = path.Substring(iPos + userFolder.Length + 2);
			return Path.Combine(Path.Combine(rootFolder, username), subFolder);
		}
		
		/// <summary>
		/// Gets array with all user names
		/// </summary>
		/// <param name="path">
		/// Path being parent path for all user accounts
		/// </param>
		/// <returns>
		/// Returns array with all found user names
		/// </returns>
		private static string[] GetUsers(string path)
		{
			if (string.IsNullOrEmpty(path))
				return new string[0];
			
			string userFolder = Path.GetFileName(Environment.GetEnvironmentVariable("USERPROFILE") ?? string.Empty);
			if (string.IsNullOrEmpty(userFolder))
				userFolder = Environment.UserName;
			int iPos = path.IndexOf(
				string.Format("{0}{1}{0}", Path.DirectorySeparatorChar, userFolder),
				StringComparison.OrdinalIgnoreCase);
			
			if (iPos < 0)
			{
				ProgramLog.Warn(string.Format(
					"Unable to find index of '{0}' in '{1}'.", userFolder, path));
				return new string[0];
			}
			string rootFolder = path.Substring(0, iPos);
			// Returns full directory paths, not bare user names.
			return Directory.GetDirectories(rootFolder);
		}
	}
}
