/*
 * Callback for user choices: a message and a button set in, a DialogResult out.
 */
using System.Windows.Forms;
using Studio.Data.Facade;

namespace Studio.Data.Facade.TemplatePropagatation
{
    public delegate DialogResult WaitForUserChoiceDelegate(string msg, BackgroundChoiceButtons buutons, bool suppressMessage = false);
}
