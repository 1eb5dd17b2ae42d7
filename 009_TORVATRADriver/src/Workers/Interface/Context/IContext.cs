/*
 * Holds a strategy and the typed list of items it works on.
 */
using System.Collections.Generic;
using TORVATRA.Driver.Workers.Interface.Strategy;

namespace TORVATRA.Driver.Workers.Interface.Context
{
    public interface IContext<T>
    {
        IStrategy Strategy { get; set; }

        List<T> ContextList { get; set; }
    }
}
