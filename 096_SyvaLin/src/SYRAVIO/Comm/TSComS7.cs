/*
 * Extends TSCom as a Winsock client that opens an S7 ISO-on-TCP session. The config string, shaped
 * like the default, supplies IP and Port, falling back to "host" and "102", and use_config turns
 * them into ConnectAddress. Setting S7Connect true opens and connects the socket, waits for
 * pending jobs, hands the config to the S7 layer and opens a session. Setting it false closes the
 * session and the socket.
 */
namespace SYRAVIO.Comm
{
    public class TSComS7 : TSCom
    {
        private string	m_sConfig = "IP=host;Port=102;";
		private int		m_LastError;
		private	string	m_sIP;
		private string	m_sPort;

		public TSComS7( int Com, System.IntPtr hWindowHandle ) : base( Com, hWindowHandle )
		{
			ComType = ComType.COMTYPE_WINSOCK_CLIENT;
			init();
		}
		
		public TSComS7( int Com, System.IntPtr hWindowHandle, string sS7Config ) : base( Com, hWindowHandle )
		{
			m_sConfig = sS7Config;
			ComType = ComType.COMTYPE_WINSOCK_CLIENT;
			init();
		}

		public TSComS7( int Com, System.Windows.Forms.Form frm ) : base( Com, frm, ComType.COMTYPE_WINSOCK_CLIENT )
		{
			init();
		}

		public TSComS7( int Com, System.Windows.Forms.Form frm, string sS7Config ) : base( Com, frm, ComType.COMTYPE_WINSOCK_CLIENT )
		{
			m_sConfig = sS7Config;
			init();
		}
		
		private void init()
		{
			ConnectTimeout = 10000;
			use_config();
		}
		
		private void use_config()
		{
			// check ip address
			m_sIP =  SuperCom.GetStrVal( m_sConfig, "IP=" );
			if ( m_sIP.Length == 0 )
				m_sIP = "host";
			m_sPort =  SuperCom.GetStrVal( m_sConfig, "Port=" );
			if ( m_sPort.Length == 0 )
				m_sPort = "102";
			ConnectAddress	= m_sIP + ":" + m_sPort;	// hostname or IP address
		}

		public int S7LastError
		{
			get
			{
				// Reading returns the stored error and resets it to 0, so each error is reported
				// once.
				int nLastError = m_LastError;
				m_LastError = 0;
				return nLastError;
			}
		}

		public bool S7Connected
		{
			get
			{
				return get_connected();
			}
		}

		public bool S7Connect
		{
			get
			{
				return get_connected();
			}
			set
			{
				if ( value == true )
					do_connect();
				else
					do_disconnect();
			}
		}

		public string S7Config
		{
			get
			{
				return m_sConfig;
			}
			set
			{
				// An empty value is ignored and keeps the current settings.
				if ( value.Length > 0 )
				{
					m_sConfig = value;
					use_config();
				}
			}
		}

		private bool get_connected()
		{
			return SuperCom.ToBool( SuperCom.S7ISOonTCP.RS_S7Ready( CommId ) );
		}

		private void do_disconnect()
		{
			// close S7 connection
			if ( SuperCom.S7ISOonTCP.RS_S7Ready( CommId ) == 1 )
				SuperCom.S7ISOonTCP.RS_S7CloseSession( CommId );
            // close socket
            Connect	= false;
			PortOpen = false;
		}

		/// <summary>
		/// Returns at once if a session is ready. The JobProcessing wait has no timeout. A failed
		/// session open is kept as -9050 for S7LastError.
		/// </summary>
		private bool do_connect()
		{
			if ( SuperCom.S7ISOonTCP.RS_S7Ready( CommId ) == 1 )
				return true;	// already connected

			// open socket
			if ( PortOpen == false )
				PortOpen = true;

			if ( PortOpen == true )
			{
				Connect	= true;

				do
				{
					SuperCom.ThreadDelay( 0 );
				}
				while( JobProcessing );

                // set S7 configuration
                if ( Connected )
				{
					SuperCom.S7ISOonTCP.RS_S7GetSetConfig( CommId, SuperCom.CopyStringToZeroTerminatedBuffer( m_sConfig ) );
					// open S7 session
					int nOpenResult = SuperCom.S7ISOonTCP.RS_S7OpenSession( CommId );
					if ( nOpenResult == 0 )
					{
						m_LastError = -9050;
					}
				}
			}
			
			return get_connected();
		}
    }
}
