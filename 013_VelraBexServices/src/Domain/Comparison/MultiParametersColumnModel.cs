/*
 * Table column that groups several basic parameters; the list starts empty.
 */
using System.Collections.Generic;

namespace VelraBex.Services.Domain.Comparison
{
    public class MultiParametersColumnModel : TableColumnModel
    {
        public MultiParametersColumnModel()
        {
            Parameters = new List<BasicParameterModel>();
        }

        public IList<BasicParameterModel> Parameters { get; set; }
    }
}
