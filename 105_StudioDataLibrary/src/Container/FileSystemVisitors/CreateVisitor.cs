/*
 * Creates on disk, through CreateFolder, the folder of each visited storage, substation, voltage
 * level, bay, device port, device and file folder, and leaves an existing folder untouched.
 * Container and file visits are empty, so this visitor never creates a file.
 */
namespace Studio.Data.Library.Container.FileSystemVisitors
{
    internal class CreateVisitor : AbstractVisitor
    {
        //--------------------------------------------------------------------------
        public override void VisitContainer(Model.Configuration.DataContainer element) { }

        public override void VisitStorage(Model.Configuration.DataStorage element)
        {
            CreateFolder(element);
        }

        public override void VisitSubStation(Model.Configuration.DataSubStation element)
        {
            CreateFolder(element);
        }

        public override void VisitVoltageLevel(Model.Configuration.DataVoltageLevel element)
        {
            CreateFolder(element);
        }

        public override void VisitBay(Model.Configuration.DataBay element)
        {
            CreateFolder(element);
        }

        public override void VisitDevicePort(Model.Configuration.DataDevicePort element)
        {
            CreateFolder(element);
        }
        
        public override void VisitDevice(Model.Configuration.DataDevice element)
        {
            CreateFolder(element);
        }

        public override void VisitFileFolder(Model.Configuration.DataFileFolder element)
        {
            CreateFolder(element);
        }

        /// <summary>
        /// A file element gets neither a file nor its parent folder here, whereas
        /// CopyVisitor.VisitFile creates both.
        /// </summary>
        public override void VisitFile(Model.Configuration.DataFile element)
        {
        }
    }
}
