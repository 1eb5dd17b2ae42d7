/*
 * Abstract proxy for a serial connection. It shows port, baud rate, relay address and transmit
 * delay in the property grid, and tests the link by opening and closing the configured COM port
 * through System.IO.Ports. A static Test does the port work and maps each exception to an
 * OpenConnectionResultEnum code. The instance Test adds the cancel check and keeps the outcome for
 * OpenConnectionResult. Helpers convert stored integer codes for stop bits and parity.
 */
using System;
using System.Text;
using Studio.Data.Model.Configuration.Connection;
using Melrovex.Globalization;
using Studio.Data.Library.Device.Connection;
using System.IO.Ports;

namespace Studio.Data.Library
{
    public abstract class SerialConnectionProxy : GenericConnectionProxy<DataSerialConnection>
    {

        /// <summary>
        /// Starts at Success; a successful Test replaces it with Success, and a failed one ORs the
        /// failure code into it.
        /// </summary>
        protected OpenConnectionResultEnum mOpenConnectionResult = OpenConnectionResultEnum.Success; //< Open connection result value.

        #region Public methods

        protected SerialConnectionProxy(DataSerialConnection element)
            : base(element) { }

        #endregion Public methods

        /// <summary>
        /// Gets the element type name.
        /// </summary>
        public override string TypeName
        {
            get { return LanguageResources.GetString("SerialConnection"); }
        }

        #region Properties in property grid

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("COMPort"), GlobalizedDescription("COMPort")]
        public String SCPort
        {
            get
            {
                return TypedData.Port;
            }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("BaudRate"), GlobalizedDescription("BaudRate")]
        public String SCBaundRate
        {
            get
            {
                return TypedData.BaudRate.ToString();
            }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("RelayAddress"), GlobalizedDescription("RelayAddress")]
        public String SCRelayAddress
        {
            get { return TypedData.Address.ToString(); }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("Transmit&Delay"), GlobalizedDescription("Transmit&Delay")]
        public String SCTransmitionDelay
        {
            get { return TypedData.TransmitDelay.ToString(); }
        }

        #endregion Properties in property grid

        public override OpenConnectionResultEnum OpenConnectionResult
        {
            get { return mOpenConnectionResult; }
        }


        #region Serial connection management public methods

        /// <summary>
        /// 1 gives one stop bit and 2 gives two; any other value, such as 0 or 3, gives
        /// StopBits.None.
        /// </summary>
        protected static StopBits IntToStopBits(int stopBits)
        {
            switch (stopBits)
            {
                case 1:
                    return StopBits.One;
                case 2:
                    return StopBits.Two;
                default:
                    return StopBits.None;
            }
        }

        /// <summary>
        /// 1 maps to odd parity and 2 to even parity; any other stored value gives no parity.
        /// </summary>
        protected static Parity IntToParity(int parity)
        {
            switch (parity)
            {
                case 1:
                    return Parity.Odd;
                case 2:
                    return Parity.Even;
                default:
                    return Parity.None;
            }
        }

        /// <summary>
        /// Error codes for the serial connection.
        /// </summary>
        public enum SerialConnectionProxyErrorsEnum
        {
            OK = 0,
            LibraryLoadingFailed = 1,
            LibraryNotInitialized = 2,
            OpenedAlready = 3,
            InternalError = 4,
            EquipmentError = 5,
            COMPortInUse = 6,
            InvalidPassword = 7
        };

        /// <summary>
        /// Builds a port from the stored name, baud rate, parity and data length, then opens it.
        /// Stop bits are not passed, so the SerialPort default applies. ArgumentOutOfRangeException
        /// derives from ArgumentException, so it must be caught first to report wrong parameters
        /// rather than a wrong port name. The finally block closes and disposes the port on every
        /// path, so a successful test leaves it free. The ext-platform serial proxy also calls this
        /// with its own data.
        /// </summary>
        internal static OpenConnectionResultEnum Test(DataSerialConnection TypedData)
        {
            SerialPort serialPort = null;
            try
            {
                serialPort = new SerialPort(TypedData.Port, TypedData.BaudRate, IntToParity(TypedData.Parity), TypedData.DataLen);
                serialPort.Open();

            }
            // Catch all possible exceptions that may occur while testing a serial connection
            catch (InvalidOperationException)
            {
                return OpenConnectionResultEnum.PortIsOpen;
            }
            catch (ArgumentOutOfRangeException)
            {
                return OpenConnectionResultEnum.ParametersAreWrong;
            }
            catch (ArgumentException)
            {
                return OpenConnectionResultEnum.PortNameIsWrong;
            }
            catch (System.IO.IOException)
            {
                return OpenConnectionResultEnum.PortNameIsWrong;
            }
            catch (UnauthorizedAccessException)
            {
                return OpenConnectionResultEnum.UnauthorizedState;
            }
            catch (Exception)
            {
                return OpenConnectionResultEnum.Error;
            }
            finally
            {
                if (serialPort != null)
                {
                    serialPort.Close();
                    serialPort.Dispose();
                }
            }
            // Reached only when Open threw nothing.
            return OpenConnectionResultEnum.Success;
        }

        /// <summary>
        /// Checks the cancel flag, then runs the static test. On failure the new code is
        /// OR-combined with earlier ones; for example, a wrong-name failure followed by an in-use
        /// failure leaves a stored value that combines both codes, until a test succeeds.
        /// </summary>
        public override bool Test()
        {
            if (Canceled)
                return false;

            OpenConnectionResultEnum ret = Test(TypedData);

            if (ret == OpenConnectionResultEnum.Success)
            {
                mOpenConnectionResult = ret;
                return true;
            }
            else
            {
                mOpenConnectionResult |= ret;
                return false;
            }
        }

        /// <summary>
        /// Delegates to the base Close, which saves the last connection parameters and clears the
        /// opened state.
        /// </summary>
        public override bool Close()
        {
            return base.Close();
        }

        /// <summary>
        /// Default hook that reports success and does nothing.
        /// </summary>
        public virtual bool Terminate()
        {
            return true;
        }
        #endregion Serial connection management methods
    }

}
