/*
 * Wraps an IEC 103 disturbance-record file and mostly holds settings for a later conversion. The
 * FileFormatAsText setter maps a format string to a ComTradeFormat value and to a numeric code for
 * the native side. The user comment and the external data model path are kept as plain fields.
 * Read does nothing and returns 0, Write and Upload return -1, and IsOpened returns false. The
 * native resources are an event survey handle and a file id, which DisposeEventSurvey releases
 * together.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Diagnostics;
using Studio.Data.Driver.Iec103;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.File.Iec103
{
	public partial class AIec103DRFile : AFileDR
	{
		public unsafe AIec103DRFile()
		{
			// If any assignment below throws, initialized stays false and the finally block
			// disposes the base part, so a half-built object does not keep its base resources.
			bool initialized = false;
			try
			{
				m_pEventSurvey = null;
				m_iFileId = -1;
				FileFormatAsText = string.Empty;

				initialized = true;
			}
			finally 
			{
				if (initialized == false)
					base.Dispose(true);
			}
		}
		
		private void ReleaseResources()
		{
			
		}
		
		public override int Read()
		{	
      return 0;

		}

    public virtual unsafe void DisposeEventSurvey()
    {
      // The file id is released only when a survey handle existed. Both are reset afterwards, to
      // null and -1, so a second call does nothing.
      if (m_pEventSurvey != null)
      {
        AIec103FileDll.Iec103DestroyEventSurvey(m_pEventSurvey);
        m_pEventSurvey = null;

        int fileId = m_iFileId;
        if (fileId >= 0)
        {
          AIec103FileDll.Iec103ReleaseData(fileId);
          m_iFileId = -1;
        }
      }
    }
		
		unsafe public override int Write()
		{
      return -1;
		}

		public override int Upload()
		{
			return -1;
		}

		public override void ReleaseDescriptor()
		{
    }
		
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool IsOpened()
		{
			return false; ;
		}

    public override string FileFormatAsText
    {
      set
      {
        if (null == value)
          return;
        else
        {
          // from constructor we use new FileFormatAsText=string.Empty
          m_ComTradeFormat = ComTradeFormat.Format_2001;
          // Defaults are set before matching, so any unrecognised string, including the empty one,
          // leaves Format_2001 with code 3.
          m_iIec103ComTradeFormat = 3;
          if (0 == value.CompareTo("2001 (binary)"))
          {
            m_ComTradeFormat = ComTradeFormat.Format_2001;
            m_iIec103ComTradeFormat = 3;
          }
          else if (0 == value.CompareTo("1991 (binary)"))
          {
            m_ComTradeFormat = ComTradeFormat.Format_1991;
            m_iIec103ComTradeFormat = 5;
          }
          else
          {
            Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103DRFile::FileFormatAsText::set(): " + "incorrect file format. Changed to default (" + ((ComTradeFormat)m_ComTradeFormat).ToString() + ").");

            // The ASCII variants also pass through this logging branch. For example, "1991
            // (ASCII)" leaves m_ComTradeFormat at Format_2001 but sets the native code to 4.
            if (0 == value.CompareTo("2001 (ASCII)"))
            {
              m_iIec103ComTradeFormat = 2;
            }
            else if (0 == value.CompareTo("1991 (ASCII)"))
            {
              m_iIec103ComTradeFormat = 4;
            }
          }
        }
      }
    }

    /// <summary> User comment </summary>
    public override string UserComment
    {
      get
      {
        return m_strUserComment;
      }
      set
      {
        m_strUserComment = value;
      }
    }

    /// <summary> Set external datamodel path</summary>
    public void SetExternalDatamodelPath(string datamodelPath)
    {
      m_strExternalDatamodelPath = datamodelPath;
    }

    [HandleProcessCorruptedStateExceptions]
    protected override void Dispose([MarshalAs(UnmanagedType.U1)]bool A_0)
    {
      if (A_0 != false)
      {
        try
        {
          ReleaseResources();
        }
        finally
        {
          base.Dispose(true);
        }
      }
      else
        base.Dispose(false);
    }
    
    private string m_strSingleFilePrefix;
    private unsafe void* m_pEventSurvey;
    private int m_iFileId;
    private string m_strUserComment;
    private int m_iIec103ComTradeFormat;
    private string m_strExternalDatamodelPath = null;
  }
}
