/*
 * Holds a success flag, an integer result code and a message, and keeps the flag tied to the
 * code's sign when the code is set through iValue.
 */
namespace SyvaLin {
    /// <summary>
    /// class for common result code and message.
    /// 
    /// </summary>
    public struct TResultMessage {
        public bool bSuccess;
        public string strMessage;
        public int m_iValue;
        /// <summary>
        /// Setting iValue recomputes bSuccess: -1 gives false, while 0 or 5 gives true. Writing
        /// m_iValue directly skips this.
        /// </summary>
        public int iValue {
            get { return m_iValue; }
            set {
                m_iValue = value;
                bSuccess = (m_iValue < 0 ? false : true);
            }
        }

        /// <summary>
        /// A failure result starts with code -1 and the message "aborted".
        /// </summary>
        public TResultMessage(bool _bSuccess) {
            bSuccess = _bSuccess;
            m_iValue = (_bSuccess ? 0 : -1);
            strMessage = (_bSuccess ? "" : "aborted");
        }

        public void set(int _iValue, string _strMsg) {
            bSuccess = (_iValue < 0 ? false : true);
            iValue = _iValue;
            strMessage = _strMsg;
        }
        public void clear() {
            bSuccess = true;
            iValue = 0;
            strMessage = "";
        }
    }
}
