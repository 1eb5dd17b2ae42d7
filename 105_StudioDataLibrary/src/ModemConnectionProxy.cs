/*
 * Abstract proxy for a dial-up modem connection. It shows the selected modem, phone number,
 * country and area codes, their use flag and the device address in the property grid. It
 * identifies itself through IsModemConnection and supplies default Dial, HangUp and
 * connection-state members that a concrete modem proxy overrides to drive the line.
 */
using System;
using System.Text;
using Studio.Data.Model.Configuration.Connection;
using Melrovex.Globalization;
using System.ComponentModel;

namespace Studio.Data.Library
{
    public abstract class ModemConnectionProxy : GenericConnectionProxy<DataModemConnection>
    {
        #region Public methods

        protected ModemConnectionProxy(DataModemConnection element)
            : base(element) { }

        #endregion Public methods

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("Modem"), GlobalizedDescription("Modem")]
        public String SCModem
        {
            get
            {
                return TypedData.AvailableModem;
            }
        }
        /// <summary>
        /// Gets the element type name.
        /// </summary>
        public override string TypeName
        {
            get { return LanguageResources.GetString("ModemConnection"); }
        }

        #region Properties in property grid

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("PhoneNumber"), GlobalizedDescription("PhoneNumber")]
        public String SCPhoneNumber
        {
            get
            {
                return TypedData.PhoneNumber;
            }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("CountryCode"), GlobalizedDescription("CountryCode")]
        public String SCCountryCode
        {
            get
            {
                return TypedData.CountryCode;
            }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("AreaCode"), GlobalizedDescription("AreaCode")]
        public String SCAreaCode
        {
            get
            {
                return TypedData.AreaCode;
            }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("UseCountryAndAreaCode"), GlobalizedDescription("UseCountryAndAreaCode")]
        public String SCUseCountryAndAreaCode
        {
            get
            {
                // Shown as a localized Yes/No; the codes themselves appear in their own properties
                // whatever this flag says.
                return LanguageResources.GetString(TypedData.UseCountryAndAreaCode ? "Yes" : "No");
            }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("DeviceAddress"), GlobalizedDescription("DeviceAddress")]
        public int SCRelayAddress
        {
            get { return TypedData.Address; }
        }

        /// <summary>
        /// Returns true so that callers working through IConnectionProxy can tell modem connections
        /// apart from the base default of false.
        /// </summary>
        public override bool IsModemConnection
        {
            get { return true; }
        }

        /// <summary>
        /// Plain auto-property with no logic here; callers and subclasses read and write it.
        /// </summary>
        [Browsable(false)]
        public virtual bool IsNewlyEstablished
        {
            get;
            set;
        }

        /// <summary>
        /// The default does nothing and returns 0, as HangUp does; subclasses define the real
        /// dialing behavior and return codes.
        /// </summary>
        public virtual int Dial()
        {
            return 0;
        }
        
        public virtual int HangUp()
        {
            return 0;
        }

        /// <summary>
        /// By default no connection is reported as established.
        /// </summary>
        public virtual bool IsModemConnectionEstablished()
        {
            return false;
        }

        #endregion Properties in property grid
    }
}
