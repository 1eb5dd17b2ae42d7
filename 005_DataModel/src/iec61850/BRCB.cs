/*
 * Concrete RCB type that adds no members of its own.
 */
namespace DataModel.iec61850
{
    public class BRCB : RCB
    {
        #region Constructors

        public BRCB() { }

        #endregion
    }
}
