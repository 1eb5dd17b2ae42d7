/*
 * Copies one source file into the configuration tree on disk. The caller sets SourcePath and then
 * visits an element. Storage and file elements receive a copy of SourcePath at their own path, and
 * a missing parent folder is created first. Substation, voltage-level, bay, device, port and
 * file-folder elements only get their folder created and never read the source file. Every visit
 * except VisitContainer first requires a non-empty SourcePath.
 */
using System;
using System.IO;

namespace Studio.Data.Library.Container.FileSystemVisitors
{
    internal class CopyVisitor : AbstractVisitor
    {
        /// <summary>
        /// Path to the source file that will be copied to the new localation.
        /// </summary>
        internal string SourcePath
        {
            get; set;
        }

        /// <summary>
        /// SourcePath starts empty, so visiting any non-container element before it is set throws
        /// FileVisitorArgumentException.
        /// </summary>
        internal CopyVisitor()
        {
            SourcePath = System.String.Empty;
        }

        //--------------------------------------------------------------------------
        public override void VisitContainer(Model.Configuration.DataContainer element) { }

        /// <summary>
        /// The copy goes to element.Path exactly as given, not to the path
        /// FileSystemAdapter.GetPath resolves.
        /// </summary>
        public override void VisitStorage(Model.Configuration.DataStorage element)
        {
            if (string.IsNullOrEmpty(SourcePath))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("SourcePath");
            }
            
            string destPath = element.Path;

            // File.Copy is called without overwrite, and this check turns an existing destination
            // into FileVisitorElementExistsException before any folder is created.
            if (System.IO.File.Exists(destPath))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorElementExistsException();
            }

            try
            {
                // The destination's parent folder is created when it is missing, and
                // CreateDirectory also makes any missing ancestors.
                if (!Directory.Exists(Path.GetDirectoryName(destPath)))
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(destPath));
                }
                System.IO.File.Copy(SourcePath, destPath);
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
                // PathTooLongException is caught before its base IOException, and the message uses
                // the CouldNotCopyFolder text and names SourcePath.
                throw new Model.Exceptions.DestinationPathIsTooLong(string.Format("{0}. {1}:{2}{3}", Melrovex.Globalization.LanguageResources.GetString("CouldNotCopyFolder"), 
                                                                                          Melrovex.Globalization.LanguageResources.GetString("PathIsTooLong"), 
                                                                                          Environment.NewLine, SourcePath));                
            }
            catch (IOException ioex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorException(ioex.Message, ioex);
            }
        }

        /// <summary>
        /// Folder-type elements still require a non-empty SourcePath even though they only call
        /// CreateFolder and never read the file; the next five visits follow the same pattern.
        /// </summary>
        public override void VisitSubStation(Model.Configuration.DataSubStation element)
        {
            if (string.IsNullOrEmpty(SourcePath))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("SourcePath");
            }
            CreateFolder(element);
        }

        public override void VisitVoltageLevel(Model.Configuration.DataVoltageLevel element)
        {
            if (string.IsNullOrEmpty(SourcePath))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("SourcePath");
            }
            CreateFolder(element);
        }

        public override void VisitBay(Model.Configuration.DataBay element)
        {
            if (string.IsNullOrEmpty(SourcePath))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("SourcePath");
            }
            CreateFolder(element);
        }

        public override void VisitDevice(Model.Configuration.DataDevice element)
        {
            if (string.IsNullOrEmpty(SourcePath))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("SourcePath");
            }
            CreateFolder(element);
        }

        public override void VisitDevicePort(Model.Configuration.DataDevicePort element)
        {
            if (string.IsNullOrEmpty(SourcePath))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("SourcePath");
            }
            CreateFolder(element);
        }

        public override void VisitFileFolder(Model.Configuration.DataFileFolder element)
        {
            if (string.IsNullOrEmpty(SourcePath))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("SourcePath");
            }
            CreateFolder(element);
        }

        /// <summary>
        /// Copies SourcePath to the path FileSystemAdapter resolves for the file element, with the
        /// same existence check and parent-folder creation as VisitStorage; an over-long path is
        /// reported with the CouldNotCopyFile text.
        /// </summary>
        public override void VisitFile(Model.Configuration.DataFile element)
        {
            if (string.IsNullOrEmpty(SourcePath))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorArgumentException("SourcePath");
            }

            string destPath = FileSystemAdapter.GetPath(element);

            if (System.IO.File.Exists(destPath))
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorElementExistsException();
            }

            try
            {
                string parentFolder = Path.GetDirectoryName(destPath);
                if (!Directory.Exists(parentFolder))
                {
                    Directory.CreateDirectory(parentFolder);
                }
                // A missing SourcePath makes File.Copy throw FileNotFoundException, an
                // IOException, which ends as FileVisitorException.
                System.IO.File.Copy(SourcePath, destPath);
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
                throw new Model.Exceptions.DestinationPathIsTooLong(string.Format("{0}. {1}:{2}{3}", Melrovex.Globalization.LanguageResources.GetString("CouldNotCopyFile"), 
                                                                                          Melrovex.Globalization.LanguageResources.GetString("PathIsTooLong"), 
                                                                                          Environment.NewLine, SourcePath));
            }
            catch (IOException ioex)
            {
                throw new Model.Exceptions.FileVisitor.FileVisitorException(ioex.Message, ioex);
            }
        }
    }
}
