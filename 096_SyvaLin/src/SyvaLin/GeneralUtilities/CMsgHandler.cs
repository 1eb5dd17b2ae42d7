/*
 * Collects numbered messages in memory and hands them out one at a time through a cursor.
 * getFirstItem resets the cursor to the first shown item and getNextItem advances it, with an
 * empty string meaning the end. Messages with an ID below 100 are always shown. IDs of 100 or more
 * are shown only while the global log-file setting is on, and are skipped otherwise. getItemID
 * reads the ID at the current cursor position.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace SyvaLin.GeneralUtilities
{
    public class CMsgHandler
    {
        public CMsgHandler()
        {
            m_NrItem = -1;
            m_bMsgAppendTime = false;
        }
        /// <summary>
        /// Null text is stored as empty. With MsgAppendTime set, the line is prefixed by the
        /// current local time and ": ". Failures are kept in internalErrorMessage instead of being
        /// thrown.
        /// </summary>
        public void Log(int _iMsgID, string text)
        {
            try
            {
                if (text == null) { text = ""; }
                string strTimestamp = DateTime.Now.ToString();
                System.Text.StringBuilder strBuilder = new System.Text.StringBuilder(strTimestamp.Length + 2 + text.Length + 2);
                if (m_bMsgAppendTime)
                {
                    strBuilder.Append(strTimestamp);
                    strBuilder.Append(": ");
                }
                strBuilder.Append(text);
                TMemoLogItem aLine = default(TMemoLogItem); aLine.iMsgID = _iMsgID; aLine.iMsgType = 1; aLine.strMsg = strBuilder.ToString();
                m_MemoLog.Add(aLine);
            }
            catch (System.Exception e)
            {
                m_strErrorMessage = e.Message;
            }
        }
        /// <summary>
        /// The cursor is not reset here; getFirstItem restarts it.
        /// </summary>
        public void clearMsghandler()
        {
            m_MemoLog.Clear();
        }
        public string getFirstItem()
        {
            string strRetVal = "";
            if (m_MemoLog.Count() <= 0) { return strRetVal; }
            m_NrItem = 0;
            if (m_MemoLog[m_NrItem].iMsgID < 100)
            {
                strRetVal = m_MemoLog[m_NrItem].strMsg;
            }
            else
            {
                if (isExtendedProtocol())
                {
                    strRetVal = m_MemoLog[m_NrItem].strMsg;
                }
                else
                {
                    // When the first item is hidden, the search continues from index 0 through
                    // getNextItem.
                    strRetVal = getNextItem();
                }
            }
            return strRetVal;
        }
        /// <summary>
        /// Returns 0 when the list is empty, when the cursor is before the first item (-1 after
        /// construction), or when it is past the last.
        /// </summary>
        public int getItemID()
        {
            int iRetVal = 0;
            if (m_MemoLog.Count() <= 0) { return iRetVal; }
            if (m_NrItem < 0 || m_NrItem >= m_MemoLog.Count()) { return iRetVal; }
            iRetVal = m_MemoLog[m_NrItem].iMsgID;
            return iRetVal;
        }
        /// <summary>
        /// Example with IDs 5, 150, 160 and 7 and the setting off: getFirstItem returns item 5.
        /// getNextItem moves to 150, skips 150 and 160, and returns item 7 at index 3. The next
        /// call passes the end and returns an empty string.
        /// </summary>
        public string getNextItem()
        {
            string strRetVal = "";
            m_NrItem++;
            if (m_NrItem >= m_MemoLog.Count()) { return strRetVal; }
            if (m_MemoLog[m_NrItem].iMsgID < 100)
            {
                strRetVal = m_MemoLog[m_NrItem].strMsg;
            }
            else
            {
                if (isExtendedProtocol())
                {
                    strRetVal = m_MemoLog[m_NrItem].strMsg;
                }
                else
                {
                    do
                    {
                        m_NrItem++;
                        if (m_NrItem >= m_MemoLog.Count())
                            break;
                        // An item with an ID below 100 but empty text does not stop the loop, so
                        // it is skipped like a hidden one.
                        if (m_MemoLog[m_NrItem].iMsgID < 100)
                            strRetVal = m_MemoLog[m_NrItem].strMsg;

                    } while ((m_NrItem < m_MemoLog.Count()) && (string.IsNullOrEmpty(strRetVal)));
                }
            }
            return strRetVal;
        }
        /// <summary>
        /// Counts every stored item, hidden ones included.
        /// </summary>
        public int getCount()
        {
            return m_MemoLog.Count(); ;
        }
        public string internalErrorMessage
        {
            get { return m_strErrorMessage; }
        }
        public bool MsgAppendTime
        {
            get { return m_bMsgAppendTime; }
            set { m_bMsgAppendTime = value; }
        }
        private bool isExtendedProtocol()
        {
            if (CRJVResources.local_bWriteLogFile)
            {
                return true;
            }

            return false;
        }

        private struct TMemoLogItem
        {
            public int iMsgID { get; set; }
            public string strMsg { get; set; }
            public int iMsgType { get; set; }
        }

        private int m_NrItem;
        private string m_strErrorMessage;

        private List<TMemoLogItem> m_MemoLog = new List<TMemoLogItem>();

        private bool m_bMsgAppendTime;
    }
}
