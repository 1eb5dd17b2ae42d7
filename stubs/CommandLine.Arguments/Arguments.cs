// Stand-in for the small command-line parser CommandLine.Utility.Arguments (outside code, not served):
// parameters start with "-", "--" or "/", a value follows after ":" or "=" or as the next argument;
// a parameter without value reads "true"; a missing parameter reads null.
using System.Collections.Specialized;
using System.Text.RegularExpressions;

namespace CommandLine.Utility
{
    public class Arguments
    {
        private readonly StringDictionary m_Parameters = new StringDictionary();

        public Arguments(string[] Args)
        {
            Regex splitter = new Regex(@"^-{1,2}|^/|=|:", RegexOptions.IgnoreCase | RegexOptions.Compiled);
            string strParameter = null;
            foreach (string strArg in Args)
            {
                string[] parts = splitter.Split(strArg, 3);
                switch (parts.Length)
                {
                    case 1: // a value
                        if (strParameter != null)
                        {
                            if (!m_Parameters.ContainsKey(strParameter))
                            {
                                m_Parameters.Add(strParameter, parts[0].Trim('"', '\''));
                            }
                            strParameter = null;
                        }
                        break;
                    case 2: // a parameter alone
                        closeParameter(strParameter);
                        strParameter = parts[1];
                        break;
                    case 3: // a parameter with its value
                        closeParameter(strParameter);
                        strParameter = null;
                        if (!m_Parameters.ContainsKey(parts[1]))
                        {
                            m_Parameters.Add(parts[1], parts[2].Trim('"', '\''));
                        }
                        break;
                }
            }
            closeParameter(strParameter);
        }

        private void closeParameter(string strParameter)
        {
            if (strParameter != null && !m_Parameters.ContainsKey(strParameter))
            {
                m_Parameters.Add(strParameter, "true");
            }
        }

        public string this[string Param]
        {
            get { return m_Parameters[Param]; }
        }
    }
}
