/*
 * Holds a disturbance record's index, ID and title behind the IDisturbance interface. Index and ID
 * start at -1 and the title starts empty until a caller sets them. Disposing clears the title.
 */
using System;

using Studio.Data.Driver;

namespace Studio.Data.Driver.File.Modbus
{
	public class AModbusDR : IDisturbance, IDisposable
	{
		private int m_iIdx;
		private int m_iID;
		private string m_strTitle;

		public AModbusDR()
		{
			m_iIdx = -1;
			m_iID = -1;
			m_strTitle = string.Empty;
		}

		private void free_managed()
		{
			m_strTitle = (string)null;
		}
		#region accesors
		public virtual int Idx
		{
			get
			{
				return m_iIdx;
			}
			set
			{
				m_iIdx = value;
			}
		}
		public virtual int ID
		{
			get
			{
				return m_iID;
			}
			set
			{
				m_iID = value;
			}
		}
		public virtual string Title
		{
			get
			{
				return m_strTitle;
			}
			set
			{
				m_strTitle = value;
			}
		}
		/// <summary>
		/// These are fixed values: a record of this type always reports status 0 and uncompressed,
		/// unless a subclass overrides the virtual getters.
		/// </summary>
		public virtual UInt16 Status
		{
			get
			{
				return (UInt16)0;
			}
		}

		public virtual bool IsCompressed
		{
			get
			{
				return false;
			}
		}
		#endregion

		protected virtual void Dispose(bool A_0)
		{
			if (A_0)
			{
				m_strTitle = (string)null;
			}
		}
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
