using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Diagnostics;
using Studio.Data.Driver.File;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Disturbance-record file that is never opened and cannot be uploaded; Upload always returns
    /// -1.
    /// </summary>
    public unsafe class ACourierDRFile : AFileDR
    {
        public ACourierDRFile()
        {
            bool InitSucceeded = false;
            
            try {
				this.FileName = "";
				this.FilePath = "";
                // Routes through the setter below, so an empty text falls back to COMTRADE 1999.
                this.FileFormatAsText = "";
                InitSucceeded = true;
            } finally {
                if (!InitSucceeded) base.Dispose(true);
            }
        }

        public void SetGlobalOnline(char* pName, char* pValue)
        {
            // Pointers go straight to the native call; the caller keeps both buffers alive for its
            // duration.
            ACourierFileDll.CFWSetGlobalOnline(pName, pValue);
        }

        #region AFileDR implementation

        public override void ReleaseDescriptor() 
        {
            // no implementation
        }

        public override int Upload() 
        {
			// no possibility to upload from courier
			return -1;
        }

        public override string FileFormatAsText
        {
			set
			{
				// Null leaves the format unchanged; "1999", "2001" and "1991" match exactly, any
				// other text becomes 1999 with a debug message.
				if(null != value)
				{
					int cmpVal	= value.CompareTo("1999");
					if(0 == cmpVal)
					{
						this.m_ComTradeFormat = ComTradeFormat.Format_1999;
						return;
					}

					cmpVal	= value.CompareTo("2001");
					if(0 == cmpVal)
					{
						this.m_ComTradeFormat = ComTradeFormat.Format_2001;
						return;
					}

					cmpVal	= value.CompareTo("1991");
					if(0 == cmpVal)
					{
						this.m_ComTradeFormat = ComTradeFormat.Format_1991;
					}
					else
					{
						Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDRFile::FileFormatAsText::set(): " 
							+ "incorrect file format. Changed to default (" + ComTradeFormat.Format_1999 + ").");

						this.m_ComTradeFormat = ComTradeFormat.Format_1999;
					}
				}
			}
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsOpened()
        {
            return false;
        }

        #endregion

        #region IDisposable Members

		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool bDisposing)
		{
			if (bDisposing)
			{
				try {
				} finally {
					base.Dispose(true);
				}
			}
			else
			{
				base.Dispose(false);
			}
		}

        #endregion
    }
}
