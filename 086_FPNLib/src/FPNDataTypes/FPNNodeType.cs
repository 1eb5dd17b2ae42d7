/*
 * Lists the kinds of SCL nodes the library tells apart; each member except Unknown carries a
 * DescriptionAttribute whose text GetDescription returns in place of the member name.
 */
using System.Windows;
using System.ComponentModel;
using System.Xml.Schema;

using FPNDataTypes;


namespace FPNDataTypes
{
    public enum FPNNodeType
    {
        Unknown = 0,

        [Description("LN")]
        LN = 1,

        [Description("DO")]
        DO = 2,

        [Description("DA")]
        DA = 3,

        [Description("DOI")]
        DOI = 4,

        /// <summary>
        /// The description differs from the member name here, so GetDescription returns "LDevice"
        /// for LD.
        /// </summary>
        [Description("LDevice")]
        LD = 5,

        [Description("DOType")]
        DOType = 6,

        [Description("IED")]
        IED = 7,

        [Description("DAI")]
        DAI = 8,

        [Description("SDI")]
        SDI = 9,

        [Description("BDA")]
        BDA = 10,

        [Description("SDO")]
        SDO = 11,

        [Description("DataSet")]
        DataSet = 12,

        [Description("RCB")]
        RCB = 13,

        [Description("GCB")]
        GCB = 14,
    }
}
