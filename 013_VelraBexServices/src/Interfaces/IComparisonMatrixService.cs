/*
 * Contract for merging one side's matrix item into a comparison group's matrix model, reporting
 * through endIndex the index at which parsing of the item ended.
 */
using VelraBex.Infrastructure.Enums.Comparison;
using VelraBex.Infrastructure.Services;
using VelraBex.Services.Domain.Comparison;
using RelayCom.VepsetStack;

namespace VelraBex.Services.Interfaces
{
    public interface IComparisonMatrixService : IService
    {
        void ParseMatrix(ParameterDB firstParameters, ParameterDB secondParameters, ComparisonStatus newStatus, DBItem dbParent, int startIndex, out int endIndex, GroupModel groupModel);
    }
}
