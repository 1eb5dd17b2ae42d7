/*
 * Reads installation details from the local machine registry once, in the constructor, and exposes
 * them through read-only properties. The studio package key is tried first and the other package
 * key only when it is missing; if neither exists, or a value is absent, the strings stay "?" and
 * the engineer mode stays false.
 */
using System;
using Microsoft.Win32;
using Microsoft.VisualBasic.CompilerServices;

namespace IEC61850_IED_Configurator
{
    public class cRegistryData
    {
        /// <summary>
        /// Value reported for any detail the registry does not supply.
        /// </summary>
        public const string NODATA = "?";
        private const string PACKAGE_NAME_S1 = "FennoZa S1";
        private const string PACKAGE_NAME_STUDIO = "FennoZa S1 Studio";

        private string m_packageVersion = NODATA;
        private string m_registeredOrganization = NODATA;
        private string m_registeredOwner = NODATA;
        private bool m_engineerMode;

        public cRegistryData()
        {
            string regRoot = string.Empty;

            // A 64-bit process reads under WOW6432Node, where the 32-bit registry view keeps its
            // keys.
            if (Environment.Is64BitProcess)
            {
                regRoot = "Software\\WOW6432Node\\Zallanex Electric";
            }
            else
            {
                regRoot = "Software\\Zallanex Electric";
            }
            
            RegistryKey s1StudioKey = Registry.LocalMachine.OpenSubKey(regRoot + "\\" + PACKAGE_NAME_STUDIO);


            if (s1StudioKey == null)
            {
                s1StudioKey = Registry.LocalMachine.OpenSubKey(regRoot + "\\" + PACKAGE_NAME_S1);
            }

            if (s1StudioKey != null)
            {
                m_packageVersion = Conversions.ToString(s1StudioKey.GetValue("Release", NODATA));
                m_registeredOrganization = Conversions.ToString(s1StudioKey.GetValue("RegisteredOrganization", NODATA));
                m_registeredOwner = Conversions.ToString(s1StudioKey.GetValue("RegisteredOwner", NODATA));
                // EngineerMode defaults to false when absent and is otherwise converted with the
                // Visual Basic boolean rules.
                m_engineerMode = Conversions.ToBoolean(s1StudioKey.GetValue("EngineerMode", false));
                s1StudioKey.Close();
            }
        }

        public string PackageVersion
        {
            get { return m_packageVersion; }
        }

        public string RegisteredOrganisation
        {
            get { return m_registeredOrganization; }
        }

        public string RegisteredOwner
        {
            get { return m_registeredOwner; }
        }

        public bool Engineer_mode
        {
            get { return m_engineerMode; }
        }
    }
}
