using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    /// <summary>
    /// Method for <ref>UserControl</ref>.
    /// </summary>
    public class UserControl : System.Windows.Forms.Panel
    {
        /// <summary>
        /// Rebuilds the panel as a vertical list in the current control order: each control gets
        /// one 20-pixel row, a name, a tab index and a fixed size.
        /// </summary>
        public void SetControlsInPanel()
        {
            IEnumerator cs = this.Controls.GetEnumerator();
            int count = this.Controls.Count;
            cs.Reset();
            // List the controls.
            Queue<Control> controlQueue = new Queue<Control>();
            while (cs.MoveNext())
            {
                // Copy every control out before clearing, since Clear empties the collection being
                // enumerated.
                controlQueue.Enqueue((Control)cs.Current);
            }
            // Clear control panel.
            this.Controls.Clear();
            // Set position to controls.
            for (int i = 0; i < count; i++)
            {
                Control c = controlQueue.Dequeue();
                // Radio buttons and check boxes sit 10 pixels further right than other controls so
                // they read as indented.
                if (c is RadioButton || c is CheckBox)
                {
                    // Set location for radios buttons and checks box.
                    c.Location = new System.Drawing.Point(20, 20 + (i * 20));
                }
                else
                {
                    // Set default location.
                    c.Location = new System.Drawing.Point(10, 20 + (i * 20));
                }
                // Set rand name.
                StringBuilder sb = new StringBuilder();
                sb.Append("label");
                // Names follow position, not type, so the control at index 3 becomes "label3" even
                // when it is a check box.
                sb.Append(i);
                c.Name = sb.ToString();
                // Set rank number.
                c.TabIndex = i + 1;
                // Set control size.
                c.Size = new Size(710, 18);
                // Add control to control panel.
                this.Controls.Add(c);
            }
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.ResumeLayout(false);

        }
    }
}
