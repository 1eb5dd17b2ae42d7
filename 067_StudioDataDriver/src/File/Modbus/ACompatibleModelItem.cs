/*
 * Holds a model name paired with an integer index that starts at IdxInitValue (-1) and is put back
 * to -1 on disposal, so a fresh item and a disposed item carry the same index. Disposal also drops
 * the name reference, and only the managed path does any work.
 */
using System;

namespace Studio.Data.Driver.File.Modbus
{
    public class ACompatibleModelItem : IDisposable
    {
        #region Definitions
        /// <summary>
        /// Static and writable, so changing it changes the index that every later new or disposed
        /// item gets.
        /// </summary>
        static public int IdxInitValue = -1;
        #endregion
        public ACompatibleModelItem()
        {
            this.mIdx = ACompatibleModelItem.IdxInitValue;
        }

        public string mModelName;
        public int mIdx;

        #region IDisposable members
        private void ReleaseManagedResources()
        {
            if (null != mModelName)
            {
                mModelName = null;
            }
            mIdx = ACompatibleModelItem.IdxInitValue;
        }
        protected virtual void Dispose(Boolean disposing)
        {
            if (disposing)
            {
                this.ReleaseManagedResources();
            }
        }

        /// <summary>
        /// Releases the resources held by this item.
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
