using System.Windows.Forms;

namespace IEC61850_IED_Configurator
{
    /// <summary>
    /// The configurator's table layout panel: double-buffered, so the many rows of the editor's panels
    /// don't flicker while they are laid out.
    /// </summary>
    public class gTLP : TableLayoutPanel
    {
        public gTLP()
        {
            DoubleBuffered = true;
        }
    }
}
