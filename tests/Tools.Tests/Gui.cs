using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace Tools.Tests
{
    /// <summary>
    /// Drives the programs' windows in the test's process: finds their controls and answers the
    /// modal dialogs they open.
    /// </summary>
    static class Gui
    {
        public static T Find<T>(Control parent, Func<T, bool> match = null) where T : Control
        {
            return All<T>(parent).First(c => match == null || match(c));
        }

        public static IEnumerable<T> All<T>(Control parent) where T : Control
        {
            foreach (Control child in parent.Controls)
            {
                if (child is T)
                    yield return (T)child;
                foreach (T grandChild in All<T>(child))
                    yield return grandChild;
            }
        }

        /// <summary>
        /// Once a form of the type is shown (a modal dialog running its own loop), answer acts on
        /// it.
        /// </summary>
        public static void WhenShown<T>(Action<T> answer) where T : Form
        {
            Timer timer = new Timer { Interval = 100 };
            timer.Tick += (sender, e) =>
            {
                T form = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible);
                if (form == null)
                    return;
                timer.Stop();
                timer.Dispose();
                answer(form);
            };
            timer.Start();
        }

        /// <summary>
        /// The click of a grid cell, as the user's mouse gives it.
        /// </summary>
        public static void ClickCell(DataGridView grid, int column, int row)
        {
            typeof(DataGridView).GetMethod("OnCellClick", BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(grid, new object[] { new DataGridViewCellEventArgs(column, row) });
        }
    }
}
