/*
 * Holds up to six optional event subscriptions for one serial port id, all sharing one window
 * handle. The constructor keeps the id, checks it with SuperCom.ComValid, and builds one wrapper
 * for each non-null handler it was given. Connect and DisConnect then call ReConnectEvent or
 * DisConnectEvent on whichever comm, file, plug, connect and terminal wrappers exist, skipping
 * null ones.
 */
using System;

namespace SYRAVIO.Comm
{
    public class Events
    {
        /// <summary>
        /// A null field here means either no handler was passed for that event or the port id
        /// failed validation.
        /// </summary>
        public EventOnComm m_eventOnComm;

        public EventOnFile m_eventOnFile;

        public EventOnPlug m_eventOnPlug;

        public EventOnConnect m_eventOnConnect;

        public EventOnDataPacket m_eventOnDataPacket;

        public EventOnTerminal m_eventOnTerminal;

        /// <summary>
        /// Port id shared by every wrapper this object creates.
        /// </summary>
        private int cid;

        public Events(int Com, IntPtr hWindowHandle, EventOnComm.OnCommEvent OnCommHandler, EventOnFile.OnFileEvent OnFileHandler, EventOnPlug.OnPlugEvent OnPlugHandler, EventOnConnect.OnConnectEvent OnConnectHandler, EventOnDataPacket.OnDataPacketEvent OnDataPacketHandler, EventOnTerminal.OnTerminalEvent OnTerminalHandler)
        {
            cid = Com;
            // Only a result of exactly 1 counts as valid; any other value leaves every field null,
            // so a later Connect or DisConnect does nothing.
            if (SuperCom.ComValid(cid) == 1)
            {
                if (OnCommHandler != null)
                {
                    m_eventOnComm = new EventOnComm(cid, hWindowHandle, OnCommHandler);
                }
                if (OnFileHandler != null)
                {
                    m_eventOnFile = new EventOnFile(cid, hWindowHandle, OnFileHandler);
                }
                if (OnPlugHandler != null)
                {
                    m_eventOnPlug = new EventOnPlug(cid, hWindowHandle, OnPlugHandler);
                }
                if (OnConnectHandler != null)
                {
                    m_eventOnConnect = new EventOnConnect(cid, hWindowHandle, OnConnectHandler);
                }
                if (OnDataPacketHandler != null)
                {
                    m_eventOnDataPacket = new EventOnDataPacket(cid, hWindowHandle, OnDataPacketHandler);
                }
                if (OnTerminalHandler != null)
                {
                    m_eventOnTerminal = new EventOnTerminal(cid, hWindowHandle, OnTerminalHandler);
                }
            }
        }

        /// <summary>
        /// The null checks let callers pass only the handlers they need; an event with no handler
        /// is skipped.
        /// </summary>
        public void Connect()
        {
            if (m_eventOnComm != null)
            {
                m_eventOnComm.ReConnectEvent();
            }
            if (m_eventOnFile != null)
            {
                m_eventOnFile.ReConnectEvent();
            }
            if (m_eventOnPlug != null)
            {
                m_eventOnPlug.ReConnectEvent();
            }
            if (m_eventOnConnect != null)
            {
                m_eventOnConnect.ReConnectEvent();
            }
            if (m_eventOnTerminal != null)
            {
                m_eventOnTerminal.ReConnectEvent();
            }
        }

        /// <summary>
        /// Mirrors Connect in the same order, so one instance can be detached and re-attached
        /// repeatedly.
        /// </summary>
        public void DisConnect()
        {
            if (m_eventOnComm != null)
            {
                m_eventOnComm.DisConnectEvent();
            }
            if (m_eventOnFile != null)
            {
                m_eventOnFile.DisConnectEvent();
            }
            if (m_eventOnPlug != null)
            {
                m_eventOnPlug.DisConnectEvent();
            }
            if (m_eventOnConnect != null)
            {
                m_eventOnConnect.DisConnectEvent();
            }
            if (m_eventOnTerminal != null)
            {
                m_eventOnTerminal.DisConnectEvent();
            }
        }
    }
}
