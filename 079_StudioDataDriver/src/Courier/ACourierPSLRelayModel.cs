/*
 * A PSL relay model whose ID is the index under which the bridge listed it, and which owns the
 * language collection it creates in its constructor. If building that collection throws, the
 * finally disposes the half-built object before the exception leaves.
 */
namespace Studio.Data.Driver.Courier
{
    using Studio.Data.Driver.File;

    public class ACourierPSLRelayModel : ARelayModel
    {
        protected int m_nID;

        public ACourierPSLRelayModel(ARelayType pParent) : base(pParent)
        {
            bool flag = false;
            try
            {
                this.m_pLanguagesCollection = new ACourierPSLLangDescCollection(this);
                flag = true;
            }
            finally
            {
                if (!flag)
                {
                    base.Dispose(true);
                }
            }
        }

        public int ID
        {
            get
            {
                return this.m_nID;
            }
            set
            {
                this.m_nID = value;
            }
        }
    }
}
