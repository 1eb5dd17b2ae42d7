/*
 * Fills the diagram toolbox with three symbol palettes (busbars, tie groups and feeder groups),
 * each built by its own builder object. Language changes are relayed to the builders that handle
 * them. TB_CONSTS holds the sizes and font settings shared by the symbols.
 */
using System;
using Syncfusion.Windows.Forms.Diagram;
using Syncfusion.Windows.Forms.Diagram.Controls;
using System.Drawing;

using MelbeZo.Globals;

namespace Syncfusion.Windows.Forms.Diagram.ToolBox
{
    /// <summary>
    /// The SizeF and PointF entries are static fields rather than const, so any code can reassign
    /// them and later readers see the new value.
    /// </summary>
    public class TB_CONSTS
    {
        public static System.Drawing.SizeF SIZE_CB_NAME_NODE        = new System.Drawing.SizeF(47, 30);
        public static System.Drawing.SizeF SIZE_CT_NAME_NODE        = new System.Drawing.SizeF(47, 20);
        public static System.Drawing.SizeF SIZE_FEEDER_NAME_NODE    = new System.Drawing.SizeF(60, 20);
        public static System.Drawing.SizeF SIZE_TIE_GRP_NAME_NODE   = new System.Drawing.SizeF(60, 20);
        public static System.Drawing.SizeF SIZE_ISOLATOR_NAME_NODE  = new System.Drawing.SizeF(47, 45);
        public static System.Drawing.PointF PT_DUMMY                = new System.Drawing.PointF();
        /// <summary>
        /// Four default points, each (0, 0).
        /// </summary>
        public static System.Drawing.PointF[] PT_LIST_DUMMY         = new System.Drawing.PointF[4];

        public const int LINE_WIDTH                         = 2;
        public const string FONT_NAME                       = "Arial";
        public const int FONT_SIZE                          = 7;
        public const bool FONT_BOLD                         = true;
    }

    public class TB
    {
        /// <summary>
        /// Each builder is created once with the TB instance and reused, so LoadToolBoxSymbols and
        /// Changelanguage act on the same objects.
        /// </summary>
        private TB_FDR_GRP gTbFdrGrp = new TB_FDR_GRP();
        private TB_BB_GRP gTbBbGrp = new TB_BB_GRP();
        private TB_BUSBAR gTbBusbar = new TB_BUSBAR();

        /// <summary>
        /// Builds a fresh palette for each builder and adds them in the order busbar, tie group,
        /// feeder group. Each call adds three more palettes to the bar.
        /// </summary>
        public void LoadToolBoxSymbols(PaletteGroupBar toolBox)
        {
            SymbolPalette spBb = new SymbolPalette();
            SymbolPalette spTieGrp = new SymbolPalette();
            SymbolPalette spFdrGrp = new SymbolPalette();

            double lefttime = DateTime.Now.TimeOfDay.TotalMilliseconds;

            gTbBusbar.CreateBusbarToolBox(spBb);
            toolBox.AddPalette(spBb);

            gTbBbGrp.CreateBusbarGrpToolBox(spTieGrp);
            toolBox.AddPalette(spTieGrp);

            gTbFdrGrp.CreateFeederGroupToolBox(spFdrGrp);
            toolBox.AddPalette(spFdrGrp);

            double righttime = DateTime.Now.TimeOfDay.TotalMilliseconds;
        }
        /// <summary>
        /// Only the tie group and feeder group builders are refreshed; the busbar palette stays as
        /// it was built.
        /// </summary>
        public void Changelanguage()
        {
            gTbBbGrp.ChangeLanguage();
            gTbFdrGrp.ChangeLanguage();
        }
    }

}
