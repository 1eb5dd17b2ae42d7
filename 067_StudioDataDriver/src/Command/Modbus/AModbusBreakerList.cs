using Studio.Data.Library.Device.Command;

namespace Studio.Data.Driver.Command.Modbus
{
    /// <summary>
    /// Breaker list of the command control. The Modbus bridge has no breaker list: breakers are
    /// operated through the commands of the breaker command group, so the list stays empty and
    /// its status is NotSupported.
    /// </summary>
    public class AModbusBreakerList : ABreakerList
    {
        public override bool BuildBreakerList()
        {
            Clear();
            return true;
        }

        public override bool RefreshBreakersList()
        {
            return true;
        }

        public override int OpenBreaker(int breakerID)
        {
            return -1;
        }

        public override int CloseBreaker(int breakerID)
        {
            return -1;
        }

        public override string GetBreakerText(int breakerID)
        {
            return string.Empty;
        }
    }
}
