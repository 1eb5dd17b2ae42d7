using System;
using TORVATRA.Driver.Common;

namespace TORVATRA.Driver.Workers.RemoteAccess.Strategy
{
    /// <summary>
    /// Access counts as granted when TORVATRABox can be constructed; the path is not used.
    /// </summary>
    public class RemoteAccessBOXStrategy : RemoteAccessCommonStrategy
    {
        public override bool CheckAccess(string path)
        {
            try
            {
                new TORVATRABox();
            }
            catch (Exception ex)
            {
                return ProcessExceptions(ex);
            }
            return true;
        }
    }
}
