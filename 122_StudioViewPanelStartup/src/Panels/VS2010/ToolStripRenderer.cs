/*
 * Supplies toolstrip renderers that draw no grip and no border and use square corners. The color
 * table uses black at partial alpha, 100 for borders and 50 for selected-button fills, so
 * highlights appear as translucent dark overlays. The second renderer keeps the default
 * professional colours.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Studio.View.Panel.Startup.Panels.VS2010
{
	internal class CustomToolStripColorTable : ProfessionalColorTable
	{
		private Color mMainColor = Color.Black;

		public override Color MenuBorder                  // Menu Border
		{
            get { return Color.FromArgb( 100, mMainColor ); }
		}

        public override Color SeparatorLight
        {
            get { return System.Drawing.Color.FromArgb(50, System.Drawing.Color.LightBlue); }
        }

		public override Color SeparatorDark
		{
			get { return System.Drawing.Color.Transparent; }
		}


		public override Color ButtonSelectedBorder		
		{
			get { return Color.FromArgb( 100, mMainColor ); }
		}

		/// <summary>
		/// Begin, middle and end share one colour, so the selected-button gradient is flat.
		/// </summary>
		public override Color ButtonSelectedGradientBegin
		{
			get { return Color.FromArgb( 50, mMainColor ) ; }
		}

		public override Color ButtonSelectedGradientEnd
		{
			get { return Color.FromArgb( 50, mMainColor ); }
		}

		public override Color ButtonSelectedGradientMiddle
		{
			get { return Color.FromArgb( 50, mMainColor ) ; }
		}
	}

	internal class CustomToolStripRenderer : ToolStripProfessionalRenderer
	{
		/// <summary>
		/// Uses the translucent black table above.
		/// </summary>
		public CustomToolStripRenderer() : base( new CustomToolStripColorTable() )
		{
			RoundedEdges = false;
		}
		/// <summary>
		/// An empty override suppresses the default grip drawing.
		/// </summary>
		protected override void OnRenderGrip( ToolStripGripRenderEventArgs e )
		{ // Render nothing
		}
		
		protected override void OnRenderToolStripBorder( ToolStripRenderEventArgs e )
		{ // Render nothing
		}
	}

	internal class CustomToolStripRenderer2 : ToolStripProfessionalRenderer
	{
		/// <summary>
		/// The parameterless base constructor uses the standard professional color table instead of
		/// the custom one.
		/// </summary>
		public CustomToolStripRenderer2()
		{
			RoundedEdges = false;

		} // CustomToolStripRenderer2

		protected override void OnRenderGrip( ToolStripGripRenderEventArgs e )
		{ // Render nothing
		} // OnRenderGrip

		protected override void OnRenderToolStripBorder( ToolStripRenderEventArgs e )
		{ // Render nothing
		} // OnRenderToolStripBorder

	} // class CustomToolStripRenderer2
}
