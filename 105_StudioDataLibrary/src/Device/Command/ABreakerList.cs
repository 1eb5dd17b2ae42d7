using System.Collections.Generic;
using System.Linq;

namespace Studio.Data.Library.Device.Command
{
    /// <summary>
    /// List of breakers that also carries a status; it starts as NotSupported until a subclass
    /// builds it.
    /// </summary>
    public abstract class ABreakerList : List<ABreakerListItem>, IBreakerList
    {
        #region Abstract functions
        /// <summary>
        /// Builds the list of breaker from the file;
        /// </summary>
        /// <returns>true if success</returns>
        public abstract bool BuildBreakerList();

        /// <summary>
        /// Refresh the state of all the Breakers;
        /// </summary>
        /// <returns></returns>
        public abstract bool RefreshBreakersList();
        #endregion

        #region Methods
        /// <summary>
        /// Open BReaker
        /// </summary>
        /// <param name="breakerID">ID of the Breaker</param>
        /// <returns>Success/Failed/NotSuccessful</returns>
        public abstract int OpenBreaker(int breakerID);

        /// <summary>
        /// Close BReaker
        /// </summary>
        /// <param name="breakerID">ID of the Breaker</param>
        /// <returns>Success/Failed/NotSuccessful</returns>
        public abstract int CloseBreaker(int breakerID);

        /// <summary>
        /// GetBreaker Text 
        /// </summary>
        /// <param name="breakerID">ID of the Breaker</param>
        /// <returns>Text, Empty if not found</returns>
        public abstract string GetBreakerText(int breakerID);
        #endregion

        #region Properties
        /// <summary>
        /// Status of the BreakerList.
        /// </summary>
        public BreakersStatus Status { get; set; }
        #endregion  

        /// <summary>
        /// Constructor
        /// </summary>
        protected ABreakerList()
        {
            this.Status = BreakersStatus.NotSupported;
        }
    }
}
