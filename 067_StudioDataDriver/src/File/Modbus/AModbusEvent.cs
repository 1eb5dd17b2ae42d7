/*
 * Represents one event by its bridge index, an optional header text and the lines of text
 * collected for it. The index is fixed at construction, and AModbusEventFile passes it back to the
 * bridge to fetch this event's lines, which it appends to LinesCollection. Disposing the event
 * disposes the lines collection and then sets it to null, so LinesCollection returns null
 * afterwards.
 */
using System;
using System.IO;

namespace Studio.Data.Driver.File.Modbus
{
    public class AModbusEvent : IDisposable
    {
        #region Members
        private string m_strHeader;
        private uint m_Index;

        protected AModbusEventLinesCollection m_pLinesCollection;
        #endregion
        #region Methods
        public AModbusEvent(UInt32 Index)
        {
            this.m_Index = Index;
            this.m_pLinesCollection = new AModbusEventLinesCollection();
            // Header starts as an empty string rather than null.
            this.m_strHeader = String.Empty;

        }

        void ReleaseManagedResources()
        {
            if (null != this.m_pLinesCollection)
            {
                (this.m_pLinesCollection as IDisposable).Dispose();
            }
            this.m_pLinesCollection = null;
        }

        #endregion
        #region Properties
        public virtual AModbusEventLinesCollection LinesCollection { get { return this.m_pLinesCollection; } }
        public string Header { get { return this.m_strHeader; } set { this.m_strHeader = value; } }
        public uint Index { get { return this.m_Index; } }


        #endregion
        #region IDisposable members

        protected virtual void Dispose(Boolean disposing)
        {
            if (disposing)
            {
                this.ReleaseManagedResources();
            }
        }

        /// <summary>
        /// Releases the resources held by this event.
        /// </summary>
        public void Dispose()
        {
            // Call the virtual disposing implementation.
            this.Dispose(true);
            // Prevent other disposal (and pending finalizer).
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
