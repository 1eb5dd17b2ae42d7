/*
 * Declares a strategy contract that works from elements, installed model files and a group
 * container.
 */
using System.Collections.Generic;
using Melrovex.DescriptionReader.Data;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.Workers.Interface.Strategy
{
    public interface IUpdateStrategy : IStrategy
    {
        void Update(List<IElement> elementList, List<IModelFile> installedList, GroupContainer container);
    }
}
