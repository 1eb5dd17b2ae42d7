using System.Collections.Generic;

namespace DataModel.Logic
{
    /// <summary>
    /// One logic block consisting of an output mask and multiple logical gate info as functional blocks.
    /// </summary>
    public class LogicBlock
    {
        public int BlockNro { get; set; }
        /// <summary>
        /// Always returns true; null and duplicate blocks are accepted.
        /// </summary>
        public bool AddFunctionBlock(FunctionBlock fb)
        {
            m_FunctionBlocks.Add(fb);
            return true;
        }
        protected List<FunctionBlock> m_FunctionBlocks = new List<FunctionBlock>();
        public List<FunctionBlock> FunctionBlocks { get { return m_FunctionBlocks; } }
        /// <summary>
        /// The initial mask holds four zero ints, the same as FunctionBlock.OutputMask.
        /// </summary>
        public G5.Logic.BitMaskExtended OutputInvertMask { get; set; } = new G5.Logic.BitMaskExtended(new int[4]);
    }
}
