/*
 * Base for the visitors that mirror configuration tree elements onto folders and files on disk.
 * Each concrete visitor overrides the per-type Visit methods and calls the static helpers shown
 * here. Those helpers resolve the element's path through FileSystemAdapter.GetPath, act on that
 * path, and turn framework exceptions into FileVisitor exceptions, or into
 * DestinationPathIsTooLong with a localized message. Connection, connection-folder and
 * access-control elements get empty Visit methods, so every derived visitor passes over them.
 */
using System;
using System.IO;

namespace Studio.Data.Library.Container.FileSystemVisitors
{
    /// <summary>
    /// Implements Model.IVisitor, and each subclass must handle the tree element kinds listed as
    /// abstract Visit methods.
    /// </summary>
    internal abstract class AbstractVisitor : Model.IVisitor
    {

        //--------------------------------------------------------------------------
        public abstract void VisitContainer(Model.Configuration.DataContainer element);
        public abstract void VisitStorage(Model.Configuration.DataStorage element);
        public abstract void VisitSubStation(Model.Configuration.DataSubStation element);
        public abstract void VisitVoltageLevel(Model.Configuration.DataVoltageLevel element);
        public abstract void VisitBay(Model.Configuration.DataBay element);
        public abstract void VisitDevice(Model.Configuration.DataDevice element);
        public abstract void VisitDevicePort(Model.Configuration.DataDevicePort element);
        public abstract void VisitFileFolder(Model.Configuration.DataFileFolder element);
        public abstract void VisitFile(Model.Configuration.DataFile element);

        /// <summary>
        /// Renames the element's folder within its current parent, because newName is joined to the
        /// old path's parent folder; if newName is rooted, Path.Combine returns newName unchanged
        /// and that becomes the target. A null or empty name throws FileVisitorArgumentException.
        /// </summary>
        protected static void RenameFolder(Model.IElement element, string newName)
        {
            if (string.IsNullOrEmpty(newName))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("newName");
            }

            string oldPath = FileSystemAdapter.GetPath(element);
            string newPath = Path.Combine(Path.GetDirectoryName(oldPath), newName);
            // When the two paths are equal apart from case, the method returns early, as in
            // RenameFile. Otherwise Directory.Exists would find the folder itself.
            if (oldPath.Equals(newPath, StringComparison.InvariantCultureIgnoreCase))
            {
                return;
            }

            // Checked before the move so that an existing target is reported as
            // FileVisitorElementExistsException rather than as an IOException from Directory.Move.
            if (Directory.Exists(newPath))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorElementExistsException();
            }

            //calculate max path length for movement operation

            string maxPath = FileUtilities.GetMaxPath(oldPath);
            // Projects the length maxPath will have after the rename by trading the old path's
            // length for the new one's; for example, maxPath 200, oldPath 50 and newPath 60
            // characters give 210.
            int maxLength = maxPath.Length - oldPath.Length + newPath.Length;

            //check if operation is possible
            if (maxLength > FileUtilities.MAX_DIR_PATH && FileUtilities.isDir(maxPath))
            {
                // Reached when maxPath is a directory and its projected length exceeds
                // MAX_DIR_PATH; the message joins the localized CouldNotRenameFolder and
                // PathIsTooLong texts and puts oldPath on its own line.
                throw new Model.Exceptions.DestinationPathIsTooLong(string.Format("{0}. {1}:{2}{3}", Melrovex.Globalization.LanguageResources.GetString("CouldNotRenameFolder"),
                                                                                          Melrovex.Globalization.LanguageResources.GetString("PathIsTooLong"),
                                                                                          Environment.NewLine, oldPath));
            }

            // When maxPath is not a directory, two limits apply: its whole projected length must
            // stay within MAX_FILE_PATH, and its projected length minus its file name must stay
            // within MAX_DIR_PATH. For instance, 210 characters with a 20-character file name
            // leave a folder part of 190.
            if (((maxLength > FileUtilities.MAX_FILE_PATH) && !FileUtilities.isDir(maxPath)) ||
                (!(FileUtilities.isDir(maxPath)) && ((maxLength - Path.GetFileName(maxPath).Length) > FileUtilities.MAX_DIR_PATH)))
            {
                throw new Model.Exceptions.DestinationPathIsTooLong(string.Format("{0}. {1}:{2}{3}", Melrovex.Globalization.LanguageResources.GetString("CouldNotRenameFolder"),
                                                                                          Melrovex.Globalization.LanguageResources.GetString("PathIsTooLong"),
                                                                                          Environment.NewLine, oldPath));
            }

            // ArgumentNullException derives from ArgumentException, so C# requires it to be caught
            // first, and both become FileVisitorArgumentException. A PathTooLongException here is
            // an IOException and ends in the last clause as FileVisitorException.
            try
            {
                Directory.Move(oldPath, newPath);
            }
            catch (ArgumentNullException argex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("element.path", argex);
            }
            catch (ArgumentException argex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("element.path", argex);
            }
            catch (UnauthorizedAccessException uaex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorException(uaex.Message, uaex);
            }
            catch (IOException ioex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorException(ioex.Message, ioex);
            }
        }

        /// <summary>
        /// Renames a single file beside itself, with the same empty-name and existing-target checks
        /// as RenameFolder but without the projected-length checks.
        /// </summary>
        protected static void RenameFile(Model.IElement element, string newName)
        {
            if (string.IsNullOrEmpty(newName))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("newName");
            }

            string oldPath = FileSystemAdapter.GetPath(element);
            string newPath = Path.Combine(Path.GetDirectoryName(oldPath), newName);
            if (oldPath.Equals(newPath, StringComparison.InvariantCultureIgnoreCase))
            {
                return;
            } 
            if (System.IO.File.Exists(newPath))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorElementExistsException();
            }

            try
            {
                System.IO.File.Move(oldPath, newPath);
            }
            catch (ArgumentNullException argex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("element.path", argex);
            }
            catch (ArgumentException argex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("element.path", argex);
            }
            catch (UnauthorizedAccessException uaex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorException(uaex.Message, uaex);
            }
            catch (PathTooLongException)
            {
                // PathTooLongException is caught ahead of IOException, its base class, so it
                // becomes DestinationPathIsTooLong with the CouldNotRenameFile text instead of a
                // generic FileVisitorException.
                throw new Model.Exceptions.DestinationPathIsTooLong(string.Format("{0}. {1}:{2}{3}", Melrovex.Globalization.LanguageResources.GetString("CouldNotRenameFile"),
                                                                                          Melrovex.Globalization.LanguageResources.GetString("PathIsTooLong"),
                                                                                          Environment.NewLine, oldPath));
            }
            catch (IOException ioex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorException(ioex.Message, ioex);
            }
        }


        /// <summary>
        /// Removes the element's folder inside a FileTransaction created for its path. When no
        /// folder exists, nothing is done and the transaction is never started. Otherwise the
        /// method starts the transaction, clears the read-only attribute, hands the folder to
        /// FileHelper.MoveToRecycleBin, and waits for the folder to disappear before ending the
        /// transaction.
        /// </summary>
        protected static void DeleteFolder(Model.IElement element)
        {
                // Normal deletion
                string path = FileSystemAdapter.GetPath(element);

                FileTransaction ftransaction = new FileTransaction(path);
                try
                {
                    if (Directory.Exists(path))
                    {

                        ftransaction.StartTransaction();
                        DirectoryInfo dinfo = new DirectoryInfo(path);
                        dinfo.Attributes = dinfo.Attributes & (~FileAttributes.ReadOnly);
                        
                        System.Diagnostics.Trace.WriteLine(string.Format("DeleteFolder() deleting folder: {0}", path));
                        Melrovex.Common.FileHelper.MoveToRecycleBin(path, true);

                        // Polls at most 30 times, 100 ms apart, while the folder is still present,
                        // which caps the wait near 3 seconds; the trace counts tries left from 29
                        // down to 0. The transaction ends after the loop whether or not the folder
                        // is gone.
                        for (int i = 0; Directory.Exists(path) && 30 > i; ++i)
                        {
                            System.Diagnostics.Trace.WriteLine(string.Format("DeleteFolder() cannot access path: {0}, tries left: {1}", path, 30 - (i + 1)));
                            System.Threading.Thread.Sleep(100);
                        }

                        ftransaction.EndTransaction();
                    }
                }
                catch (ArgumentNullException argex)
                {
                    // Each catch rolls the transaction back and then ends it before rethrowing a
                    // wrapped exception, and the last clause catches Exception, so no error raised
                    // inside the try leaves without that rollback. For UnauthorizedAccessException
                    // the wrapped message is the path rather than the exception text.
                    ftransaction.RollbackTransaction();
                    ftransaction.EndTransaction();
                    throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("element.path", argex);
                }
                catch (ArgumentException argex)
                {
                    ftransaction.RollbackTransaction();
                    ftransaction.EndTransaction();
                    throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("element.path", argex);
                }
                catch (UnauthorizedAccessException uaex)
                {
                    ftransaction.RollbackTransaction();
                    ftransaction.EndTransaction();
                    throw new Model.Exceptions.FileVisitor.FileVisitorException(path, uaex);
                }
                catch (IOException ioex)
                {
                    ftransaction.RollbackTransaction();
                    ftransaction.EndTransaction();
                    throw new Model.Exceptions.FileVisitor.FileVisitorException(ioex.Message, ioex);
                }
                catch (Exception ex)
                {
                    ftransaction.RollbackTransaction();
                    ftransaction.EndTransaction();
                    throw new Model.Exceptions.FileVisitor.FileVisitorException(ex.Message, ex);
                }
        }

        /// <summary>
        /// Deletes the element's file if it is present, and a missing file is a no-op. Attributes
        /// are reset to Normal first because File.Delete refuses read-only files with
        /// UnauthorizedAccessException. No transaction or recycle-bin step is used here.
        /// </summary>
        protected static void DeleteFile(Model.IElement element)
        {
            string path = FileSystemAdapter.GetPath(element);

            try
            {
                if (System.IO.File.Exists(path))
                {
                    System.IO.File.SetAttributes(path, FileAttributes.Normal);
                    System.IO.File.Delete(path);
                }
            }
            catch (ArgumentNullException argex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("element.path", argex);
            }
            catch (ArgumentException argex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("element.path", argex);
            }
            catch (UnauthorizedAccessException uaex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorException(uaex.Message, uaex);
            }
            catch (IOException ioex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorException(ioex.Message, ioex);
            }
        }

        /// <summary>
        /// Creates the element's folder together with any missing parent folders, because
        /// Directory.CreateDirectory builds the whole chain, and leaves an existing folder as it
        /// is. A PathTooLongException becomes DestinationPathIsTooLong with the
        /// CouldNotCreateFolder text and the path.
        /// </summary>
        protected static void CreateFolder(Model.IElement element)
        {
            string path = FileSystemAdapter.GetPath(element);

            try
            {
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }
            }
            catch (ArgumentNullException argex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("element.path", argex);
            }
            catch (ArgumentException argex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("element.path", argex);
            }
            catch (UnauthorizedAccessException uaex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorException(uaex.Message, uaex);
            }
            catch (PathTooLongException)
            {
                throw new Model.Exceptions.DestinationPathIsTooLong(string.Format("{0}. {1}:{2}{3}", Melrovex.Globalization.LanguageResources.GetString("CouldNotCreateFolder"), 
                                                                                          Melrovex.Globalization.LanguageResources.GetString("PathIsTooLong"), 
                                                                                          Environment.NewLine, path));                
            }
            catch (IOException ioex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorException(ioex.Message, ioex);
            }
        }
  
        #region not supported elements

        /// <summary>
        /// These Visit methods are empty and cannot be overridden, so every visitor derived from
        /// this class ignores connection, connection-folder and access-control elements.
        /// </summary>
        public void VisitSerialConnection(Model.Configuration.Connection.DataSerialConnection element)
        {
            ;
        }

        public void VisitEthernetConnection(Model.Configuration.Connection.DataEthernetConnection element)
        {
            ;
        }

        public void VisitParallelConnection(Model.Configuration.Connection.DataParallelConnection element)
        {
            ;
        }

        public void VisitModemConnection(Model.Configuration.Connection.DataModemConnection element)
        {
            ;
        }

        public void VisitConnectionFolder(Model.Configuration.DataConnectionFolder element)
        {
            ;
        }

        public void VisitACUser(Model.Configuration.ACUser element)
        {
            ;
        }

        public void VisitACDefaultLevel(Model.Configuration.ACDefaultLevel element)
        {
            ;
        } 

        #endregion
    }
}
