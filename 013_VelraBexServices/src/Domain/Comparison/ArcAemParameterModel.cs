/*
 * Table column that pairs a comparison parameter with its map configuration entry and an ArcAEM
 * field index.
 */
using DataModel.G5;
using DataModel.G5.ArcAEM;

namespace VelraBex.Services.Domain.Comparison
{
    public class ArcAemParameterModel: TableColumnModel
    {
        public Parameter MapConfig { get; set; }
        public ArcAEMConfiFieldIndex ArcAemIndex { get; set; }
        public BasicParameterModel Parameter { get; set; }
    }
}
