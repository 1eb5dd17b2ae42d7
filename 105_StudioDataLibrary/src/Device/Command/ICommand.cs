/*
 * Enumerations for breakers: BreakerState is one breaker's position, and BreakersStatus is a
 * breaker list's load outcome, which ABreakerList starts at NotSupported.
 */
using Studio.Data.Library.Common;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Library.Device.Operation;

namespace Studio.Data.Library.Device.Command
{
    #region Breakers

    public enum BreakerState
    {
        Closed,
        Opened,
        Unknown
    };
    public enum BreakersStatus
    {
        NotSupported,
        Connecting,
        Success,
        Canceled,
        Failure,
        NotSuccessful
    };
    #endregion

}
