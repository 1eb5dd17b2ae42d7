/*
 * Renames an element's folder, or a file element's file, to NewName through RenameFolder or
 * RenameFile. The caller sets NewName before each visit, and a visit that completes clears it; if
 * the rename throws, the clearing line is not reached and NewName keeps its value. Except for
 * storage, a visit with NewName empty throws FileVisitorArgumentException. A container visit only
 * clears NewName.
 */
using System.IO;

namespace Studio.Data.Library.Container.FileSystemVisitors
{
    internal class RenameVisitor : AbstractVisitor
    {
        /// <summary>
        /// Gets or sets the new name of the element. Always should contain a value.
        /// </summary>
        internal string NewName
        {
            get; set;
        }
        
        //--------------------------------------------------------------------------
        public override void VisitContainer(Model.Configuration.DataContainer element) { NewName = string.Empty; }

        public override void VisitStorage(Model.Configuration.DataStorage element)
        {
            // Storage passes a full path built from element.Path's folder and NewName instead of
            // the bare name; when that path is rooted, Path.Combine inside RenameFolder returns it
            // unchanged, so it becomes the target.
            string newFullPath = Path.Combine(Path.GetDirectoryName(element.Path), NewName);

            RenameFolder(element, newFullPath);

            NewName = string.Empty;
        }

        public override void VisitSubStation(Model.Configuration.DataSubStation element)
        {
            RenameFolder(element, NewName);
            NewName = string.Empty;
        }

        public override void VisitVoltageLevel(Model.Configuration.DataVoltageLevel element) 
        {
            RenameFolder(element, NewName);

            NewName = string.Empty;
        }

        public override void VisitBay(Model.Configuration.DataBay element) 
        {

            RenameFolder(element, NewName);
            NewName = string.Empty;
        }

        public override void VisitDevice(Model.Configuration.DataDevice element) 
        {

            RenameFolder(element, NewName);
            NewName = string.Empty;
        }

        public override void VisitDevicePort(Model.Configuration.DataDevicePort element) 
        {
            RenameFolder(element, NewName);
            NewName = string.Empty;
        }

        public override void VisitFileFolder(Model.Configuration.DataFileFolder element)
        {
            RenameFolder(element, NewName);
            NewName = string.Empty;
        }

        public override void VisitFile(Model.Configuration.DataFile element)
        {
            RenameFile(element, NewName);
            NewName = string.Empty;
        }
    }
}
