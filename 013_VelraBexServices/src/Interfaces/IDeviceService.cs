/*
 * Declares device operations over parameter databases. It reads file device info for a
 * configuration structure and copies one PGroup or a whole view between two ParameterDB instances.
 * It also converts to another configuration for the named protocols and compares a source item
 * with a destination item. The copy and convert calls take a task handler and a message logger
 * from the caller.
 */
using VelraBex.Infrastructure.Domain;
using VelraBex.Infrastructure.Domain.Device;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Services;
using RelayCom.VepsetStack;
using DataModel;
using DataModel.G5;
using System.Collections.Generic;
using VelraBex.Common.Common;

namespace VelraBex.Services.Interfaces
{
    public interface IDeviceService : IService
    {
        IFileDeviceInfo GetFileDeviceInfo(ConfigurationStructure structure, string filename);

        CopyTaskStatus CopyToAnotherView(ParameterDB source, ParameterDB destination, PGroup sourceGroup,
            ISingleTaskHandler taskHandler, IMessageLogger messageLogger, VelraBex.Infrastructure.Enums.CopyOperationType copyOperationType);

        CopyTaskStatus CopyAllToAnotherView(ParameterDB source, ParameterDB destination, ISingleTaskHandler taskHandler,
            IMessageLogger messageLogger, VelraBex.Infrastructure.Enums.CopyOperationType copyOperationType, bool shouldCopyLogic = true);

        TaskTreeItemType ConvertAllToAnotherConfig(ParameterDB source, ParameterDB destination, IEnumerable<string> protocolNames,
            ISingleTaskHandler taskHandler, IMessageLogger messageLogger);

        ParameterCopyStatus GetCopyItemStatus(DBItem sourceItem, DBItem destinationItem);
    }
}
