/*
 * Holds three mutable strings, a temporary working directory and the send and receive action
 * texts, each starting from a fixed default until a caller sets it.
 */
namespace SyvaLin.GeneralUtilities
{
    public class CGlobalString
    {
        private string m_strGSTempWorkingDir = "C:\\";
        /// <summary>
        /// The send and receive texts start as "-", so they are not empty before they are first
        /// set.
        /// </summary>
        private string m_strActionTextSend = "-";
        private string m_strActionTextReceive = "-";

        public CGlobalString() { }
        public string strTempWorkingDir
        {
            get { return m_strGSTempWorkingDir; }
            set { m_strGSTempWorkingDir = value; }
        }
        public string strActionTextSend
        {
            get { return m_strActionTextSend; }
            set { m_strActionTextSend = value; }
        }
        public string strActionTextReceive
        {
            get { return m_strActionTextReceive; }
            set { m_strActionTextReceive = value; }
        }
    }
}
