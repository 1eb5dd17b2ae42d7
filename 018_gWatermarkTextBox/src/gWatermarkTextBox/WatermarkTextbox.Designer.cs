using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;

namespace gWatermarkTextBox
{
    [DesignerGenerated]
    public partial class WatermarkTextbox
    {
        private System.ComponentModel.IContainer components;
        private bool _focusSelect;
        private string m_Watermark_text;
        private System.Drawing.Color m_Watermark_forecolor;
        private System.Drawing.FontStyle m_Watermark_style;
        private bool m_Clear_watermark_on_focus;

        [global::System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        [global::System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }

        public WatermarkTextbox()
        {
            _focusSelect = true;
            m_Watermark_text = string.Empty;
            m_Watermark_forecolor = System.Drawing.SystemColors.GrayText;
            m_Watermark_style = System.Drawing.FontStyle.Regular;
            m_Clear_watermark_on_focus = true;
            InitializeComponent();
        }
    }
}
