using System.Windows.Forms;

namespace Studio.View.Controls
{
    /// <summary>
    /// The professional tool strip look with square edges and no border line.
    /// </summary>
    public class RoundLessToolStripRenderer : ToolStripProfessionalRenderer
    {
        public RoundLessToolStripRenderer()
        {
            RoundedEdges = false;
        }

        protected override void OnRenderToolStripBorder(ToolStripRenderEventArgs e)
        {
        }
    }
}
