using System.Drawing;
using Syncfusion.Windows.Forms.Diagram;

namespace MelbeZo.Globals
{
    /// <summary>The free margin of one grid cell around the scheme document, where nothing may be placed.</summary>
    public static class SchemaConst
    {
        public const float MARGIN = 60;

        public static bool IsInMarginBounds(Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme, PointF ptPoint)
        {
            return GetMarginBounds(scheme).Contains(ptPoint);
        }

        public static bool IsInMarginBounds(Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme, RectangleF rBounds)
        {
            return GetMarginBounds(scheme).Contains(rBounds);
        }

        /// <summary>True when the node lies inside the margin bounds.</summary>
        public static bool CheckForMargin(Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme, Node nNode)
        {
            return IsInMarginBounds(scheme, nNode.BoundingRectangle);
        }

        private static RectangleF GetMarginBounds(Syncfusion.Windows.Forms.Diagram.Controls.Diagram scheme)
        {
            return new RectangleF(MARGIN, MARGIN,
                                  scheme.Model.DocumentSize.Width - 2 * MARGIN,
                                  scheme.Model.DocumentSize.Height - 2 * MARGIN);
        }
    }
}
