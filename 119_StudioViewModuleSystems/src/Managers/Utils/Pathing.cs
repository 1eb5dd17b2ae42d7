/*
 * Resolves paths on drive letters against Windows network drive mappings. Each method takes the
 * path root and finds the DriveInfo whose name contains it, which lets it test whether the drive
 * is a network drive. GetUNCPath and GetRootUNCPath then ask WNetGetConnection in mpr.dll for the
 * remote name behind the drive letter, and return the original path whenever that cannot be done.
 * CheckIfRemotePath answers only yes or no, and GetPathDrive returns the matched drive.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace Studio.View.Module.Systems.Managers.Utils
{
    public static class Pathing
    {
		/// <summary>
		/// Fills remoteName with the remote name mapped to a local device name such as a drive
		/// letter; length is the buffer size in characters, and zero means success.
		/// </summary>
		[DllImport("mpr.dll", EntryPoint = "WNetGetConnection", CharSet = CharSet.Unicode, SetLastError = true)]
		public static extern int WNetGetConnection([MarshalAs(UnmanagedType.LPTStr)] string localName, [MarshalAs(UnmanagedType.LPTStr)] StringBuilder remoteName, ref int length);

		public static string GetUNCPath(string originalPath)
		{
			string root = Path.GetPathRoot(originalPath);

			// When we are in this if path is [LOCALE_DRIVE_LETTER]:"{PATH}"
			if (root.Length > 2 && root[1] == ':')
			{
				DriveInfo[] driveInfo = DriveInfo.GetDrives();
				DriveInfo targetDrive = null;
				foreach (DriveInfo info in driveInfo)
				{
					// Matching is case-insensitive containment of the root in the drive name, so a
					// root of d:\ finds drive D:\.
					if (info.Name.ToUpper().Contains(root.ToUpper()))
					{
						targetDrive = info; break;
					}
				}

				if (targetDrive == null)
				{
					return originalPath;
				}

				if (targetDrive.DriveType == DriveType.Network)
				{
					try
					{
						const int NO_ERROR = 0;

						int length = 512;
						var sb = new StringBuilder(512);

						// Only the drive letter and colon are passed as the local name, with a
						// 512-character buffer for the remote name.
						int result = WNetGetConnection(originalPath.Substring(0, 2), sb, ref length);

						if (result == NO_ERROR)
						{
							DirectoryInfo directoryInfo = new DirectoryInfo(originalPath);
							// The part after the root is appended to the remote name, so
							// Z:\a\b.txt contributes a\b.txt. TrimEnd with an empty array strips
							// trailing white space from the remote name.
							string uncPath = Path.GetFullPath(originalPath).Substring(Path.GetPathRoot(originalPath).Length);

							return Path.Combine(sb.ToString().TrimEnd(Array.Empty<char>()), uncPath);

						}
					}
					catch
					{
						// An exception yields the original path; a non-zero result falls through
						// to the final return, also unchanged.
						return originalPath;
					}
				}
				else
				{
					return originalPath;
				}
			}

			return originalPath;
		}

		public static bool CheckIfRemotePath(string originalPath)
		{
			string root = Path.GetPathRoot(originalPath);

			// When we already have a UNC path.
			if (root.StartsWith(@"\\"))
			{
				return true;
			}

			// When we are in this if path is [LOCALE_DRIVE_LETTER]:"{PATH}"
			if (root.Length > 2 && root[1] == ':')
			{
				DriveInfo[] driveInfo = DriveInfo.GetDrives();
				DriveInfo targetDrive = null;
				foreach (DriveInfo info in driveInfo)
				{
					if (info.Name.ToUpper().Contains(root.ToUpper()))
					{
						targetDrive = info;
						break;
					}
				}

				if (targetDrive == null)
				{
					return false;
				}

				// Only network drives count as remote; local, removable or other drive types
				// return false.
				if (targetDrive.DriveType == DriveType.Network)
				{
					return true;
				}
			}

			return false;
		}

		public static DriveInfo GetPathDrive(string originalPath)
		{
			string root = Path.GetPathRoot(originalPath);

			// When we are in this if path is [LOCALE_DRIVE_LETTER]:"{PATH}"
			if (root.Length > 2 && root[1] == ':')
			{
				DriveInfo[] driveInfo = DriveInfo.GetDrives();
				DriveInfo targetDrive = null;
				foreach (DriveInfo info in driveInfo)
				{
					if (info.Name.ToUpper().Contains(root.ToUpper()))
					{
						targetDrive = info; 
						break;
					}
				}
				// Null when no drive name contains the root; UNC and other roots not in
				// drive-letter form also give null.
				return targetDrive;
			}
			return null;
		}

		public static string GetRootUNCPath(string originalPath)
		{
			string root = Path.GetPathRoot(originalPath);

			// When we are in this if path is [LOCALE_DRIVE_LETTER]:"{PATH}"
			if (root.Length > 2 && root[1] == ':')
			{
				DriveInfo[] driveInfo = DriveInfo.GetDrives();
				DriveInfo targetDrive = null;
				foreach (DriveInfo info in driveInfo)
				{
					if (info.Name.ToUpper().Contains(root.ToUpper()))
					{
						targetDrive = info;
						break;
					}
				}

				if (targetDrive == null)
				{
					return originalPath;
				}

				if (targetDrive.DriveType == DriveType.Network)
				{
					try
					{
						const int NO_ERROR = 0;

						int length = 512;
						var sb = new StringBuilder(512);

						int result = WNetGetConnection(originalPath.Substring(0, 2), sb, ref length);

						if (result == NO_ERROR)
						{
							// Returns just the remote name of the mapping, without the rest of the
							// path.
							return sb.ToString();
						}
					}
					catch
					{
						return originalPath;
					}
				}
				else
				{
					return originalPath;
				}
			}
			else
			{
				if(root.StartsWith(@"\\"))
				{
					// For a UNC path the root itself, the server and share part, is returned.
					return root;
				}
			}

			return originalPath;
		}
	}
}
