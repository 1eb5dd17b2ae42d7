/*
 * Declares a copy from a source parameter database to a target, with messages going to the given
 * logger.
 */
using VelraBex.Infrastructure.Domain.Device;
using VelraBex.Infrastructure.Domain;
using RelayCom.VepsetStack;

namespace VelraBex.Services.Interfaces
{
    public interface IIsagrafCopyService
    {
        bool Copy(ParameterDB sourceParameterDb, ParameterDB targetParameter, IMessageLogger logger);
    }
}
