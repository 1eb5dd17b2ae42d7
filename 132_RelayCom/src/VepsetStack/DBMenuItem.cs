using DataModel.G5;
using RelayCom.VS4Codecs;

namespace RelayCom.VepsetStack
{
    /// <summary>
    /// A menu entry of the device: the database item of a view, its group and how it is shown.
    /// </summary>
    public class DBMenuItem
    {
        public DBMenuItem(ParameterDB parameterDB, DBItem item, PGroup group, ParameterFlag viewType)
        {
            ParameterDB = parameterDB;
            VS_DBItem = item;
            PGroup = group;
            ViewType = viewType;
            group.CommObject = this;
        }

        public ParameterDB ParameterDB { get; }

        public DBItem VS_DBItem { get; }

        public PGroup PGroup { get; }

        public ParameterFlag ViewType { get; }

        /// <summary>
        /// The codec that decodes the view (for matrix views a LowMatrixMenuCodec).
        /// </summary>
        public object MenuCodec { get; set; }

        public override string ToString() => VS_DBItem?.ItemName;
    }
}
