/*
 * Removes the disk counterpart of each visited element: files through DeleteFile, all folder-type
 * elements through the transactional DeleteFolder, and containers not at all.
 */
using System;
using System.IO;
namespace Studio.Data.Library.Container.FileSystemVisitors
{
 
    internal class DeleteVisitor : AbstractVisitor
    {
        //--------------------------------------------------------------------------
        public override void VisitContainer(Model.Configuration.DataContainer element) { }

        /// <summary>
        /// A storage is removed in two steps. First, a file at element.Path, if any, goes to
        /// FileHelper.MoveToRecycleBin, and every exception from that step is swallowed. Then
        /// DeleteFolder acts on the path FileSystemAdapter resolves, whether or not the first step
        /// succeeded.
        /// </summary>
        public override void VisitStorage(Model.Configuration.DataStorage element)
        {
            try
            {
                if (System.IO.File.Exists(element.Path))
                {
                    Melrovex.Common.FileHelper.MoveToRecycleBin(element.Path, true);    
                }
            }
            catch (Exception)
            {
            }
            DeleteFolder(element);
        }

        public override void VisitSubStation(Model.Configuration.DataSubStation element)
        {
            DeleteFolder(element);
        }

        public override void VisitVoltageLevel(Model.Configuration.DataVoltageLevel element)
        {
            DeleteFolder(element);
        }

        public override void VisitBay(Model.Configuration.DataBay element)
        {
            DeleteFolder(element);
        }

        public override void VisitDevice(Model.Configuration.DataDevice element)
        {
            DeleteFolder(element);
        }

        public override void VisitDevicePort(Model.Configuration.DataDevicePort element)
        {
            DeleteFolder(element);
        }

        public override void VisitFileFolder(Model.Configuration.DataFileFolder element)
        {
            DeleteFolder(element);
        }

        public override void VisitFile(Model.Configuration.DataFile element)
        {
            // DeleteFile ignores a missing file, so deleting the same file twice does not throw.
            DeleteFile(element);
        }
    }
}
