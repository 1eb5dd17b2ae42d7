/*
 * Wraps a TSCom instance behind members named like those of a common serial port class. Each
 * constructor first builds the TSCom from the port name and optional form, then applies the given
 * line settings through the properties. Read and Write pass the CommId and this class's own
 * timeouts to SuperCom buffer functions, and turn short or empty results into TimeoutException.
 * NewLine and both timeouts are kept here, while most other properties forward straight to TSCom
 * or SuperCom.
 */
using System;

namespace SYRAVIO.Comm
{
    public class SerialPort
    {
        /// <summary>
        /// Created by init in every constructor; every other member goes through it.
        /// </summary>
        private TSCom   SCom;

        /// <summary>
        /// The trailing digits of the name become a zero-based index: "COM3" gives 2 and "COM12"
        /// gives 11. Scanning stops at the first non-digit from the end. A name without trailing
        /// digits gives index 0. A non-null frm must be a Form, or the cast throws
        /// InvalidCastException.
        /// </summary>
        private void init( string portName, object frm )
        {
            int x;
            int p;
            string sNumber;

            x = 0;
            sNumber = "";
            p = portName.Length;
            while ( p > 0 )
            {
                p -= 1;
                if ( Char.IsDigit( portName[ p ]  ) == false )
                    break;
                sNumber = portName[ p ].ToString() + sNumber;
            }
            if ( sNumber.Length > 0 )
                x = Convert.ToInt32( sNumber ) - 1;
            
            if ( frm == null )
                SCom = new TSCom( x, System.IntPtr.Zero );
            else
                SCom = new TSCom( x, (System.Windows.Forms.Form)frm );
        }
        
        /// <summary>
        /// Settings are applied after init so they reach the new TSCom. No constructor opens the
        /// port.
        /// </summary>
        public SerialPort( string portName, int baudRate, Parity parity, int dataBits, StopBits stopBits )
        {
            init( portName, null );
            BaudRate = baudRate;
            Parity = parity;
            DataBits = dataBits;
            StopBits = stopBits;
        }

        public SerialPort( string portName, int baudRate, Parity parity, int dataBits )
        {
            init( portName, null );
            BaudRate = baudRate;
            Parity = parity;
            DataBits = dataBits;
        }

        public SerialPort( string portName, int baudRate, Parity parity )
        {
            init( portName, null );
            BaudRate = baudRate;
            Parity = parity;
        }

        public SerialPort( string portName, int baudRate )
        {
            init( portName, null );
            BaudRate = baudRate;
        }

        public SerialPort( string portName )
        {
            init( portName, null );
        }

        public SerialPort()
        {
            init( "COM1", null );
        }

        public SerialPort( string portName, int baudRate, Parity parity, int dataBits, StopBits stopBits, object xForm )
        {
            init( portName, xForm );
            BaudRate = baudRate;
            Parity = parity;
            DataBits = dataBits;
            StopBits = stopBits;
        }

        public SerialPort( string portName, int baudRate, Parity parity, int dataBits, object xForm )
        {
            init( portName, xForm );
            BaudRate = baudRate;
            Parity = parity;
            DataBits = dataBits;
        }

        public SerialPort( string portName, int baudRate, Parity parity, object xForm )
        {
            init( portName, xForm );
            BaudRate = baudRate;
            Parity = parity;
        }

        public SerialPort( string portName, int baudRate, object xForm )
        {
            init( portName, xForm );
            BaudRate = baudRate;
        }

        public SerialPort( string portName, object xForm )
        {
            init( portName, xForm );
        }

        public SerialPort( object xForm )
        {
            init( "COM1", xForm );
        }

        public void Open()
        {
            SCom.PortOpen = true;
        }

        public void Close()
        {
            SCom.PortOpen = false; 
        }

        public void DiscardInBuffer()
        {
            SCom.InBufferCount = 0; 
        }

        public void DiscardOutBuffer()
        {
            SCom.OutBufferCount = 0; 
        }

        /// <summary>
        /// Arguments are checked in order: null buffer, closed port, then range. A result of 0 from
        /// ReadBuffer raises TimeoutException, so a normal return is never 0.
        /// </summary>
        public int Read( byte [] buffer, int offset, int count )
        {
            int nChars;

            if ( buffer == null )
            {
                throw new ArgumentNullException();
            }

            if ( SCom.PortOpen == false )
            {
                throw new InvalidOperationException();
            }

            if ( offset < 0 || count < 0 || ( ( offset + count ) > buffer.Length ) )
            {
                throw new ArgumentOutOfRangeException();
            }

            if ( ( offset + count ) > buffer.Length )
            {
                throw new ArgumentException();
            }
            
            nChars = SuperCom.ReadBuffer( SCom.CommId, buffer, offset, m_ReadTimeOut, count );
            if ( nChars == 0 )
                throw new TimeoutException();
            return nChars;
        }

        public int ReadByte()
        {
            if ( SCom.PortOpen == false )
            {
                throw new InvalidOperationException();
            }

            byte rx_byte = 0;
            // Only a return of 1 counts as a received byte; any other value is treated as a
            // timeout.
            if ( 1 == SuperCom.RS_RXInTime( SCom.CommId, ref rx_byte, m_ReadTimeOut ) )
            {
                return rx_byte;
            }
            else
            {
                throw new TimeoutException();
            }
        }

        public char ReadChar()
        {
            return (char)ReadByte();
        }

        /// <summary>
        /// Reads one character at a time until the collected text contains value, then removes
        /// every occurrence of value. Example: value "\r" and input "OK\r" give "OK". A ReadByte
        /// timeout propagates and the collected characters are lost. An empty value ends the loop
        /// after one character, and Replace then throws ArgumentException.
        /// </summary>
        public string ReadTo( string value )
        {
            string sMsg;
            char nChar;

            sMsg = "";
            do
            {
                nChar = ReadChar();
                sMsg += nChar.ToString();
            }
            while ( sMsg.Contains( value ) == false );

            return sMsg.Replace( value, "" );
        }

        /// <summary>
        /// With the default NewLine this reads up to a carriage return.
        /// </summary>
        public string ReadLine()
        {
            return ReadTo( NewLine );
        }

        public void Write( byte [] buffer, int offset, int count )
        {
            if ( buffer == null )
            {
                throw new ArgumentNullException();
            }

            if ( SCom.PortOpen == false )
            {
                throw new InvalidOperationException();
            }

            if ( offset < 0 || count < 0 || ( ( offset + count ) > buffer.Length ) )
            {
                throw new ArgumentOutOfRangeException();
            }

            if ( ( offset + count ) > buffer.Length )
            {
                throw new ArgumentException();
            }

            // Fewer bytes written than requested is reported as TimeoutException.
            if ( SuperCom.WriteBuffer( SCom.CommId, buffer, offset, m_WriteTimeOut, count ) < count )
            {
                throw new TimeoutException();
            }
        }

        public void Write( string text )
        {
            byte [] abBuf;

            // The byte conversion is left to SuperCom.StringToByteArray.
            abBuf = SuperCom.StringToByteArray( text );
            Write( abBuf, 0, abBuf.Length );
        }

        public void WriteLine( string text )
        {
            Write( text + NewLine );
        }

        /// <summary>
        /// NewLine drives ReadLine and WriteLine. The two timeouts are passed to each SuperCom read
        /// and write call.
        /// </summary>
        private string m_NewLine        = "\r";
        private int m_ReadTimeOut       = 100;
        private int m_WriteTimeOut      = 100;
        
        public string NewLine
        {
            get
            {
                return m_NewLine;
            }
            set
            {
                m_NewLine = value;
            }
        }

        public bool IsOpen
        {
            get
            {
                return SCom.PortOpen;
            }
        }

        public int DataBits
        {
            get
            {
                return SCom.DataBits;
            }
            set
            {
                // The value is cast to byte, so it must fit in 0..255.
                SCom.DataBits = (byte)value;
            }
        }

        public Parity Parity
        {
            get
            {
                return SCom.Parity;
            }
            set
            {
                SCom.Parity = value;
            }
        }

        public int BaudRate
        {
            get
            {
                return SCom.BaudRate;
            }
            set
            {
                SCom.BaudRate = value;
            }
        }

        public StopBits StopBits
        {
            get
            {
                return SCom.StopBits;
            }
            set
            {
                SCom.StopBits = value;
            }
        }

        public bool BreakState
        {
            get
            {
                return SCom.Break;
            }
            set
            {
                SCom.Break = value;
            }
        }

        public int BytesToRead
        {
            get
            {
                return SCom.InBufferCount;
            }
        }

        public int BytesToWrite
        {
            get
            {
                return SCom.OutBufferCount;
            }
        }

        public bool CDHolding
        {
            get
            {
                return SCom.CDHolding;
            }
        }

        public bool DsrHolding
        {
            get
            {
                return SCom.DSRHolding;
            }
        }

        /// <summary>
        /// Always reports false; assignments are ignored.
        /// </summary>
        public bool DiscardNull
        {
            get
            {
                return false;
            }
            set
            {
            }
        }

        public bool DtrEnable
        {
            get
            {
                // Queries the line state from SuperCom on each read instead of caching it.
                return SuperCom.ToBool( SuperCom.ComStateDTR( SCom.CommId ) );
            }
            set
            {
                if ( value == true )
                    SuperCom.ComDTROn( SCom.CommId );
                else
                    SuperCom.ComDTROff( SCom.CommId );
            }
        }

        public bool RtsEnable
        {
            get
            {
                return SuperCom.ToBool( SuperCom.ComStateRTS( SCom.CommId ) );
            }
            set
            {
                if ( value == true )
                    SuperCom.ComRTSOn( SCom.CommId );
                else
                    SuperCom.ComRTSOff( SCom.CommId );
            }
        }

        public Handshake Handshake
        {
            get
            {
                // Converts between the two enums by cast, which depends on their numeric values
                // matching.
                return (Handshake)SCom.Handshaking;
            }
            set
            {
                SCom.Handshaking = (Handshaking)value;
            }
        }

        /// <summary>
        /// Shares InBufferCount with BytesToRead and DiscardInBuffer.
        /// </summary>
        public int ReadBufferSize
        {
            get
            {
                return SCom.InBufferCount;
            }
            set
            {
                SCom.InBufferCount = value;
            }
        }

        public int WriteBufferSize
        {
            get
            {
                return SCom.OutBufferCount;
            }
            set
            {
                SCom.OutBufferCount = value;
            }
        }

        public int ReadTimeout
        {
            get
            {
                return m_ReadTimeOut;
            }
            set
            {
                m_ReadTimeOut = value;
            }
        }

        public int WriteTimeout
        {
            get
            {
                return m_WriteTimeOut;
            }
            set
            {
                m_WriteTimeOut = value;
            }
        }

        /// <summary>
        /// Probes indexes 0..254 and names each present port "COM" plus the index plus one, the
        /// reverse of init's mapping. The array grows by one element per port found.
        /// </summary>
        public string [] GetPortNames()
        {
            string [] aPortNames;
            int x;

            aPortNames = new string [] {};
            for ( x = 0; x < 255; x ++ )
            {
                if ( SuperCom.ComPortPresent( x ) == 1 )
                {
                    Array.Resize( ref aPortNames, aPortNames.Length + 1 );
                    aPortNames[ aPortNames.Length - 1 ] = "COM" + ( x + 1 ).ToString();
                }
            }
            return aPortNames;
        }

        public int ReceivedBytesThreshold
        {
            get
            {
                return SCom.RThreshold;
            }
            set
            {
                SCom.RThreshold = value;
            }
        }
    }
}
