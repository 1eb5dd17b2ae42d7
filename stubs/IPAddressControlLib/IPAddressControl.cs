// Stand-in for the WinForms IP address box IPAddressControlLib.IPAddressControl (outside code, not
// served): four number fields of 0..255 separated by dots; Text gives and takes "a.b.c.d" (empty fields
// stay empty). Only the members the callers use.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace IPAddressControlLib
{
    public class IPAddressControl : UserControl
    {
        private readonly TextBox[] m_Fields = new TextBox[4];
        private bool m_bReadOnly;

        public IPAddressControl()
        {
            FlowLayoutPanel panel = new FlowLayoutPanel();
            panel.Dock = DockStyle.Fill;
            panel.WrapContents = false;
            panel.Margin = Padding.Empty;
            for (int i = 0; i < 4; i++)
            {
                TextBox tb = new TextBox();
                tb.Width = 32;
                tb.MaxLength = 3;
                tb.TextAlign = HorizontalAlignment.Center;
                tb.Margin = new Padding(0);
                tb.KeyPress += field_KeyPress;
                tb.TextChanged += (s, e) => OnTextChanged(EventArgs.Empty);
                m_Fields[i] = tb;
                panel.Controls.Add(tb);
                if (i < 3)
                {
                    Label dot = new Label();
                    dot.Text = ".";
                    dot.AutoSize = true;
                    dot.Margin = new Padding(0, 3, 0, 0);
                    panel.Controls.Add(dot);
                }
            }
            Controls.Add(panel);
            Size = new Size(150, 22);
        }

        /// <summary>digits only; a dot moves on to the next field</summary>
        private void field_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (char.IsControl(e.KeyChar))
            {
                return;
            }
            if (e.KeyChar == '.')
            {
                int i = Array.IndexOf(m_Fields, sender);
                if (i < 3) { m_Fields[i + 1].Focus(); }
                e.Handled = true;
                return;
            }
            e.Handled = !char.IsDigit(e.KeyChar);
        }

        public bool ReadOnly
        {
            get { return m_bReadOnly; }
            set
            {
                m_bReadOnly = value;
                foreach (TextBox tb in m_Fields) { tb.ReadOnly = value; }
            }
        }

        public override string Text
        {
            get
            {
                if (Array.TrueForAll(m_Fields, tb => tb.Text.Length == 0))
                {
                    return "";
                }
                return string.Join(".", Array.ConvertAll(m_Fields, tb => tb.Text));
            }
            set
            {
                string[] parts = (value ?? "").Split('.');
                for (int i = 0; i < 4; i++)
                {
                    string part = (i < parts.Length) ? parts[i].Trim() : "";
                    int n;
                    m_Fields[i].Text = (int.TryParse(part, out n) && n >= 0 && n <= 255) ? n.ToString() : "";
                }
            }
        }
    }
}
