/*
 * Specializes ParallelConnectionProxyFactory so that DataParallelConnection elements produce a
 * CourierParallelConnectionProxy. The key this factory reports is the base key with ",1" appended.
 */
using Studio.Data.Library;
using Studio.Data.Library.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration.Connection;

namespace Studio.Data.Driver.Courier
{
	public class CourierParallelConnectionProxyFactory : ParallelConnectionProxyFactory
    {
        /////////////////////////////////////////////////////////////////
        #region PUBLIC CONSTRUCTOR(s)
        /////////////////////////////////////////////////////////////////

        public CourierParallelConnectionProxyFactory()
        {
        }

        /////////////////////////////////////////////////////////////////
        #endregion
        #region PUBLIC MEMBER FUNCTION(s)
        /////////////////////////////////////////////////////////////////

        #region Methods

        /// <summary>
        /// Create the element proxy for the given element
        /// </summary>
        /// <param name="element">the element from which we want to get the proxy</param>
        /// <returns>the resulting proxy</returns>
        public override IElementProxy Create(IElement element)
        {
            // For an element of another type, or a null element, the as cast gives null. This
            // override then returns null without calling the base Create.
            DataParallelConnection connectionFolder = element as DataParallelConnection;
            if (connectionFolder != null)
            {
                return new CourierParallelConnectionProxy(connectionFolder);
            }

            return null;
        }

        #endregion
        #region Properties

        /// <summary>
        /// Gets the supported element type
        /// </summary>
        public override string SupportedType
        {
            // Extends the inherited key rather than replacing it. For example, a base value "T"
            // yields "T,1", so this factory's key differs from the parallel base factory's.
            get { return string.Format("{0},1", base.SupportedType); }
        }
        #endregion

        /////////////////////////////////////////////////////////////////
        #endregion
        #region PRIVATE MEMBER FUNCTION(s)
        /////////////////////////////////////////////////////////////////
        #endregion
    }
}
