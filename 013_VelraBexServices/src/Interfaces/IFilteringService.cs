/*
 * Declares filtering of data items by conditions passed to SetCondition, each optionally named.
 */
using DataModel;
using System.Collections.Generic;

namespace VelraBex.Services.Interfaces
{
    public interface IFilteringService
    {
        void SetCondition(object value, string name = null);

        IEnumerable<IDataItem> DoFilter(IEnumerable<IDataItem> dataItems);
    }
}
