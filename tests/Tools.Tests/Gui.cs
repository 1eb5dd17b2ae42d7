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
        /// <summary>
        /// A window to wait for and what to do with it.
        /// </summary>
        public class Step
        {
            public Func<Form, bool> Match;
            public Action<Form> Act;
        }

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

        public static Step When<T>(Func<T, bool> condition, Action<T> act) where T : Form
        {
            return new Step { Match = f => f is T && condition((T)f), Act = f => act((T)f) };
        }

        public static Step When<T>(Action<T> act) where T : Form
        {
            return When<T>(f => true, act);
        }

        /// <summary>
        /// The file dialog is answered with the path, the message box that follows with OK.
        /// </summary>
        public static Step[] SaveDialog(string path)
        {
            return new[]
            {
                When<Form>(f => f.GetType().Name == "DialogForm", dialog =>
                {
                    Find<ComboBox>(dialog, c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = path;
                    Find<Button>(dialog, b => b.Text == "Save").PerformClick();
                }),
                When<Form>(f => f.GetType().Name == "MessageBoxForm", box => box.Close())
            };
        }

        /// <summary>
        /// Takes the steps in order, each once its window is shown (the modal dialogs the program
        /// opens meanwhile run their own loops). The actions run from the message loop.
        /// </summary>
        public static void Answer(params Step[] steps)
        {
            int next = 0;
            Timer timer = new Timer { Interval = 100 };
            timer.Tick += (sender, e) =>
            {
                Form form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && steps[next].Match(f));
                if (form == null)
                    return;
                Action<Form> act = steps[next++].Act;
                if (next == steps.Length)
                {
                    timer.Stop();
                    timer.Dispose();
                }
                form.BeginInvoke(act, form);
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
