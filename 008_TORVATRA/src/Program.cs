using System;
using System.Threading;
using System.Windows.Forms;
using TORVATRA.MVP;
using TORVATRA.Properties;
using TORVATRA.Wizard;

namespace TORVATRA
{
    /// <summary>
    /// The program's start: one instance at a time, the wizard with its presenter over the model.
    /// </summary>
    internal static class Program
    {
        [STAThread]
        private static void Main()
        {
            bool createdNew;
            using (Mutex instanceMutex = new Mutex(true, Settings.Default.MutexTORVATRAInstance, out createdNew))
            {
                if (!createdNew)
                {
                    return;
                }

                Application.EnableVisualStyles();
                Application.SetCompatibleTextRenderingDefault(false);
                TORVATRAWizardPresenter presenter = new TORVATRAWizardPresenter(TORVATRAModel.Instance(), new TORVATRAWizard());
                presenter.StartView();
            }
        }
    }
}
