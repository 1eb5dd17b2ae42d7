/*
 * Answers whether an element's folder, or a file element's file, is present on disk. A visit
 * stores the result in mExists and the caller reads it once through Exists, so each check is one
 * visit followed by one read.
 */
using System.IO;

namespace Studio.Data.Library.Container.FileSystemVisitors
{
    class ExistsVistor : AbstractVisitor
    {
        /// <summary>
        /// Holds the last result until Exists is read. VisitContainer does not touch it, so a read
        /// after a container visit returns any earlier result left unread, or false.
        /// </summary>
        bool mExists;
        internal bool Exists
        {
            //gets the dirty field and then sets it to false.
            get { bool aux = mExists; mExists = false; return aux; }
        }

        private void CheckFolder(Model.IElement element)
        {
            mExists = Directory.Exists(FileSystemAdapter.GetPath(element));
        }

        /// <summary>
        /// File elements are checked with File.Exists, so a folder at that path counts as absent.
        /// </summary>
        private void CheckFile(Model.IElement element)
        {
            mExists = System.IO.File.Exists(FileSystemAdapter.GetPath(element));
        }

        public override void VisitContainer(Model.Configuration.DataContainer element) {}

        public override void VisitStorage(Model.Configuration.DataStorage element)
        {
            CheckFolder(element);
        }

        public override void VisitSubStation(Model.Configuration.DataSubStation element)
        {
            CheckFolder(element);
        }

        public override void VisitVoltageLevel(Model.Configuration.DataVoltageLevel element)
        {
            CheckFolder(element);
        }

        public override void VisitBay(Model.Configuration.DataBay element)
        {
            CheckFolder(element);
        }

        public override void VisitDevice(Model.Configuration.DataDevice element)
        {
            CheckFolder(element);
        }

        public override void VisitDevicePort(Model.Configuration.DataDevicePort element)
        {
            CheckFolder(element);
        }

        public override void VisitFileFolder(Model.Configuration.DataFileFolder element)
        {
            CheckFolder(element);
        }

        public override void VisitFile(Model.Configuration.DataFile element)
        {
            CheckFile(element);
        }
    }
}
