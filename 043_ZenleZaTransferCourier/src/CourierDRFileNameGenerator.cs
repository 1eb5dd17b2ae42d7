/*
 * Sets up the inherited name-building logic with two accepted input date-time patterns and one
 * output pattern, then exposes it through Generate. The patterns are assigned in the constructor,
 * so they are in place before any Generate call.
 */
using System.Collections.Generic;

using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Data.Driver;

namespace ZenleZa.TransferCourier
{
    public class CourierDRFileNameGenerator : ExtractDRWorker
    {
        public CourierDRFileNameGenerator(string resultPath, IDataFacade facade, DataDevice device, IFileFolderProxy folderProxy, IFilesManager filesManager)
            : base(resultPath, facade, device, folderProxy, filesManager)
        {
            FileNameInputFormats = new List<string>
            {
                "ddddd dd MMMMM yyyy HH:mm:ss",
                "dd MMMMM yyyy HH:mm:ss"
            };
            // Dots stand in for colons so the time can sit in a file name, and fff adds
            // milliseconds: 14:05:09.250 becomes 14.05.09.250.
            FileNameOutputFormat = "yy.MM.dd HH.mm.ss.fff";
        }

        public string Generate(string name)
        {
            return EstablishDRFileName(name);
        }

        // The generator only names files: it reads no list from a device and saves the record
        // the caller hands it as the context.
        protected override bool OnLoadList()
        {
            return false;
        }

        protected override IDisturbance GetSingleDRObject()
        {
            // The as cast gives null, rather than throwing, when the context is not an
            // IDisturbance.
            return ContextObject as IDisturbance;
        }
    }
}
