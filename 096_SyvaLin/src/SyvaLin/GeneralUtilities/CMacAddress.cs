/*
 * Checks a MAC address written as six '.'-separated groups and, when it passes, stores a
 * normalised form that HexMacAddress returns. IsValid must be called before reading that property.
 * IsValid uppercases the stored raw text, checks each group with isValidHexNumber and isHexChar,
 * then reads every group as hex or as decimal depending on the longest group.
 */
using System;
using System.Linq;

namespace SyvaLin.GeneralUtilities
{
    public class CMacAddress
    {
        /// <summary>
        /// This is the text as given to the constructor; IsValid replaces it with its uppercase
        /// form.
        /// </summary>
        private string m_strRawMacAddress;
        /// <summary>
        /// This stays "" until IsValid succeeds, and a failed decimal conversion clears it again.
        /// </summary>
        private string m_strHexMacAddress;

        public CMacAddress(string strMacAddress)
        {
            m_strRawMacAddress = strMacAddress;
            m_strHexMacAddress = "";
        }

        public bool IsValid()
        {
            bool bIsValid = false;

            if (String.IsNullOrEmpty(m_strRawMacAddress))
            {
                return  bIsValid;
            }

            m_strRawMacAddress = m_strRawMacAddress.ToUpperInvariant();
            string strSeparator = ".";
            char[] delimiter = strSeparator.ToCharArray();

            // Only '.' separates groups, so colon- or dash-separated text forms a single group and
            // fails the count of six.
            var fields = m_strRawMacAddress.Split(delimiter);
            var iLen = fields.Count();
            
            if (iLen != 6)
            {
                return bIsValid;
            }

            var iMaxLen = 0;
            var iMinLen = 0;
            bIsValid = true;

            foreach (var strItem in fields)
            {
                iMaxLen = Math.Max(iMaxLen, strItem.Length);
                iMinLen = Math.Min(iMinLen, strItem.Length);

                bIsValid = bIsValid && isValidHexNumber(strItem);
            }

            if (!bIsValid)
            {
                return bIsValid;
            }

            // The longest group decides how every group is read. If no group is longer than two
            // characters, all groups are hex and the uppercased raw text is kept as it is; for
            // example, "0a.1b.2c.3d.4e.5f" becomes "0A.1B.2C.3D.4E.5F".
            switch (iMaxLen)
            {
                case 1:
                case 2:
                    {
                        m_strHexMacAddress = m_strRawMacAddress;
                        bIsValid = true;
                        break;
                    }
                // Any three-character group makes every group decimal, including the shorter ones.
                // For example, "192.168.1.10.0.255" becomes "C0.A8.01.0A.00.FF". A group holding a
                // hex letter, such as "A", fails Convert.ToInt32 and makes the whole address
                // invalid.
                case 3:
                    {
                        bIsValid = true;
                        m_strHexMacAddress = "";
                        Int32 iTmp = -1;
                        var strHexItems = new string[iLen];

                        for (int ix = 0; ix < iLen; ix++)
                        {
                            try
                            {
                                iTmp = Convert.ToInt32( fields[ix] );
                            }
                            catch (Exception)
                            {
                                iTmp = -1;
                            }
                            strHexItems[ix] = "";

                            if ((iTmp >= 0) && (iTmp <= 255))
                            {
                                strHexItems[ix] = iTmp.ToString("X2");
                                if (!String.IsNullOrEmpty(m_strHexMacAddress))
                                {
                                    m_strHexMacAddress += strSeparator;
                                }
                                m_strHexMacAddress += strHexItems[ix];
                            }
                            else
                            {
                                bIsValid = false;
                            }
                        }

                        if (bIsValid == false)
                        {
                            m_strHexMacAddress = "";
                        }
                        break;
                    }
                default:
                    {
                        bIsValid = false;
                        break;
                    }
            }
          return bIsValid;
        }

        public string HexMacAddress
        {
            get
            {
                return m_strHexMacAddress;
            }
        }

        private bool isValidHexNumber(string strItem)
        {
            bool bIsValid = false;

            // Three characters can only be decimal, since a hex byte has at most two digits.
            // Values outside 0 to 255, such as "256" or "-12", are rejected.
            if (strItem.Length == 3)
            {
                // best way to differentiate HEX from DEC is 3 digits present, can not be HEX (2 digits) 
                Int32 iVal;
                try
                {
                    iVal = Convert.ToInt32(strItem);
                }
                catch (Exception)
                {
                    bIsValid= false;
                    return bIsValid;
                }

                bIsValid = ((iVal >= 0) && (iVal <= 255));

            }
            else if (strItem.Length == 1)
            {
                // is a HEX number
                bIsValid = isHexChar(strItem);
            }
            else if (strItem.Length == 2)
            {
                // is a potential HEX number
                bIsValid = isHexChar(strItem.Substring(0, 1));
                bIsValid = bIsValid && isHexChar(strItem.Substring(1, 1));
            }
            else
            {
                // can't be HEX number
                bIsValid = false;
            }

            return bIsValid;
        }

        private bool isHexChar(string strItem)
        {
            // Accepts exactly one character in 0-9 or A-F. Uppercasing first means lowercase a-f
            // also pass.
            strItem = strItem.ToUpperInvariant();

            bool bIsValid = false;

            bIsValid = (strItem.Length == 1);
            if (bIsValid)
            {
                bIsValid = ((strItem[0] >= 'A') && (strItem[0] <= 'F')) || ((strItem[0] >= '0') && (strItem[0] <= '9'));
            }

            return bIsValid;
        }
    }
}
