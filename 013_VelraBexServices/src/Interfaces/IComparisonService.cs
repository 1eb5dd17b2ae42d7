/*
 * Contract for building a comparison model from two parameter databases and their view names,
 * together with folder descriptions, the input signals each side uses in logic, and a sysMode
 * flag.
 */
using System.Collections.Generic;
using VelraBex.Infrastructure.Services;
using VelraBex.Services.Domain.Comparison;
using RelayCom.VepsetStack;

namespace VelraBex.Services.Interfaces
{
    public interface IComparisonService : IService
    {
        ComparisonModel GetComparisonModel(ParameterDB leftParameters, string leftViewName, ParameterDB rightParameters, string rightViewName, IEnumerable<DescriptedFolder> foldersWithDescription, string[] leftInputSignalsUsedInLogic, string[] rightInputSignalsUsedInLogic, bool sysMode);
    }
}
