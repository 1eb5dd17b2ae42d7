/*
 * Carries what one synchronization run needs: the parameters to copy, the source and destination
 * parameter databases, the copy operation type, a task handler, a message logger, and flags for
 * errors and file-to-file mode.
 */
using System.Collections.Generic;
using DataModel;
using DataModel.G5;
using VelraBex.Infrastructure.Domain;
using VelraBex.Infrastructure.Enums;

namespace VelraBex.Services.Domain.Synchronization
{
    public class SynchronizationMetadata
    {
        public IList<SynchronizedParameter> Parameters { get; set; }
        public IParameterDB SourceConfigurationDatabase { get; set; }
        public IParameterDB DestinationConfigurationDatabase { get; set; }
        public CopyOperationType SynchronizationOperationType { get; set; }
        public ISingleTaskHandler TaskHandler { get; set; }
        public IMessageLogger MessageLogger { get; set; }
        public bool HasErrors { get; set; }
        public bool IsFile2FileSync { get; set; }
    }
}
