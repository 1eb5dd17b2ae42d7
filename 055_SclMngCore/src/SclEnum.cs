using System;

namespace SclMng.Core
{
    /// <summary>
    /// Parsing helper for SCL functional-constraint names.
    /// </summary>
    class SclEnum
    {
        public enum FunctionalConstraint
        {
            MX = 0,
            ST = 1,
            CO = 2,//control
            CF = 3,//configuration
            DC = 4,//Description
            SP = 5,
            RP = 6,
            LG = 7,//logging
            BR = 8,//BufferedReport (BRCB)
            GO = 9,//GOOSE
            GS = 10,//GSSE
            SV = 11,
            SE = 12,
            MS = 13,
            US = 14,
            SG = 15,//SettingGroup
            EX = 16,//Extended definition
            SR = 17,
            OR = 18,
            BL = 19,//Blocking
            ALL = 99,//Select all
            NONE = -1
        }

        /// <summary>
        /// Enum.TryParse overwrites ret even on failure, so an unknown or null string is set
        /// back to NONE; numeric strings such as "5" also parse.
        /// </summary>
        public static FunctionalConstraint createFromString(String value)
        {
            FunctionalConstraint ret = FunctionalConstraint.NONE;

            if (!Enum.TryParse(value, out ret))
                ret = FunctionalConstraint.NONE;
            return ret;
        }

    }
}
