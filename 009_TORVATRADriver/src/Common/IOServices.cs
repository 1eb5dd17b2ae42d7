/*
 * Wraps file-system operations for the driver so that most of them report failure by returning
 * false or -1 and logging through TORVATRALog rather than throwing. SmartMove is the exception: it
 * lets NotEnoughSpaceException escape. IsFullyAccessibleDirectory lets every exception except
 * UnauthorizedAccessException reach its caller. Creating a directory or copying a file is followed
 * by DirectoryPermissionTool.AddUsersGroupPermissions. Deletions clear read-only flags first, or
 * grant those permissions and retry, so that protected items can still be removed. CheckPath
 * chains the pieces: it validates a rooted path, creates the directory if needed, then probes it
 * with IsFullyAccessibleDirectory by writing and deleting a temporary file.
 */
namespace TORVATRA.Driver.Common
{
    using System;
    using System.Collections;
    using System.IO;

    using TORVATRA.Driver.Exceptions;
    using TORVATRA.Logger;

    using Melrovex.Globalization;

    public static class IOServices
    {
        /// <summary>
        /// Returns true when the directory was removed or never existed, and false when any step
        /// threw; the exception goes only to the debug log.
        /// </summary>
        public static bool DeleteDirectory(string path)
        {
            try
            {
                var root = new DirectoryInfo(path);

                if (root.Exists)
                {
                    // Every file in the whole tree is made writable first, because the recursive
                    // delete fails on read-only files.
                    foreach (var file in root.GetFiles("*.*", SearchOption.AllDirectories))
                    {
                        if (file.IsReadOnly)
                        {
                            file.IsReadOnly = false;
                        }
                    }

                    root.Delete(true);
                }

                return true;
            }
            catch (Exception ex)
            {
                TORVATRALog.Debug(ex.ToString());
            }

            return false;
        }

        /// <summary>
        /// Succeeds for an existing directory as well as a new one, and grants the users-group
        /// permissions in both cases; directories pass true as the second argument, while SmartMove
        /// passes false for a file.
        /// </summary>
        public static bool CreateDirectory(string path)
        {
            try
            {
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }

                DirectoryPermissionTool.AddUsersGroupPermissions(path, true);

                return true;
            }
            catch (IOException ex)
            {
                // An IOException is reported to the error log with the not-enough-disk-space text,
                // while any other exception is reported with its own message.
                TORVATRALog.Debug(ex.ToString());
                TORVATRALog.Error(
                           string.Format(
                               "{0} - {1} {2}: {3}",
                               LanguageResources.GetString("Directory"),
                               path,
                               LanguageResources.GetString("DontCreateBecause"),
                               LanguageResources.GetString("NotEnoughtDiskSpace")));
            }
            catch (Exception exc)
            {
                TORVATRALog.Debug(exc.ToString());
                TORVATRALog.Error(
                           string.Format(
                               "{0} - {1} {2}: {3}",
                               LanguageResources.GetString("Directory"),
                               path,
                               LanguageResources.GetString("DontCreateBecause"),
                               exc.Message));
            }

            return false;
        }

        /// <summary>
        /// Smart move file using DateModified compare.
        /// </summary>
        /// <param name="source">Source file name.</param>
        /// <param name="destination">Destination file name.</param>
        /// <returns>Return true if the source file exists and the destination is up to date.</returns>
        public static bool SmartMove(string source, string destination)
        {
            try
            {
                // The source file is copied, not removed, and the method returns true both after a
                // copy and when the destination is already current.
                var sourceFile = new FileInfo(source);
                if (sourceFile.Exists)
                {
                    // The free-space check runs only for rooted destinations and takes the first
                    // character as the drive name. For example, "D:\out\a.bin" checks drive D, and
                    // a 10 MB source with 5 MB free there logs an error and throws.
                    if (Path.IsPathRooted(destination))
                    {
                        var drive = new DriveInfo(destination[0].ToString());
                        if (drive.AvailableFreeSpace < sourceFile.Length)
                        {
                            TORVATRALog.Error(
                                        string.Format(
                                            "{0} - {1} {2}: {3}",
                                            LanguageResources.GetString("File"),
                                            Path.GetFileName(source),
                                            LanguageResources.GetString("DontinstallBecause"),
                                            LanguageResources.GetString("NotEnoughtDiskSpace")));
                            throw new NotEnoughSpaceException();
                        }
                    }

                    var destFile = new FileInfo(destination);
                    // Copies only when the destination is missing or older than the source.
                    if (!destFile.Exists || sourceFile.LastWriteTime > destFile.LastWriteTime)
                    {
                        // The read-only flag is cleared on the source file itself, a lasting
                        // change to that file, before it is copied over any existing destination.
                        if (sourceFile.IsReadOnly)
                        {
                            sourceFile.IsReadOnly = false;
                        }

                        sourceFile.CopyTo(destination, true);
                        // Stamping the destination with the source's write time makes the
                        // comparison above skip the copy on later calls until the source changes
                        // again.
                        destFile.LastWriteTime = sourceFile.LastWriteTime;

                        DirectoryPermissionTool.AddUsersGroupPermissions(destFile.FullName, false);
                    }

                    return true;
                }

                // Reached only when the source file does not exist; after logging, the method
                // falls through to return false.
                TORVATRALog.Error(
                    LanguageResources.GetString(
                        string.Format(
                            "{0} ({1})",
                            LanguageResources.GetString(LanguageResources.GetString("SourceFileDoesntExit")),
                            source)));
            }
            catch (UnauthorizedAccessException uae)
            {
                TORVATRALog.Error(uae.Message);
            }
            catch (PathTooLongException pke)
            {
                TORVATRALog.Error(pke.Message);
            }
            catch (NotEnoughSpaceException)
            {
                // Rethrown so callers can tell a disk-space shortage apart from the other
                // failures, which are logged and turned into false.
                throw;
            }
            catch (Exception exc)
            {
                TORVATRALog.Error(exc.Message);
            }

            return false;
        }

        /// <summary>
        /// Returns false when the file does not exist or its deletion throws; writeExcToTrace
        /// decides whether a failure is logged, and a missing file is never logged.
        /// </summary>
        public static bool DeleteFile(string path, bool writeExcToTrace)
        {
            var file = new FileInfo(path);

            if (file.Exists)
            {
                try
                {
                    // Cleared first because deleting a read-only file throws.
                    if (file.IsReadOnly)
                    {
                        file.IsReadOnly = false;
                    }

                    file.Delete();
                    return true;
                }
                catch (Exception exc)
                {
                    if (writeExcToTrace)
                    {
                        TORVATRALog.Debug(exc.ToString());
                        TORVATRALog.Error(exc.Message);
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Same as the two-argument overload with failures logged.
        /// </summary>
        public static bool DeleteFile(string path)
        {
            return IOServices.DeleteFile(path, true);
        }

        /// <summary>
        /// Deletes each directory of the list that is empty.
        /// </summary>
        /// <param name="paths">List of paths.</param>
        public static void DeleteEmptyDMDeviceDirectories(IEnumerable paths)
        {
            if (paths == null)
            {
                return;
            }

            // The foreach casts each item of the untyped sequence to string.
            foreach (string path in paths)
            {
                try
                {
                    var di = new DirectoryInfo(path);
                    // Only directories with no files and no subdirectories are removed. A missing
                    // directory makes this call throw, which the outer catch logs before moving on
                    // to the next path.
                    if (di.GetFileSystemInfos().Length == 0)
                    {
                        try
                        {
                            di.Delete();
                        }
                        catch (Exception ex)
                        {
                            // One retry after granting permissions; if that also fails, the first
                            // exception is logged, not the retry's.
                            try
                            {
                                DirectoryPermissionTool.AddUsersGroupPermissions(di.FullName, true);

                                di.Delete();
                            }
                            catch
                            {
                                TORVATRALog.Debug(ex.ToString());
                            }
                        }
                    }
                }
                catch (Exception exc)
                {
                    TORVATRALog.Debug(exc.ToString());
                }
            }
        }

        /// <summary>
        /// Deleting all DM Device directory ex : Courier or Modbus.
        /// </summary>
        /// <param name="path">Directory path.</param>
        public static void DeleteDMDeviceDirectory(string path)
        {
            if (string.IsNullOrEmpty(path))
            {
                return;
            }

            try
            {
                var file = new DirectoryInfo(path);

                try
                {
                    // Deletes the whole tree. On failure, permissions are granted on the root and
                    // the delete is tried once more; if that fails too, the first exception is
                    // logged.
                    file.Delete(true);
                }
                catch (Exception exc)
                {
                    try
                    {
                        DirectoryPermissionTool.AddUsersGroupPermissions(file.FullName, true);

                        file.Delete(true);
                    }
                    catch
                    {
                        TORVATRALog.Debug(exc.ToString());
                    }
                }
            }
            catch (Exception exc)
            {
                TORVATRALog.Debug(exc.ToString());
            }
        }

        /// <summary>
        /// Getting free space in bytes from drive path.
        /// </summary>
        /// <param name="path">Path to drive.</param>
        /// <returns>Return free space in bytes and -1 if path invalid.</returns>
        public static long GetFreeSizeFromDrive(string path)
        {
            if (Path.IsPathRooted(path))
            {
                try
                {
                    // The first character is taken as the drive letter, so "C:\Data" queries drive
                    // C. Any exception from the drive lookup is logged and ends in -1, as a
                    // relative path does.
                    var drivePath = path[0];
                    var drive = new DriveInfo(drivePath.ToString());
                    return drive.AvailableFreeSpace;
                }
                catch (Exception exc)
                {
                    TORVATRALog.Debug(exc.ToString());
                }
            }

            return -1;
        }

        /// <summary>
        /// Is selected directory writable.
        /// </summary>
        /// <param name="dir">Directory.</param>
        /// <returns>Return true if selected is writable.</returns>
        public static bool IsFullyAccessibleDirectory(string dir)
        {
            StreamWriter writer = null;
            // A random file name makes a clash with an existing file in the directory unlikely.
            var deletePath = Path.Combine(dir, Path.GetRandomFileName());
            bool complete = false;
            bool unAccess = false;

            try
            {
                // Listing both kinds of entries tests read access before the write test below.
                Directory.GetFiles(dir);
                Directory.GetDirectories(dir);

                writer = new StreamWriter(deletePath);
                writer.Write(0);
                writer.Close();

                // Set once the writer is closed, so the finally block does not close it a second
                // time.
                complete = true;

                File.Delete(deletePath);
            }
            catch (UnauthorizedAccessException)
            {
                unAccess = true;
            }
            finally
            {
                try
                {
                    // Closes a writer left open when writing failed, so its handle is released;
                    // errors while closing are swallowed.
                    if (writer != null && !complete)
                    {
                        writer.Close();
                    }
                }
                catch
                {
                }
            }

            // Only an UnauthorizedAccessException gives false. Any other exception, such as
            // DirectoryNotFoundException for a missing directory, leaves the method and reaches
            // the caller.
            return !unAccess;
        }

        /// <summary>
        /// Is correct path, no empty, can be created and can be writable.
        /// </summary>
        /// <param name="path">Directory path.</param>
        /// <returns>Return true if selected path is correct.</returns>
        public static bool CheckPath(string path)
        {
            if (string.IsNullOrEmpty(path))
            {
                return false;
            }

            try
            {
                // Rejects relative paths and, where paths have drives, rooted paths without a drive,
                // such as "\dir" or "/dir", so there only drive-letter paths pass.
                if (!Path.IsPathRooted(path) || (Path.VolumeSeparatorChar != Path.DirectorySeparatorChar && (path[0].Equals('/') || path[0].Equals('\\'))))
                {
                    return false;
                }
            }
            catch (ArgumentException)
            {
                return false;
            }

            try
            {
                // A missing directory is created as a side effect and stays in place even if the
                // access test below fails.
                if (!Directory.Exists(path))
                {
                    try
                    {
                        Directory.CreateDirectory(path);
                    }
                    catch (NotSupportedException)
                    {
                        return false;
                    }
                    catch (PathTooLongException)
                    {
                        return false;
                    }
                    catch (ArgumentException)
                    {
                        return false;
                    }
                    catch (IOException)
                    {
                        return false;
                    }
                }

                // The probe's DirectoryNotFoundException or other IOException is caught below and
                // gives false, as an access denial does.
                if (!IOServices.IsFullyAccessibleDirectory(path))
                {
                    return false;
                }
            }
            catch (UnauthorizedAccessException)
            {
                return false;
            }
            catch (IOException)
            {
                return false;
            }

            return true;
        }
    }
}
