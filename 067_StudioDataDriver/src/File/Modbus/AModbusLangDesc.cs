/*
 * A language descriptor for Modbus relay models. Its header text is always empty, and its data
 * model supplier is looked up through AModbusFile using the names of its parent and grandparent
 * objects.
 */
using Studio.Data.Driver.File;
using Studio.Globalization;

namespace Studio.Data.Driver.File.Modbus
{
    public class AModbusLangDesc : ALangDesc
    {
        public AModbusLangDesc(ARelayModel pParent)
            : base(pParent)
        {
        }

        #region Overridable methods

        /// <summary>
        /// The settings file header of this protocol carries no language text.
        /// </summary>
        public override string HeaderDescription
        {
            get
            {
                return string.Empty;
            }
        }

        public override string DataModelSupplier
        {
            get
            {
                string strSupplier = string.Empty;

                // Every link must exist and have a non-empty name. Otherwise the getter returns an
                // empty string without calling AModbusFile.
                if ((null != Parent) && (!string.IsNullOrEmpty(Parent.Name)) &&
                    (null != Parent.Parent) && (!string.IsNullOrEmpty(Parent.Parent.Name)))
                {

                    string strModelName = Parent.Parent.Name;
                    string strTypeName = Parent.Name;

                    // The grandparent's name is passed first and the parent's name second.
                    strSupplier = AModbusFile.GetDataModelSupplierName(strModelName, strTypeName);
                }

                return strSupplier;
            }
        }

        #endregion
    }
}
