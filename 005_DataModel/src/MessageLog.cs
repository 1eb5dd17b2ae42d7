using System;
using System.Collections.Generic;

namespace DataModel
{
    /// <summary>
    /// The base class for all log messages used internally when executing tasks.
    /// Might be transformed to a interface so the client can implement its own
    /// message type.
    /// </summary>
    public class Message : EventArgs
    {
        public enum Priority
        {
            Debug,
            Info,
            Warning,
            Error
        }

        /// <summary>
        /// The default is Debug, the first enum member, when the one-argument AddMessage is used.
        /// </summary>
        public Priority m_Priority { get; set; }
        public string m_Text { get; set; }
    }

    /// <summary>
    /// Generic message log class. Log propagates new Message's.
    /// </summary>
    public class MessageLog
    {
        public string Name { get; }
        protected List<Message> m_Messages = new List<Message>();
        /// <summary>
        /// This event is private and nothing here subscribes, so the null checks below leave it
        /// unraised in this code.
        /// </summary>
        private event EventHandler<Message> NewMessage;

        /// <summary>
        /// Adds a new message of priority Info
        /// </summary>
        /// <param name="msg">The message to be added</param>
        public void AddMessage(string msg)
        {
            // This overload leaves the priority at its default of Debug, despite its summary
            // saying Info.
            Message stateInfo = new Message();
            stateInfo.m_Text = msg;
            m_Messages.Add(stateInfo);
            if (NewMessage != null)
                NewMessage(this, stateInfo);
        }

        /// <summary>
        /// Adds a new message
        /// </summary>
        /// <param name="msg">The message to be added</param>
        /// <param name="priority">The priority associated with the message to be added</param>
        public void AddMessage(string msg, Message.Priority priority)
        {
            Message stateInfo = new Message();
            stateInfo.m_Text = msg;
            stateInfo.m_Priority = priority;
            m_Messages.Add(stateInfo);
            if (NewMessage != null)
                NewMessage(this, stateInfo);
        }

        /// <summary>
        /// Returns all messages
        /// </summary>
        /// <returns>A collection of Messages</returns>
        public List<Message> GetMessages()
        {
            // The live list is returned, so callers that modify it change the log directly.
            return m_Messages;
        }

        /// <summary>
        /// Clears all previous messages
        /// </summary>
       public void Clear()
        {
            // Only the stored messages are cleared; no event is raised.
            m_Messages.Clear();
        }
    }
}
