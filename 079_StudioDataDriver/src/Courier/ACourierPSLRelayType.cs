/*
 * A PSL relay type that owns the collection of its models, built in the constructor, and reports
 * protocol type 1. If building the collection fails, the object is disposed before the exception
 * propagates.
 */
namespace Studio.Data.Driver.Courier
{
    using Studio.Data.Driver.File;

    public class ACourierPSLRelayType : ARelayType
    {
        public ACourierPSLRelayType()
        {
            bool flag = false;
            try
            {
                this.m_pModelsCollection = new ACourierPSLRelayModelCollection(this);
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

        public override int ProtocolType
        {
            get
            {
                return 1;
            }
        }
    }
}
