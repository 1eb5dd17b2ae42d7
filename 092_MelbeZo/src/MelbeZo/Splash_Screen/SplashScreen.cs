using System.Drawing;
using System.Windows.Forms;

namespace MelbeZo.Splash_Screen
{
    /// <summary>The start picture, shown centred without a frame while the program loads.</summary>
    public class SplashScreen : Form
    {
        public SplashScreen()
        {
            Image image = Properties.Resources.FennoZa_P746_Splash_Screen;
            FormBorderStyle = FormBorderStyle.None;
            StartPosition = FormStartPosition.CenterScreen;
            ShowInTaskbar = false;
            BackgroundImage = image;
            ClientSize = image != null ? image.Size : new Size(400, 240);
        }
    }
}
