using System.Windows.Forms;

namespace MelbeZo.Splash_Screen
{
    public class SplashScreen : Form
    {
    }
}
