/*
 * Holds one disturbance record as ACourierDRFile lists it: the position in the bridge's list
 * (Idx), the record ID, a time-stamp text exposed as Title, and a compression flag. WriteSingleDR
 * passes Idx back to the bridge to select the record.
 */
using System;
using Studio.Data.Driver.File;
using System.Runtime.InteropServices;
using Studio.Data.Driver;

namespace Studio.Data.Driver.Courier
{
    public class ACourierDR : IDisturbance, IDisposable
    {
		int m_iIdx;
		int m_iID;
		/// <summary>
		/// Backing field of Title; ACourierDRFile stores the record's time stamp here.
		/// </summary>
		string m_strTimeStamp;
		bool m_bIsCompressed;


        #region public interface
        
        public ACourierDR()
        {
			ID			 = -1;
			Title		 = String.Empty;
			IsCompressed = false;
        }

		public virtual int Idx
        {
            get { return m_iIdx; }
            set { m_iIdx = value; }
        }

		public virtual int ID
        {
            get { return m_iID; }
            set { m_iID = value; }
        }

        public virtual string Title
        {
            get { return m_strTimeStamp; }
            set { m_strTimeStamp = value; }
        }

		/// <summary>
		/// Always 0; no status is kept for Courier records.
		/// </summary>
		public virtual UInt16 Status
        {
            get { return 0; }
        }

        public virtual bool IsCompressed
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return m_bIsCompressed; }
            [param: MarshalAs(UnmanagedType.U1)]
            set { m_bIsCompressed = value; }
        }

        #endregion

        #region IDisposable Members

		/// <summary>
		/// Only the managed title is released; nothing unmanaged is held.
		/// </summary>
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool bDisposing)
		{
			if(bDisposing)
			{	
				Title = null;
			}
		}

		public void Dispose() 
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

        #endregion
    }
}
