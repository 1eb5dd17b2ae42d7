/*
 * Table column backed by a single basic parameter.
 */
namespace VelraBex.Services.Domain.Comparison
{
    public class SingleParameterColumnModel: TableColumnModel
    {
        public BasicParameterModel Parameter { get; set; }
    }
}
