/*
 * Keeps a list of breakers in step with a device reached through the ACourierFileDll native
 * bridge. BuildBreakerList and RefreshBreakersList first clear the list and map the bridge's
 * breaker status into Status. Only if that status is recognised do they ask the bridge for the
 * breaker IDs and fetch each breaker's text. OpenBreaker and CloseBreaker send the command for one
 * ID and then re-read that breaker's text into the matching item, so the list must be built first
 * for that text to be refreshed.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.InteropServices;

using Studio.Data.Driver.Courier;
using Studio.Data.Library.Device.Command;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Items are ABreakerListItem entries holding an ID and its text, and the list is emptied
    /// before every build or refresh.
    /// </summary>
    [DefaultMemberAttribute("Item")]
    public class ACourierBreakerList : ABreakerList
    {
        /// <summary>
        /// Updates only the first item whose ID matches. It returns false and changes nothing when
        /// the ID is not in the list, for example before any build.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        private bool UpdateBreakerText(int breakerID)
        {
            foreach (ABreakerListItem item in this)
            {
                if (item.ID == breakerID)
                {
                    item.Text = this.GetBreakerText(breakerID);
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Clears the list before querying, so after any failure the list stays empty. A positive
        /// bridge value gives Ok, 0 gives EnergizedSourceSide and -1 gives EnergizedLoadSide. Any
        /// other value, such as -2, returns false and leaves Status as it was.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        private bool CheckBreakers(int load)
        {
            bool retval = true;
            this.Clear();

            try
            {
                int status = ACourierFileDll.CourierGetBreakersStatus(load);

                if (status > 0)
                {
                    this.Status = BreakersStatus.Ok;
                }
                else if (0 == status)
                {
                    this.Status = BreakersStatus.EnergizedSourceSide;
                }
                else if (-1 == status)
                {
                    this.Status = BreakersStatus.EnergizedLoadSide;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception ex)
            {
                // An exception from the bridge is written to the debug output and reported as
                // false.
                Debug.WriteLine($"{nameof(Studio)}::{nameof(Data)}::{nameof(Driver)}::{nameof(Courier)}::{nameof(ACourierBreakerList)}::{nameof(CheckBreakers)}(): " +
                    $"{nameof(ACourierFileDll)}::{nameof(ACourierFileDll.CourierGetBreakersStatus)}() throws an exception");

                Debug.WriteLine($"{nameof(Studio)}::{nameof(Data)}::{nameof(Driver)}::{nameof(Courier)}::{nameof(ACourierBreakerList)}::{nameof(CheckBreakers)}(): {ex.Message}");
                return false;
            }

            // retval is never changed, so reaching this line always yields true.
            return ((this.Status == BreakersStatus.Ok) || retval);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool BuildBreakerList()
        {
            bool retval = this.CheckBreakers(1);
            if (retval)
            {
                retval = this.GetBreakers();
            }
            return retval;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool RefreshBreakersList()
        {
            bool retval = this.CheckBreakers(0);

            if (retval)
            {
                retval = this.GetBreakers();
            }
            return retval;
        }

        /// <summary>
        /// Fills the list with the breakers the device reports, each with its text.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        private unsafe bool GetBreakers()
        {
            CourierBreakerList breakerList = new CourierBreakerList();
            // A nonzero return from the bridge means failure, and the list is left as it was,
            // which after CheckBreakers is empty.
            if (ACourierFileDll.CourierGetBreakerList(&breakerList) != 0)
            {
                return false;
            }
            for (int i = 0; i < breakerList.count; i++)
            {
                ABreakerListItem item = new ABreakerListItem();
                item.ID = breakerList.ids[i];
                item.Text = this.GetBreakerText(item.ID);
                this.Add(item);
            }
            // Frees the bridge-held ID storage only after every ID has been copied into a list
            // item.
            ACourierFileDll.CourierReleaseBreakerListItems(&breakerList);
            return true;
        }

        /// <summary>
        /// Opens (true) or closes (false) a breaker; returns the bridge's result and reads the
        /// breaker's text again.
        /// </summary>
        private unsafe int OperateBreaker(int breakerID, bool open)
        {
            int progress = 0;
            // The progress value written by the bridge is not used, and the text is re-read
            // whatever the result.
            int result = open ? ACourierFileDll.CourierOpenBreakerByID(breakerID, &progress)
                              : ACourierFileDll.CourierCloseBreakerByID(breakerID, &progress);
            this.UpdateBreakerText(breakerID);
            return result;
        }

        public override int OpenBreaker(int breakerID)
        {
            return this.OperateBreaker(breakerID, true);
        }

        public override int CloseBreaker(int breakerID)
        {
            return this.OperateBreaker(breakerID, false);
        }

        public override unsafe string GetBreakerText(int breakerID)
        {
            char* breakerText = Studio.Data.Driver.Courier.ACourierFileDll.CourierBreakerTextByID(breakerID);
            // A null pointer logs the bridge's last error text and yields an empty string.
            // Otherwise new string reads characters up to the terminating null.
            if (IntPtr.Zero == (IntPtr)breakerText)
            {
                Debug.WriteLine($"{nameof(Studio)}::{nameof(Data)}::{nameof(Driver)}::{nameof(Courier)}::{nameof(ACourierBreakerList)}::{nameof(GetBreakerText)}(): " +
                    $"{nameof(ACourierFileDll.CourierBreakerTextByID)}() failed: breakerText is null.");

                Debug.WriteLine($"{nameof(Studio)}::{nameof(Data)}::{nameof(Driver)}::{nameof(Courier)}::{nameof(ACourierBreakerList)}::{nameof(GetBreakerText)}(): " +
                    $"{new string(Studio.Data.Driver.Courier.ACourierFileDll.CFWGetLastError())}");
                return string.Empty;
            }
            return new string(breakerText);
        }
    }
}
