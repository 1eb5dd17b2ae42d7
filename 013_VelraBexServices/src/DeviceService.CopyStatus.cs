using DataModel.G5;
using RelayCom.VepsetStack;
using RelayCom.VS4Codecs;
using VelraBex.Infrastructure.Domain;
using VelraBex.Infrastructure.Enums;

namespace VelraBex.Services
{
    public partial class DeviceService
    {
        /// <summary>
        /// Whether values with the given range can be copied into destinationItem, value by value.
        /// </summary>
        public ParameterCopyStatus GetCopyItemStatus(string[] rangeOptions, RangeType range, string[] userValues, DBItem.ItemType type, DBItem destinationItem, int itemLength)
        {
            return MatrixCodec.GetCopyItemStatus(rangeOptions, range, userValues, type, destinationItem, itemLength);
        }
    }
}
