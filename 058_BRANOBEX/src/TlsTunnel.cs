/*
 * Wraps one TLS client connection to a fixed server port. Open checks reachability with an
 * optional ping, connects a TcpClient with a bounded wait, then authenticates an SslStream over it
 * with a bounded wait and a certificate check that rejects any policy error. Write and Read go
 * through that SslStream; Read pulls at most 500 bytes at a time into an internal buffer and hands
 * them out across calls. On a reset or aborted connection, Write and Read reopen the tunnel
 * without retrying the data, while other failures close it. Open, Close, Write, Read and
 * SetTimeouts each clear the shared TlsTunnelData error first and record failures into its high or
 * low 16 bits.
 */
using System;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Cryptography.X509Certificates;
using Microsoft.Win32;

namespace BRANOBEX
{
    /// <summary>
    /// Provides methods for managing TLS tunnel.
    /// </summary>
    internal class TlsTunnel
    {
        /// <summary>
        /// Both connection fields are null before Open and after any close; Write and Read test
        /// only mSslStream to decide whether the tunnel is usable.
        /// </summary>
        private TcpClient mClient                       = null;
        private SslStream mSslStream                    = null;
        private TlsTunnelData mTunnelData               = null;
        private X509Certificate mCertificate            = null;
        /// <summary>
        /// Upper bound both for one SslStream read and for the caller's read position plus the
        /// requested count in Read.
        /// </summary>
        private const int RECEIVE_BUFFER_SIZE           = 500;
        private byte[] receiveBuffer;
        /// <summary>
        /// Read state: dataCollected counts bytes taken from the stream into receiveBuffer, and
        /// dataTransfered counts how many of them have already been copied to callers. A
        /// dataCollected of 0 means the next Read fetches fresh data.
        /// </summary>
        private int dataCollected                       = 0;
        private int dataTransfered                      = 0;

        /// <summary>
        /// Gets the last internal number error.
        /// </summary>
        /// <value>
        /// The last error number.
        /// </value>
        public uint LastError
        {
            get
            {
                // Packed as tunnel error << 16 | driver error; for example, a failed ping in Open
                // leaves 0x10022001.
                return mTunnelData.LastError;
            }
        }

        /// <summary>
        /// Fixed waits in milliseconds for the ping, the TCP connect and the TLS handshake in Open;
        /// SetTimeouts does not change them.
        /// </summary>
        private int mDefaultPingTimeout = 1000;
        private int mDefaultConnectTimeout = 5000;
        private int mDefaultAuthenticateTimeout = 5000;

        /// <summary>
        /// Initializes a new instance of the <see cref="TlsTunnel"/> class.
        /// </summary>
        /// <param name="IEDAddr">The ied addr.</param>
        /// <param name="BayAddr">The bay addr.</param>
        /// <param name="IPAddr">The ip addr.</param>
        /// <param name="port">The port.</param>
        public TlsTunnel(uint IEDAddr, uint BayAddr, string IPAddr, int port)
        {
            // port is the local client port; the server port comes from TlsTunnelData and is fixed
            // at 4422.
            mTunnelData = new TlsTunnelData(IEDAddr, BayAddr, IPAddr, port);
        }

        /// <summary>
        /// Opens the TLS tunnel.
        /// </summary>
        /// <returns>
        /// True if tunnel successfuly opened. False, otherwise.
        /// </returns>
        public bool Open()
        {
            AdvDiag.Log($"TlsTunnel Open() ipAddress: {mTunnelData.ServerIp}, port: {mTunnelData.ServerPort}");
            // Clearing here means nothing from an earlier call survives a successful open. Write
            // and Read set their reset code only after ReopenConnection returns, so this clearing
            // does not erase it.
            mTunnelData.ClearLastErrorNumber();
            bool isOpened = false;

            // When the ping check fails, no socket is created and both error halves are set in the
            // else branch.
            if (CheckIpCommunication(mTunnelData.ServerIp))
            {
                try
                {
                    #region Connect TCP
                    AdvDiag.Log("TlsTunnel Open() initializing TcpClient");
                    // Binds the socket's local side to ClientPort on every interface before
                    // connecting; with port 0 the operating system picks the port.
                    IPEndPoint localHost = new IPEndPoint(IPAddress.Any, mTunnelData.ClientPort);
                    mClient = new TcpClient(localHost);

                    AdvDiag.Log("TlsTunnel Open() connecting TcpClient");
                    IAsyncResult asyncConnectResult = mClient.BeginConnect(mTunnelData.ServerIp, mTunnelData.ServerPort, null, null);
                    // BeginConnect plus WaitOne bounds the connect to mDefaultConnectTimeout,
                    // which is 5000 ms.
                    bool connectFailed = !asyncConnectResult.AsyncWaitHandle.WaitOne(mDefaultConnectTimeout, exitContext: false);

                    // EndConnect blocks until the attempt finishes, so it is called only when the
                    // socket already reports connected. A timed-out attempt is abandoned, and the
                    // socket is closed below.
                    if (mClient.Connected)
                    {
                        mClient.EndConnect(asyncConnectResult);
                    }
                    asyncConnectResult.AsyncWaitHandle.Close();

                    // Covers both a wait that ran out and an attempt that finished without
                    // connecting. The code is stored as a driver error, so LastError becomes
                    // 0x00001004.
                    if (connectFailed || !mClient.Connected)
                    {
                        AdvDiag.Log("TlsTunnel Open() client failed to connect - timeout");
                        CloseStreamAndClient();
                        mTunnelData.SetDriverLastError(TlsTunnelData.TlsError.TUNNEL_CLIENT_FAILED_TO_CONNECT);
                        AdvDiag.Log("TlsTunnel Open() failed");
                        return false;
                    }
                    #endregion
                    #region SSL/TLS client
                    AdvDiag.Log("TlsTunnel Open() initializing remoteCertCallback");
                    RemoteCertificateValidationCallback remoteCertCallback = ValidateServerCertificate;

                    AdvDiag.Log("TlsTunnel Open() initializing SslStream");
                    // leaveInnerStreamOpen is false, so closing the SslStream also closes the
                    // TcpClient's network stream.
                    mSslStream = new SslStream(mClient.GetStream(), false, remoteCertCallback, null);
                    AdvDiag.Log("TlsTunnel Open() SslStream initialized");

                    AdvDiag.Log("TlsTunnel Open() starting authentication operation");
                    // ServerIp is passed as the target host, so the server certificate must match
                    // that name or address for ValidateServerCertificate to see no policy errors.
                    IAsyncResult asyncAuthenticateResult = mSslStream.BeginAuthenticateAsClient(mTunnelData.ServerIp, null, null);
                    bool authenticateFailed = !asyncAuthenticateResult.AsyncWaitHandle.WaitOne(mDefaultAuthenticateTimeout, exitContext: false);
                    // Follows the same pattern as the connect: EndAuthenticateAsClient is called
                    // only once the stream is authenticated, so a timed-out or rejected handshake
                    // is never waited on.
                    if (mSslStream.IsAuthenticated)
                    {
                        mSslStream.EndAuthenticateAsClient(asyncAuthenticateResult);
                    }
                    asyncAuthenticateResult.AsyncWaitHandle.Close();

                    if (authenticateFailed || !mSslStream.IsAuthenticated)
                    {
                        AdvDiag.Log("TlsTunnel Open() authentication failed - timeout");
                        CloseStreamAndClient();
                        mTunnelData.SetDriverLastError(TlsTunnelData.TlsError.TUNNEL_CLIENT_FAILED_TO_CONNECT);
                        AdvDiag.Log("TlsTunnel Open() failed");
                        return false;
                    }
                    #endregion
                    isOpened = true;
                }
                catch (Exception ex)
                {
                    // Any exception from the steps above closes whatever was created and stores
                    // driver code 0x2001.
                    CloseStreamAndClient();
                    AdvDiag.Log($"TlsTunnel Open() exception: {ex.ToString()}");
                    mTunnelData.SetDriverLastError(TlsTunnelData.TlsError.CLIENT_CANNOT_CREATE_PHYSICAL_CONNECTION);
                }
            }
            else
            {
                // Sets both halves: driver 0x2001 goes in the low word and tunnel 0x1002 in the
                // high word, giving LastError 0x10022001.
                mTunnelData.SetDriverLastError(TlsTunnelData.TlsError.CLIENT_CANNOT_CREATE_PHYSICAL_CONNECTION);
                mTunnelData.SetTunnelLastError(TlsTunnelData.TlsError.TUNNEL_CANNOT_OPEN_PHYSICAL_CONNECTION);
            }

            AdvDiag.Log($"TlsTunnel Open() ended with status: {isOpened.ToString()}");
            return isOpened;
        }

        private bool CheckIpCommunication(string ipAddress)
        {
            AdvDiag.Log($"TlsTunnel CheckIpCommunication() started with ipAddress: {ipAddress}");
            bool isCommEnabled = false;
           
            try
            {
                // When ping is turned off in the registry, reachability is assumed and Open goes
                // straight to the TCP connect.
                if (IsPingEnabled())
                { 
                    Ping service = new Ping();
                    // Any status other than Success, or an exception such as an unresolvable host
                    // name, makes the check fail.
                    isCommEnabled = service.Send(ipAddress, mDefaultPingTimeout).Status.Equals(IPStatus.Success);
                }
                else
                {
                    isCommEnabled = true;
                    AdvDiag.Log($"TlsTunnel CheckIpCommunication() Ping() skipped");
                }
            }
            catch (Exception ex)
            {
                AdvDiag.Log($"TlsTunnel CheckIpCommunication() exception: {ex.ToString()}");
            }
            AdvDiag.Log($"TlsTunnel CheckIpCommunication() ended with status: {isCommEnabled.ToString()}");
            return isCommEnabled;
        }

        private bool IsPingEnabled()
        {
            try
            {
                string isPingEnabledString = string.Empty;
                RegistryKey key = null;
                bool isPingEnabled;

                // Reads the parent of the key that AdvDiag uses; a missing key leaves the string
                // empty, which counts as enabled.
                key = Registry.CurrentUser.OpenSubKey(@"Software\Zallanex Electric\FennoZa S1 Studio");
                if (key != null)
                {
                    // The default "true" covers a missing value. A value that is not a string,
                    // such as a DWORD, makes the as cast yield null, which also counts as enabled.
                    isPingEnabledString = key.GetValue("PingEnabled", "true") as string;
                }

                // Only a string that bool.TryParse reads as false turns ping off: "False" gives
                // false, while "no", an empty string or a missing value all give true.
                return (string.IsNullOrEmpty(isPingEnabledString) || !bool.TryParse(isPingEnabledString, out isPingEnabled)) || isPingEnabled;
            }
            catch (Exception ex)
            {
                AdvDiag.Log($"TlsTunnel IsPingEnabled() exception: {ex.ToString()}");
            }
            // Reached only after an exception, such as denied registry access, and in that case
            // pinging stays on.
            return true;
        }
      
        private bool ValidateServerCertificate(object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors sslPolicyErrors)
        {
            AdvDiag.Log("TlsTunnel ValidateServerCertificate() started");
            if (certificate == null)
            {
                AdvDiag.Log("TlsTunnel ValidateServerCertificate() recieved null certificate");
            }

            mCertificate = certificate;

            // Any policy error, such as a name mismatch or an untrusted chain, rejects the server.
            // The handshake then fails, and Open stores TUNNEL_CLIENT_FAILED_TO_CONNECT.
            bool isValid = sslPolicyErrors == SslPolicyErrors.None;
            if (!isValid)
            {
                AdvDiag.Log($"TlsTunnel ValidateServerCertificate() policy errors: {sslPolicyErrors}");
            }

            AdvDiag.Log($"TlsTunnel ValidateServerCertificate() returned {isValid}");
            return isValid;
        }

        /// <summary>
        /// Closes the TLS tunnel.
        /// </summary>
        public void Close()
        {
            AdvDiag.Log("TlsTunnel Close() started");
            mTunnelData.ClearLastErrorNumber();
            // CloseStreamAndClient returns false when there was no SslStream, so closing an
            // already closed or never opened tunnel sets driver code 0x2004.
            if (!CloseStreamAndClient())
            {
                AdvDiag.Log("TlsTunnel Close() failed - CLIENT_NO_PHYSICAL_CONNECTION_TO_CLOSE");
                mTunnelData.SetDriverLastError(TlsTunnelData.TlsError.CLIENT_NO_PHYSICAL_CONNECTION_TO_CLOSE);
            }
            AdvDiag.Log("TlsTunnel Close() ended");
        }

        private bool CloseStreamAndClient()
        {
            // The result reflects only whether an SslStream existed; a missing TcpClient is logged
            // but does not change it.
            bool status = true;
            AdvDiag.Log("TlsTunnel CloseStreamAndClient() started");
            
            #region SSL/TLS client
            AdvDiag.Log("TlsTunnel CloseStreamAndClient() closing SslStream");
            // The stream is closed before the client it wraps. Both fields are set to null, so
            // later calls see a closed tunnel and a second close finds nothing to close.
            if (mSslStream != null)
            {
                mSslStream.Close();
                mSslStream = null;
                AdvDiag.Log("TlsTunnel CloseStreamAndClient() SslStream closed");
            }
            else
            {
                status = false;
                AdvDiag.Log("TlsTunnel CloseStreamAndClient() no SslStream to close");
            }
            #endregion SSL/TLS client

            #region Close TCP
            AdvDiag.Log("TlsTunnel CloseStreamAndClient() closing TcpClient");
            if (mClient != null)
            {
                mClient.Close();
                mClient = null;
                AdvDiag.Log("TlsTunnel CloseStreamAndClient() TcpClient closed");
            }
            else
            {
                AdvDiag.Log("TlsTunnel CloseStreamAndClient() no TcpClient to close");
            }
            #endregion Close TCP
            AdvDiag.Log($"TlsTunnel CloseStreamAndClient() ended with status: {status}");
            return status;
        }

        private bool ReopenConnection()
        {
            // Releases the old socket and stream first, because Open overwrites mClient and
            // mSslStream; Open then clears LastError.
            CloseStreamAndClient();
            return Open();
        }

        /// <summary>
        /// Writes data to TLS tunnel.
        /// </summary>
        /// <param name="lpBuf">Address for buffer that contains data to be written to the TLS tunnel.</param>
        /// <param name="dwToWrite">Number of bytes to write from buffer</param>
        /// <param name="dwWritten">Number of bytes actualy written</param>
        /// <returns>
        /// True if data was successfuly written. False, otherwise.
        /// </returns>
        public bool Write(byte[] lpBuf, uint dwToWrite, ref uint dwWritten)
        {
            AdvDiag.Log($"TlsTunnel Write() started with dwToWrite: {dwToWrite}");
            bool writeStatus = false;
            mTunnelData.ClearLastErrorNumber();

            if (mSslStream != null)
            {
                try
                {
                    AdvDiag.Log("TlsTunnel Write() starting write to mSslStream");
                    // SslStream.Write either sends all bytes or throws, so a normal return means
                    // dwToWrite bytes went out.
                    mSslStream.Write(lpBuf, 0, (int) dwToWrite);
                    dwWritten = dwToWrite;
                    writeStatus = true;
                    AdvDiag.Log("TlsTunnel Write() write to stream ended successfully");
                }
                catch (System.IO.IOException ioEx)
                {
                    SocketException socketException = ioEx.InnerException as SocketException;
                    bool connectionReopened = false;
                    // Only a reset or aborted connection, seen as a SocketException inside the
                    // IOException, triggers a reconnect. Other socket errors and plain IO errors
                    // take the failure path.
                    if (socketException != null &&
                        (socketException.SocketErrorCode == SocketError.ConnectionReset ||
                        socketException.SocketErrorCode == SocketError.ConnectionAborted))
                    {
                        // After a successful reconnect the data is not resent: writeStatus stays
                        // false and dwWritten keeps its old value. The reset code is stored after
                        // Open, so Open's clearing does not erase it.
                        if (ReopenConnection())
                        {
                            AdvDiag.Log(string.Format("TlsTunnel Write() Connection Reset successfuly"));
                            mTunnelData.SetTunnelLastError(TlsTunnelData.TlsError.BRANOBEX_CONNECTION_RESET);
                            connectionReopened = true;
                        }
                    }

                    if (!connectionReopened)
                    {
                        AdvDiag.Log($"TlsTunnel Write() exception: {ioEx.ToString()}");
                        if (socketException != null)
                        {
                            AdvDiag.Log($"TlsTunnel Write() IOException socket error code: {socketException.SocketErrorCode}");
                        }
                        // Closing the tunnel here means later Write and Read calls take the
                        // null-stream branch and report TUNNEL_CLIENT_ABNORMAL_TERMINATION until a
                        // new tunnel is opened.
                        CloseStreamAndClient();
                        dwWritten = 0;
                        mTunnelData.SetTunnelLastError(TlsTunnelData.TlsError.TUNNEL_WRITE_FAILURE);
                    }
                }
                catch (Exception ex)
                {
                    AdvDiag.Log($"TlsTunnel Write() exception: {ex.ToString()}");
                    CloseStreamAndClient();
                    dwWritten = 0;
                    mTunnelData.SetTunnelLastError(TlsTunnelData.TlsError.TUNNEL_WRITE_FAILURE);
                }
            }
            else
            {
                AdvDiag.Log("TlsTunnel Write() mSslStream == null");
                // Tunnel codes go to the high word, so 0x1005 here gives LastError 0x10050000.
                mTunnelData.SetTunnelLastError(TlsTunnelData.TlsError.TUNNEL_CLIENT_ABNORMAL_TERMINATION);
            }

            AdvDiag.Log($"TlsTunnel Write() ended with status: {writeStatus.ToString()}");
            return writeStatus;
        }


        /// <summary>
        /// Reads data from TLS tunnel.
        /// </summary>
        /// <param name="msg">Pointer to buffer that receives the data read from the tunnel.</param>
        /// <param name="dwToRead">Number of bytes to read from the buffer</param>
        /// <param name="dwRead">Number of bytes actualy read from the buffer</param>
        /// <param name="bRemoveBlock">Indicates whether the data block that has been read for 
        /// given station number and bay number shall be removed from the data block buffer.</param>
        /// <param name="dwTimeout">Specifies a time-out interval, in milliseconds</param>
        /// <returns>
        /// True if data was successfuly read. False, otherwise.
        /// </returns>
        public bool Read(byte[] msg, int dwToRead, ref uint dwRead, bool bRemoveBlock, int dwTimeout)
        {
            AdvDiag.Log($"TlsTunnel Read() started with dwToRead: {dwToRead},  bRemoveBlock: {bRemoveBlock}, dwTimeout: {dwTimeout}");
            bool readStatus = false;
            mTunnelData.ClearLastErrorNumber();

            if (null != mSslStream)
            {
                // This call's timeout replaces, for receiving, any timeout set by SetTimeouts, on
                // both the socket and the stream.
                mClient.ReceiveTimeout = dwTimeout;
                mSslStream.ReadTimeout = dwTimeout;
                // bRemoveBlock drops any bytes left from the previous fetch, which forces a new
                // stream read.
                if (bRemoveBlock)
                {
                    dataCollected = 0;
                }

                if (0 == dataCollected)
                {
                    try
                    {
                        AdvDiag.Log("TlsTunnel Read() reading mSslStream");
                        receiveBuffer = new byte[RECEIVE_BUFFER_SIZE];
                        // One read returns what is available, up to 500 bytes, and not necessarily
                        // a full message. A result of 0 means the stream has ended, and the call
                        // then returns false without setting an error.
                        dataCollected = mSslStream.Read(receiveBuffer, 0, RECEIVE_BUFFER_SIZE);
                        AdvDiag.Log($"TlsTunnel Read() dataCollected: {dataCollected}");
                        dataTransfered = 0;
                    }
                    catch (System.IO.IOException ioEx)
                    {
                        SocketException socketException = ioEx.InnerException as SocketException;
                        bool connectionReopened = false;
                        if (socketException != null &&
                            (socketException.SocketErrorCode == SocketError.ConnectionReset ||
                            socketException.SocketErrorCode == SocketError.ConnectionAborted))
                        {
                            // As in Write, a reset or abort triggers a reconnect but nothing is
                            // read: dataCollected stays 0 and the call returns false with the
                            // reset code in the high word.
                            if (ReopenConnection())
                            {
                                AdvDiag.Log(string.Format("TlsTunnel Read() Connection Reset"));
                                mTunnelData.SetTunnelLastError(TlsTunnelData.TlsError.BRANOBEX_CONNECTION_RESET);
                                connectionReopened = true;
                            }
                        }
                        
                        if (!connectionReopened)
                        {
                            AdvDiag.Log($"TlsTunnel Read() ioException: {ioEx.ToString()}");
                            if (socketException != null)
                            {
                                AdvDiag.Log($"TlsTunnel Read() IOException socket error code: {socketException.SocketErrorCode}");
                            }
                            CloseStreamAndClient();
                            // A read timeout surfaces as an IOException that is not a reset, so it
                            // lands here and also closes the tunnel.
                            mTunnelData.SetTunnelLastError(TlsTunnelData.TlsError.TUNNEL_RECEIVED_DATA_TIMEOUT);
                        }
                    }
                    catch (Exception ex)
                    {
                        AdvDiag.Log($"TlsTunnel Read() exception: {ex.ToString()}");
                        CloseStreamAndClient();
                        mTunnelData.SetTunnelLastError(TlsTunnelData.TlsError.TUNNEL_RECEIVED_DATA_TIMEOUT);
                    }
                }
                if (0 != dataCollected)
                {
                    AdvDiag.Log($"TlsTunnel Read() user requests {dwToRead} bytes of data");
                    // The check adds the full request to the position, not just the bytes pending.
                    // With dataTransfered 200 and dwToRead 400, 600 exceeds 500 and the call fails
                    // even if only 50 bytes remain; those bytes stay for a later call.
                    if (dataTransfered + dwToRead > RECEIVE_BUFFER_SIZE)
                    {
                        mTunnelData.SetTunnelLastError(TlsTunnelData.TlsError.TUNNEL_RECEIVED_DATA_BUFFER_TOO_SMALL);
                        AdvDiag.Log($"TlsTunnel Read() failed with status: false, TUNNEL_RECEIVED_DATA_BUFFER_TOO_SMALL");
                        return false;
                    }

                    // Copies the smaller of the request and what remains. With 120 bytes collected
                    // and dwToRead 50, three calls return 50, 50 and 20, and the third resets
                    // dataCollected so the next call reads the stream.
                    int toCopy = Math.Min(dwToRead, dataCollected - dataTransfered);
                    // Each chunk is written at index 0 of msg, so the caller must consume it
                    // before the next call overwrites it.
                    Array.Copy(receiveBuffer, dataTransfered, msg, 0, toCopy);
                    AdvDiag.Log($"TlsTunnel Read() transfered {toCopy} bytes of data");
                    dwRead = (uint) toCopy;
                    dataTransfered += toCopy;
                    AdvDiag.Log($"TlsTunnel Read() user recieved {dataTransfered}/{dataCollected} bytes of data up to now");
                    if (dataTransfered >= dataCollected)
                    {
                        dataCollected = 0;
                        AdvDiag.Log($"TlsTunnel Read() user recieved all data");
                    }
                    else
                    {
                        AdvDiag.Log($"TlsTunnel Read() there is still {dataCollected - dataTransfered} bytes of data awaiting for transfer");
                    }
                    readStatus = true;
                }
            }
            else
            {
                AdvDiag.Log("TlsTunnel Read() mSslStream==null");
                mTunnelData.SetTunnelLastError(TlsTunnelData.TlsError.TUNNEL_CLIENT_ABNORMAL_TERMINATION);
            }

            AdvDiag.Log($"TlsTunnel Read() ended with status: {readStatus}");
            return readStatus;
        }

        /// <summary>
        /// Sets the timeouts.
        /// </summary>
        /// <param name="timeout">The timeout.</param>
        public void SetTimeouts(int timeout)
        {
            // Sets one value for send and receive on both the socket and the TLS stream; a later
            // Read replaces the receive values with its own timeout.
            mTunnelData.ClearLastErrorNumber();

            AdvDiag.Log($"TlsTunnel SetTimeouts() started with timeout: {timeout}");

            // Before Open or after a close both fields are null, and the call changes nothing.
            if (mClient != null)
            {
                AdvDiag.Log("TlsTunnel SetTimeouts() setting mClient timeout");
                mClient.SendTimeout = timeout;
                mClient.ReceiveTimeout = timeout;
            }

            if (mSslStream != null)
            {
                AdvDiag.Log("TlsTunnel SetTimeouts() setting mSslStream timeout");
                mSslStream.WriteTimeout = timeout;
                mSslStream.ReadTimeout = timeout;
            }
            AdvDiag.Log("TlsTunnel SetTimeouts() ended");
        }
    }
}
