using System;
using System.Windows.Forms;

using Syncfusion.Windows.Forms.Diagram;

namespace Syncfusion.Windows.Forms.Diagram.ToolBox
{
    /// <summary>
    /// Enum that defines the Cell type of Feeder group
    /// </summary>
    internal enum teFdrGrpType
    {
        /// <summary>
        /// Feeder group without Isolator
        /// </summary>
        FDR_GRP_WITHOUT_ISOLATOR,
        
        /// <summary>
        /// Feeder group with single Isolator
        /// </summary>
        FDR_GRP_WITH_SINGLE_ISOLATOR,

        /// <summary>
        /// Feeder group with double Isolator
        /// </summary>
        FDR_GRP_WITH_DOUBLE_ISOLATOR
    }

    /// <summary>
    /// Enumeration that defines the type of feeder in a feeder group
    /// </summary>
    internal enum teFdrType
    {
        /// <summary>
        /// Normal feeder
        /// </summary>
        NORMAL,

        /// <summary>
        /// Inverted feeder
        /// </summary>
        INVERTED
    }

    /// <summary>
    /// The enum defines the Busbar type.
    /// </summary>
    internal enum teBbType
    {
        /// <summary>
        /// Indicates Left Busbar
        /// </summary>
        BbLeft,

        /// <summary>
        /// Indicates Right Busbar
        /// </summary>
        BbRight
    }
}
