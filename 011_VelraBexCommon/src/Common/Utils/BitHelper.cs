/*
 * Tests bit pos of an integer, with 0 as the least significant bit.
 */
namespace VelraBex.Common.Common.Utils
{
    public static class BitHelper
    {
        public static bool IsBitSet(int b, int pos)
        {
            return (b & (1 << pos)) != 0;
        }
    }
}
