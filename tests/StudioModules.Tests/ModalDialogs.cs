using System;
using System.Linq;
using System.Windows.Forms;

/// <summary>
/// The modal-dialog answerer of the module tests (compiled into StudioModules.Tests and
/// SystemsModule.Tests).
/// </summary>
internal static class ModalDialogs
{
    /// <summary>
    /// Runs body while a timer created on this (UI) thread answers the topmost modal dialog:
    /// answer gets it first (posted, so a dialog it opens does not stop the timer); a dialog
    /// still open two seconds later is closed.
    /// </summary>
    public static void WithModalAnswer(Action<Form> answer, Action body)
    {
        int ticks = 0;
        using (Timer timer = new Timer { Interval = 100 })
        {
            timer.Tick += (sender, e) =>
            {
                Form form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
                if (form == null)
                    return;
                ticks++;
                if (ticks % 20 == 0)
                    form.Close();
                else
                    form.BeginInvoke((Action)(() => answer(form)));
            };
            timer.Start();
            try
            {
                body();
            }
            finally
            {
                timer.Stop();
            }
        }
    }
}
