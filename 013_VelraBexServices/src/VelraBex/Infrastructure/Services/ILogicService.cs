using VelraBex.Infrastructure.Domain.Device;
using VelraBex.Infrastructure.Domain.Logic;
using RelayCom.VepsetStack;

namespace VelraBex.Infrastructure.Services
{
    /// <summary>
    /// Interface for functions related logic managing
    /// </summary>
    public interface ILogicService : IService
    {
        /// <summary>
        /// Writes the logic workspace to the relay device as part of the given transfer task.
        /// </summary>
        void WriteLogicWorkspace(ILogicWorkspace logicWorkspace, IDevice relayDevice, ItemTransferTask task);
    }
}
