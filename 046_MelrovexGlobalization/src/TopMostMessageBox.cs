using System.Windows.Forms;

namespace Melrovex.Globalization
{
    /// <summary>
    /// Message box always launched for the top most form.
    /// </summary>
    static class TopMostMessageBox
    {
        /// <summary>
        /// Show a message box always visible on the top most form.
        /// </summary>
        /// <param name="message">Message to show.</param>
        /// <param name="title">Title of the window.</param>
        /// <param name="buttons">The buttons to be displayed.</param>
        /// <param name="icon">The icon to be displayed.</param>
        /// <returns>Dialog result of the window.</returns>
        public static DialogResult Show(string message, string title, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            // The temporary owner form is shown, focused and made topmost so the message box opens
            // above other windows. The using block disposes the form once the box closes. Returns
            // the button the user pressed.
            DialogResult MyDialogResult = DialogResult.None;

            // Create a temporary form to be used as parent of the message box.
            // The temporary form size will be 1x1 with no title.
            using (Form TopMostForm = new Form())
            {
                // Set the size of the temporary form.
                TopMostForm.Size = new System.Drawing.Size(1, 1);

                // Set the start position of the temporary form. Set manual for more controls.
                TopMostForm.StartPosition = FormStartPosition.Manual;


                // Set the location of the temporary form.
                // The form will be set in the left bottom of the virtual screen.
                // So, the form will be invisible because form size is 1 and out of bounds.
                System.Drawing.Rectangle screenLeftTop = SystemInformation.VirtualScreen;
                TopMostForm.Location = new System.Drawing.Point(screenLeftTop.Bottom + 10, screenLeftTop.Right + 10);

                // Show the form.
                // ShowInTaskbar needs to be set in visible form, not working.
                TopMostForm.ShowInTaskbar = false;
                // Show must come before Focus, BringToFront and TopMost, which act on a visible
                // window.
                TopMostForm.Show();

                // Set the Focus on the form and bring it to top most.
                // Though, the form is invisible, setting focus is needed for click functionality.
                TopMostForm.Focus();
                TopMostForm.BringToFront();
                TopMostForm.TopMost = true;

                // Set the top most form as a parent of the message box.
                MyDialogResult = MessageBox.Show(TopMostForm, message, title, buttons, icon);
            }

            return MyDialogResult;
        }
    }
}
