/*
 * Plain holder for one Courier event: five integer fields, a Unix time and seven texts, with no
 * checks on any of them. ACourierEventFile fills events from the bridge; ACourierEvents2CSV writes
 * them to semicolon-separated text and builds new ones from it.
 */
using System;


namespace Studio.Data.Driver.Courier
{
	#region EventsOfFile collection unit description

    public class ACourierEvent : IDisposable
    {
		#region private member variables

		int		m_iAddress;
		int		m_iColumn;
		int		m_iRow;
		int		m_iExtendedID;
		int		m_iExtensionType;
		/// <summary>
		/// Copied from the bridge as a long. It is not part of the CSV fields, so an imported event
		/// keeps 0.
		/// </summary>
		long	m_iUnixTime;
		string	m_strType;
		string	m_strTimeStamp;
		/// <summary>
		/// Can hold newlines; the CSV export writes each one as '#'.
		/// </summary>
		string	m_strDetails;
		string	m_strHeaderText;
		string	m_strModel;
		string	m_strPlantReference;
		string	m_strSystemDescription;

		#endregion

		/// <summary>
		/// All string fields start as null.
		/// </summary>
		public ACourierEvent()
        {
		}

		public virtual int Address
        {
            get { return m_iAddress; }
            set { m_iAddress = value; }
        }

		public virtual int Column
        {
            get { return m_iColumn; }
            set { m_iColumn = value; }
        }

		public virtual int Row
        {
            get { return m_iRow; }
            set { m_iRow = value; }
        }

		public virtual int ExtendedID
        {
            get { return m_iExtendedID; }
            set { m_iExtendedID = value; }
        }

		public virtual int ExtensionType
        {
            get { return m_iExtensionType; }
            set { m_iExtensionType = value; }
        }

		public virtual string Type
        {
            get { return m_strType; }
            set { m_strType = value; }
        }

		public virtual string TimeStamp
        {
            get { return m_strTimeStamp; }
            set { m_strTimeStamp = value; }
        }

		public virtual long UnixTimeStamp
        {
            get { return m_iUnixTime; }
            set { m_iUnixTime = value; }
        }

		public virtual string Details
        {
            get { return m_strDetails; }
            set { m_strDetails = value; }
        }

		public virtual string HeaderText
        {
            get { return m_strHeaderText; }
            set { m_strHeaderText = value; }
        }

		public virtual string Model
        {
            get { return m_strModel; }
            set { m_strModel = value; }
        }

		public virtual string PlantReference
        {
            get { return m_strPlantReference; }
            set { m_strPlantReference = value; }
        }

		public virtual string SystemDescription
        {
            get { return m_strSystemDescription; }
            set { m_strSystemDescription = value; }
        }

		#region IDisposable Members

		/// <summary>
		/// Nothing to release; only managed fields are held.
		/// </summary>
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bDisposing)
		{ 
		}

		public void Dispose() // IDisposable members 
		{ 
			Dispose(true); 
            GC.SuppressFinalize(this); 
        }

		#endregion
	#endregion
	}
}
