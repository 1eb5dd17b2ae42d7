/*
 * Matrix signal that also carries a channel number and channel type.
 */
using VelraBex.Infrastructure.Enums.Comparison;

namespace VelraBex.Services.Domain.Comparison
{
    public class MatrixBlockableChannelSignalModel : MatrixSignalModel
    {
        public int ChannelNumber { get; set; }
        public int ChannelType { get; set; }
    }
}
