/*
 * Dialog base for print settings, centred on screen and shown modally over the first open form, so
 * at least one form must be open.
 */
using System.Windows.Forms;

namespace Melrovex.Print.Document
{
    public class BasePrintConfigurator : Form, IPrintConfigurator
    {
        protected BasePrintConfigurator()
        {
            MaximizeBox = false;
            MaximizeBox = false;
            StartPosition = FormStartPosition.CenterScreen;
        }
        
        public void ShowConfigurator()
        {
            ShowDialog(Application.OpenForms[0]);
        }
    }
}
