/*
 * Provides the shared base for Courier binary files. It keeps the domain, subdomain, version and
 * reference values that the MCL and PSL derived classes set before each device transfer. The file
 * operations, the open check and the language lookup here are placeholders that return -1, false
 * or an empty string until a derived class overrides them. The two translator methods turn a
 * domain number, or a domain and subdomain pair, into a "number label" text, or null. An
 * authentication-cancelled callback is stored through a virtual setter and raised through a
 * protected helper that does nothing while no callback is set.
 */
using System;
using System.Runtime.ExceptionServices;
using Studio.Data.Model;
using Studio.Data.Driver.File;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Courier
{
    public abstract partial class ACourierBinaryFile : AFileHeadered
    {
        /// <summary>
        /// The callback takes no arguments and returns nothing, so it can only signal that
        /// authentication was cancelled; it carries no detail.
        /// </summary>
        public delegate void AuthenticationCancelled();

        /// <summary>
        /// Stays null until SetAuthenticationCancelledCallback is called, and
        /// CallAuthenticationCancelledCallback checks for null before invoking it.
        /// </summary>
        protected AuthenticationCancelled authCancelledCallback;

        /// <summary>
        /// Domain is reachable only through the protected Domain property. The MCL and PSL classes
        /// assign it in Download and Upload just before extracting from or sending to the device.
        /// </summary>
        private int mDomain;
        private int mSubdomain;
        private int mVersion;
        private string mReference;

        //---------------Construction-------------------

        /// <summary>
        /// Default constructor
        /// </summary>
        public ACourierBinaryFile ()
		{
		}

        #region File operations


        /// <summary>
        /// The base result is -1 regardless of state; a format that supports creation overrides
        /// this.
        /// </summary>
        public override int Create()
        {
            return -1;
        }

        public override int Read()
        {
            return -1;
        }

        /// <summary>
        /// Stores data to file currently opened.
        /// </summary>
        public override int Write()
        {
            return -1;
        }

        public override int DownloadFast()
        {
            return -1;
        }

        protected override int FileHeaderDescriptionLoad()
        {
            return -1;
        }

        protected override int FileHeaderDescriptionStore()
        {
            return -1;
        }

        public override void ReleaseDescriptor()
        {
            return;
        }

        /// <summary>
        /// Reports false, so a base-only instance never counts as holding an open descriptor.
        /// </summary>
        public override bool IsOpened()
        {
            return false;
        }
        #endregion

        #region Properties

        public override string GetLanguageFromFile()
        {
            return string.Empty;
        }

        #endregion


        #region Authentication

        public virtual void SetAuthenticationCancelledCallback(AuthenticationCancelled callback)
        {
            authCancelledCallback = callback;
        }

        #endregion

        #region Translators

        /// <summary>
        /// Only PslSetting, PslConfig and the two menu text domains get a label; both menu text
        /// domains share "IED Config.". Every other value, listed or not, leaves strDomain null and
        /// so returns null. For example, a domain value d equal to PslConfig yields d in decimal, a
        /// space, then "PSL Config".
        /// </summary>
        public string GetDomainString(int domain)
        {
            string strDomain;
            string strPrefix = null;

            strDomain = null;

            switch (domain)
            {
                case (int)eCourierDomain.PslSetting:
                    strDomain = "PSL Settings";
                    break;

                case (int)eCourierDomain.PslConfig:
                    strDomain = "PSL Config";
                    break;

                case (int)eCourierDomain.Iec61870:
                    break;

                case (int)eCourierDomain.MCL:
                    break;

                case (int)eCourierDomain.MCLintegTable:
                    break;

                case (int)eCourierDomain.MenuTextUserFile:
                case (int)eCourierDomain.MenuTextCommonFile:
                    strDomain = "IED Config.";
                    break;

                case (int)eCourierDomain.IEDConfiguration:
                    break;

            }

            // A null or empty label returns null rather than an empty string, so callers must
            // null-check.
            if (!string.IsNullOrEmpty(strDomain))
            {
                strPrefix = String.Format("{0:d} {1}", domain, strDomain);
            }

            return strPrefix;
        }

        /// <summary>
        /// The meaning of a subdomain number depends on the domain. The same subdomain value can
        /// give "PSL Setting Grp1" under PslSetting, "PSL Config Grp1" under PslConfig, or an IED
        /// configuration label under either menu text domain. Any other domain, or an unmatched
        /// subdomain, returns null.
        /// </summary>
        public string GetSubdomainString(int domain, int subdomain)
        {
            string strSubdomain;
            string strPrefix = null;

            strSubdomain = null;

            switch (domain)
            {
                case (int)eCourierDomain.PslSetting:
                    switch (subdomain)
                    {
                        case (int)eCourierPslSettingsSubdomain.Group1:
                            strSubdomain = "PSL Setting Grp1";
                            break;
                        case (int)eCourierPslSettingsSubdomain.Group2:
                            strSubdomain = "PSL Setting Grp2";
                            break;
                        case (int)eCourierPslSettingsSubdomain.Group3:
                            strSubdomain = "PSL Setting Grp3";
                            break;
                        case (int)eCourierPslSettingsSubdomain.Group4:
                            strSubdomain = "PSL Setting Grp4";
                            break;
                    }
                    break;

                case (int)eCourierDomain.PslConfig:
                    switch (subdomain)
                    {
                        case (int)eCourierPslConfigSubdomain.Group1:
                            strSubdomain = "PSL Config Grp1";
                            break;
                        case (int)eCourierPslConfigSubdomain.Group2:
                            strSubdomain = "PSL Config Grp2";
                            break;
                        case (int)eCourierPslConfigSubdomain.Group3:
                            strSubdomain = "PSL Config Grp3";
                            break;
                        case (int)eCourierPslConfigSubdomain.Group4:
                            strSubdomain = "PSL Config Grp4";
                            break;
                    }
                    break;

                case (int)eCourierDomain.Iec61870:
                    break;

                case (int)eCourierDomain.MCL:
                    break;

                case (int)eCourierDomain.MCLintegTable:
                    break;

                case (int)eCourierDomain.MenuTextUserFile:
                case (int)eCourierDomain.MenuTextCommonFile:
                    switch (subdomain)
                    {
                        case (int)eCourierIEDConfigSubdomain.ConfigurationActive:
                            strSubdomain = "IED conf. Active";
                            break;

                        case (int)eCourierIEDConfigSubdomain.ConfigurationInactive:
                            strSubdomain = "IED conf.inact.";
                            break;
                    }
                    break;

                case (int)eCourierDomain.IEDConfiguration:
                    break;

            }

            if (!string.IsNullOrEmpty(strSubdomain))
            {
                // The numeric prefix is the subdomain, not the domain, so a full caption needs
                // both translators.
                strPrefix = String.Format("{0:d} {1}", subdomain, strSubdomain);
            }

            return strPrefix;
        }

        #endregion

        #region Accessing methods

        /// <summary>
        /// Public, so callers can choose the PSL group before Download or Upload. The MCL Download
        /// and Upload methods overwrite it with the active or inactive bank subdomain.
        /// </summary>
        public int Subdomain
        {
            get
            {
                return mSubdomain;
            }
            set
            {
                mSubdomain = value;
            }
        }

        public int Version
        {
            get
            {
                return mVersion;
            }
            set
            {
                mVersion = value;
            }
        }

        /// <summary>
        /// The PSL native transfer calls pass this value and substitute an empty string when it is
        /// null.
        /// </summary>
        public string Reference
        {
            get
            {
                return mReference;
            }
            set
            {
                mReference = value;
            }
        }

        /// <summary>
        /// Protected, so only derived classes choose the Courier domain used by ExtractFromDevice
        /// and SendToDevice.
        /// </summary>
        protected int Domain
        {
            get
            {
                return mDomain;
            }
            set
            {
                mDomain = value;
            }
        }

        /// <summary>
        /// Invokes the stored callback synchronously on the calling thread, and skips it when none
        /// is set.
        /// </summary>
        protected virtual void CallAuthenticationCancelledCallback()
        {
            if (authCancelledCallback != null)
            {
                authCancelledCallback();
            }
        }
        #endregion

        /// <summary>
        /// Both branches call base.Dispose with the same disposing flag from a finally block, so
        /// the base cleanup runs for both explicit disposal and finalization.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
			if (disposing)
			{
				//Managed resources will be released automacticaly :-)
				try
				{
					;
				}
				finally
				{
					base.Dispose(disposing);
				} 
			}
			else
			{
				//Unmanaged resources only :-)
				try
				{
					;
				}
				finally
				{
					base.Dispose(disposing); 
				} 
			}
        }
    }
}
