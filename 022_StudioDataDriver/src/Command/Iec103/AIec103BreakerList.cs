/*
 * Supplies the breaker list that AIec103CommandControl passes to its base. Every operation is a
 * fixed stub: building and refreshing report success, open and close return 0, and breaker text is
 * empty.
 */
using System.Reflection;
using Studio.Data.Library.Device.Command;
using System.Runtime.InteropServices;
using Melrovex.Globalization;

namespace Studio.Data.Driver.Command.Iec103
{
    [DefaultMember("Item")]
    public class AIec103BreakerList : ABreakerList
    {
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool BuildBreakerList()
        {
            return true;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool RefreshBreakersList()
        {
            return true;
        }


        /// <summary>
        /// breakerID is not read, so every ID gives 0, and so does CloseBreaker below.
        /// </summary>
        public override int OpenBreaker(int breakerID)
        {
            return 0;
        }


        public override int CloseBreaker(int breakerID)
        {
            return 0;
        }

        public override string GetBreakerText(int breakerID)
        {
            return string.Empty;
        }
    }



}
