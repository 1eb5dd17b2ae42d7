using DataModel.G5.Matrix;

namespace RelayCom.VS4Codecs
{
    /// <summary>
    /// Menu codec of a matrix view: the decoded matrix.
    /// </summary>
    public class LowMatrixMenuCodec
    {
        public LowMatrixMenuCodec(LowMatrix matrix)
        {
            Matrix = matrix;
        }

        public LowMatrix Matrix { get; }
    }
}
