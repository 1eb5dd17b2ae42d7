/*
 * Specializes SerialConnectionProxyFactory so that DataSerialConnection elements produce a
 * CourierSerialConnectionProxy. The key this factory reports is the base key with ",1" appended.
 * Create and SupportedType are its only members; every other region in the class is empty.
 */
using Studio.Data.Library;
using Studio.Data.Library.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration.Connection;

namespace Studio.Data.Driver.Courier
{
	/// <summary>
	/// Derives from the serial factory, so anything this class does not override keeps the base
	/// behaviour.
	/// </summary>
	public class CourierSerialConnectionProxyFactory : SerialConnectionProxyFactory
    {
        /////////////////////////////////////////////////////////////////
        #region PUBLIC CONSTRUCTOR(s)
        /////////////////////////////////////////////////////////////////

        public CourierSerialConnectionProxyFactory()
        {
        }

        /////////////////////////////////////////////////////////////////
        #endregion
        #region PUBLIC IElementProxyFactory MEMBER FUNCTION(s)
        /////////////////////////////////////////////////////////////////

        #region Methods

        /// <summary>
        /// Create the element proxy for the given element
        /// </summary>
        /// <param name="element">the element from which we want to get the proxy</param>
        /// <returns>the resulting proxy</returns>
        public override IElementProxy Create(IElement element)
        {
            // The as test yields null for an element of another type and for a null element. Only
            // a DataSerialConnection reaches the proxy constructor.
            DataSerialConnection connectionFolder = element as DataSerialConnection;
            if (connectionFolder != null)
            {
                return new CourierSerialConnectionProxy(connectionFolder);
            }

            // Unmatched elements get null here; the base factory's Create is not called as a
            // fallback.
            return null;
        }

        #endregion
        #region Properties

        /// <summary>
        /// Gets the supported element type
        /// </summary>
        public override string SupportedType
        {
            // Builds on the inherited key. For example, a base value "T" becomes "T,1", so this
            // factory's key differs from that of the serial base factory.
            get { return string.Format("{0},1", base.SupportedType); }
        }
        #endregion

        /////////////////////////////////////////////////////////////////
        #endregion
        #region PRIVATE MEMBER FUNCTION(s)
        /////////////////////////////////////////////////////////////////
		#endregion
        #region PRIVATE MEMBER VARIABLE(s) - READ ONLY VARIABLE(s)
        /////////////////////////////////////////////////////////////////

        #region Variables

        #endregion
        #region Methods
        #endregion

        /////////////////////////////////////////////////////////////////
        #endregion
        #region PRIVATE DATA MEMBER VARIABLE(s) - REGULAR VARIABLE(s)
        /////////////////////////////////////////////////////////////////

        #region Variables        
        #endregion

        /////////////////////////////////////////////////////////////////
        #endregion
        #region STATIC CONSTANT DATA MEMBER(s)
        /////////////////////////////////////////////////////////////////

        #region Constants
        #endregion

        /////////////////////////////////////////////////////////////////
        #endregion
        #region EVENTS
        /////////////////////////////////////////////////////////////////
        #endregion
        #region ENUMERATION(s)
        /////////////////////////////////////////////////////////////////
        #endregion
    }
}
