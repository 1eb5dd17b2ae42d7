using System.Collections.Generic;

namespace DataModel.G5.Matrix
{
    public class BlockMatrix : LowMatrix
    {
        /// <summary>
        /// Upper limit of simultaneous outputs for a blocking matrix.
        /// </summary>
        public static readonly int MAX_SIMULTANEOUS_OUTPUTS = 32;

        public ChannelList Channels { get; set; }

        public List<Channel> BlockableChannels { get; } = new List<Channel>();
        
        public List<Parameter> OmcItems { get; } = new List<Parameter>();

        /// <summary>
        /// Contains pairs of elements representing block connections.
        /// Item1 is the index of the input, Item2 is the index of the output
        /// </summary>
        public List<System.Tuple<int, int>> Connections { get; } = new List<System.Tuple<int, int>>();

        public Parameter BlockStages { get; set; }

        public int ChannelsInUse { get; set; }
    }
}
