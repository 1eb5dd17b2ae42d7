/*
 * Holds either an LN or an LN0, depending on which constructor ran, and IdLN0 reports which one is
 * set.
 */
namespace SclMng.Core
{
    public class LNX
    {
        private LN Ln;
        private LN0 Ln0;
        private bool IsLN0_;

        public bool IdLN0
        {  get{ return IsLN0_; } }

        public LNX(LN ln)
        {
            Ln = ln;
            Ln0 = null;
            IsLN0_ = false;
        }

        public LNX(LN0 ln0)
        {
            Ln = null;
            Ln0 = ln0;
            IsLN0_ = true;
        }
    }
}
