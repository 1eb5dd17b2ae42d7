using System.Collections.Generic;
using System.Windows.Forms;

namespace P30DModEditor.Helper
{
    /// <summary>
    /// collects the keys typed on the main form; when the last keys give one of the added key
    /// sequences, the callback is called with the set-value
    /// </summary>
    public class KeyStroke
    {
        private readonly bool m_bSet;
        private readonly FORM_Main.SetRnDEnabledCall m_Call;
        private readonly List<string> m_Sequences = new List<string>();
        private string m_strTyped = "";

        public KeyStroke(bool _bSet, FORM_Main.SetRnDEnabledCall _call)
        {
            m_bSet = _bSet;
            m_Call = _call;
        }

        public void Add(string _strSequence)
        {
            m_Sequences.Add(_strSequence);
        }

        public void KeyDownEvent(object sender, KeyEventArgs e)
        {
        }

        public void KeyUpEvent(object sender, KeyEventArgs e)
        {
            char c = (char)e.KeyValue;
            if (!char.IsLetterOrDigit(c))
            {
                return;
            }
            m_strTyped += e.Shift ? char.ToUpper(c) : char.ToLower(c);
            foreach (string strSequence in m_Sequences)
            {
                if (m_strTyped.EndsWith(strSequence))
                {
                    m_strTyped = "";
                    m_Call(m_bSet);
                    return;
                }
            }
            if (m_strTyped.Length > 64)
            {
                m_strTyped = m_strTyped.Substring(m_strTyped.Length - 32);
            }
        }
    }
}
