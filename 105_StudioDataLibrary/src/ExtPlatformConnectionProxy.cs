/*
 * Two abstract proxies for external-platform connections, one over a serial port and one over
 * SFTP. The serial variant tests the link by reusing the static port-open test of
 * SerialConnectionProxy on its own data. It keeps the outcome in mOpenConnectionResult, which
 * OpenConnectionResult returns. The SFTP variant shows the bay bus address and reports every test
 * as successful.
 */
using System;
using System.Text;
using Studio.Data.Model.Configuration.Connection;
using Melrovex.Globalization;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Library
{
    public abstract class SerialExtPlatformConnectionProxy : GenericConnectionProxy<DataSerialExtPlatformConnection>
    {
        /// <summary>
        /// Starts at Success; the serial Test overwrites it on success and ORs each failure code
        /// into it.
        /// </summary>
        protected OpenConnectionResultEnum mOpenConnectionResult = OpenConnectionResultEnum.Success; //< Open connection result value.

        public override OpenConnectionResultEnum OpenConnectionResult
        {
            get { return mOpenConnectionResult; }
        }
        #region Public methods

        protected SerialExtPlatformConnectionProxy(DataSerialExtPlatformConnection element)
            : base(element) { }

        #endregion Public methods

        /// <summary>
        /// Gets the element type name.
        /// </summary>
        public override string TypeName
        {
            get { return LanguageResources.GetString("SerialExtPlatformConnection"); }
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
        #endregion Properties in property grid

        #region GenericConnectionProxy<DataSerialExtPlatformConnection> Members

        /// <summary>
        /// Checks the cancel flag first, then opens and closes the configured port. On success the
        /// stored result is replaced by Success. On failure the new code is OR-combined with the
        /// stored one, so codes from earlier failed tests stay in the value until a later test
        /// succeeds.
        /// </summary>
        public override bool Test()
        {
            if (Canceled)
                return false;

            OpenConnectionResultEnum ret = SerialConnectionProxy.Test(TypedData);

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

        #endregion
    }

    public abstract class SFTPExtPlatformConnectionProxy : GenericConnectionProxy<DataSFTPExtPlatformConnection>
    {
        /// <summary>
        /// Not initialized, so it holds the enum's default value unless a subclass assigns it.
        /// </summary>
        protected OpenConnectionResultEnum mOpenConnectionResult;

        public override OpenConnectionResultEnum OpenConnectionResult
        {
            get { return mOpenConnectionResult; }
        }

        #region Public methods

        protected SFTPExtPlatformConnectionProxy(DataSFTPExtPlatformConnection element)
            : base(element) { }

        #endregion Public methods

        /// <summary>
        /// Gets the element type name.
        /// </summary>
        public override string TypeName
        {
            get { return LanguageResources.GetString("SFTPExtPlatformConnection"); }
        }

        #region Properties in property grid

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("BayAddressData"), GlobalizedDescription("BayAddressData")]
        public String SCBayAddress
        {
            get
            {
                return TypedData.Bus.ToString();
            }
        }
        #endregion Properties in property grid

        #region GenericConnectionProxy<DataSFTPExtPlatformConnection> Members

        /// <summary>
        /// Reports success without contacting the platform and without checking the cancel flag.
        /// </summary>
        public override bool Test()
        {
            return true;
        }

        #endregion
    }
}
