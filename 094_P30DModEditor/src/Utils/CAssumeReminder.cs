using System.Collections.Generic;

namespace P30DModEditor.Utils
{
    /// <summary>
    /// remembers the values of the edit items as they were filled in (registerMember) and their
    /// current values (setState); an item is changed while both differ
    /// </summary>
    public class CAssumeReminder
    {
        private readonly Dictionary<string, string> m_Registered = new Dictionary<string, string>();
        private readonly Dictionary<string, string> m_State = new Dictionary<string, string>();

        public void registerMember(string _strMember, string _strValue)
        {
            m_Registered[_strMember] = _strValue;
            m_State[_strMember] = _strValue;
        }

        public void setState(string _strMember, string _strValue)
        {
            m_State[_strMember] = _strValue;
        }

        public bool isChanged()
        {
            foreach (KeyValuePair<string, string> kvp in m_State)
            {
                string strOrg;
                if (!m_Registered.TryGetValue(kvp.Key, out strOrg) || strOrg != kvp.Value)
                {
                    return true;
                }
            }
            return false;
        }
    }
}
