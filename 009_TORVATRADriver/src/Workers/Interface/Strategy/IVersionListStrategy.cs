/*
 * Declares a listing strategy whose single method takes elements plus an already-processed count
 * and returns an int.
 */
using System.Collections.Generic;

using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.Workers.Interface.Strategy
{
    public interface IVersionListStrategy : IListStrategy, IStrategy
    {
        int ListVersion(List<IElement> elementList, int alreadyProcessed);
    }
}
