using System;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;

namespace SyvaLin.GeneralUtilities
{
    public class CAccessAuthorisation
    {
        private DateTime m_dtAuthorisationStart;
        private Boolean m_bAuthorisationStartSet;
        private String m_strUserName = "";
        private String m_strUserPW = "";
        private int m_iMaxPWTime = 9999;
        //

        public CAccessAuthorisation()
        {
        }

        /// <summary>
        /// verifies access to given path (e.g. "/input/recepie")
        /// in case user authorisaton present, its valid and
        /// the target is not protected, true is returned -> all paths accessable
        /// in case user authorisation is either not present or expired
        /// or not valid, true is only returned for ffsdata or ffsapp folder
        /// (= initial indicator of an ach file and setup files.. if any)
        /// -> only this and subfolders are accessible
        /// input:  - String strPath: e.g. "/input/recipe"
        /// </summary>
        public Boolean AccessToPathAllowed(String strPath)
        {
            bool bValid = false;
            if (String.IsNullOrEmpty(strPath)) { return bValid; } // empty path - report, do nothing

            Char[] delimiter = "/".ToCharArray();
            if (strPath.Substring(0, 1) == "/") { strPath = strPath.Remove(0, 1); }
            string[] pathList = strPath.Split(delimiter);
            if (!AuthorisationValid()) // only allowed with data folder
            {
                if (pathList.Count() == 0) { return false; }
                bValid = pathList[0] == "ffsdata" || pathList[0] == "ffsapp";
                return bValid;
            }
            bValid = true;
            return bValid;
        }

        /// <summary>
        /// returns true if access is allowed, if folder needs protection
        /// in case user authorisaton present, its valid and
        /// the target is not protected, true is returned -> all paths accessable
        /// in case user authorisation is either not present or expired
        /// or not valid, true is only returned for ffsdata or ffsapp folder
        /// (= initial indicator of an ach file and setup files.. if any)
        /// -> only this and subfolders are accessible
        /// input:  - String strFolder: e.g. "output"
        /// </summary>
        public Boolean IsFreeFolder(String strFolder)
        {
            Boolean bResult = false;
            if (String.IsNullOrEmpty(strFolder)) { return bResult; } // empty path - report, do nothing
            Char[] delimiter = "/".ToCharArray();
            if (strFolder.Substring(0, 1) == "/") { strFolder = strFolder.Remove(0, 1); }
            strFolder = strFolder.TrimEnd('/');
            string[] folderList = strFolder.Split(delimiter);
            //
            if (folderList.Count() > 1)                     // check access rights, done inside AccessToPathAllowed
            {
                bResult = AccessToPathAllowed(strFolder);
                if (bResult == false) { return bResult; }
                strFolder = folderList[folderList.Count()-1];  // change strFolder to the last item = independent of path  
            }

            if (strFolder == "firmware"|| strFolder == "application")
            {
                bResult = AuthorisationValid();
            }
            else
            {
                bResult = true; // irrelevant of access rights - check is not needed
            }
            return bResult;
        }

        public void setAuthorisation(String strAuthorisation)
        {
        }

        /// <summary>
        /// access is only needed for firmware or application protection
        /// for params etc. the application, login to devices are sufficient
        /// input: void
        /// output: Boolean - valid yes/no
        /// </summary>
        public Boolean AuthorisationValid()
        {
            return false; // temporary defined for prepared dependencies
        }

        /// <summary>
        /// passcode auhorisation check for protected areas
        /// also sets the Authorisation Start Date
        /// input: - String strUserName (min 3 characters)
        ///        - String strUserPW passcode
        /// output: Boolean - valid yes/no
        /// </summary>
        /// <param name="strUserName"></param>
        /// <param name="strUserPW"></param>
        public Boolean setAuthorisationData(String strUserName, String strUserPW)
        {
            m_strUserName = strUserName;
            m_strUserPW = strUserPW;
            m_dtAuthorisationStart = System.DateTime.Now;
            m_bAuthorisationStartSet = true;
            return isUserAuthorisationValid();
        }
        /// <summary>
        /// user authorisation, if set, sets acutal time as start date of allowed timespan
        /// check if permitted operations took longer than "allowed time"
        /// and reset start time to current date and time if protected service is allowed
        /// </summary>
        public int RewindAuthorisationWatch()
        {
            if (!m_bAuthorisationStartSet) { return -1057; }
            m_dtAuthorisationStart = System.DateTime.Now;
            return checkUserAuthorisation();
        }

        /// <summary>
        ///  user authorisation, returns simple validation whether authorisation is given or not
        /// (no indication whether period is expired)
        /// </summary>
        /// <returns></returns>
        public Boolean isUserAuthorisationValid()
        {
            if (checkUserAuthorisationData(m_strUserName, m_strUserPW) != 0) { return false; }
            return true; // is valid
        }
        /// <summary>
        /// user authorisation, returns if user authorisation is given and not expired
        /// </summary>
        /// <returns></returns>
        public int checkUserAuthorisation()
        {
            return checkUserAuthorisationData(m_strUserName, m_strUserPW);
        }

        /// <summary>
        /// m_iMaxPWTime value can be overwritten setting to a value between 0 and 480
        /// default: 9999 (no time limit)
        /// </summary>
        public int PasscodeTimeout
        {
            get { return m_iMaxPWTime; }
            set
            {
                if (value >= 0 && value <= 480) { m_iMaxPWTime = value; }
                else                            { m_iMaxPWTime = 9999; }
            }
        }

        /// <summary>
        /// has to check whether the user is permitted (len, passcode partly encrpyted ...)
        /// user could be also checked whether in user list
        /// NOT a public method
        /// </summary>
        /// <param name="strUserName"></param>
        /// <param name="strUserPW"></param>
        /// <returns></returns>
        private int checkUserAuthorisationData(String strUserName, String strUserPW)
        {
            int iResult = -1;

           
            if (String.IsNullOrEmpty(strUserName) || String.IsNullOrEmpty(strUserPW)) { return -1059; } // no username
            if (strUserName.Length < 3) { return -1055; } // too short
            // 
            String strUserNameExt = "";
            String strKey = "";
            int i;
            Byte[] resultBuffer = new Byte[255];
            strUserNameExt = strUserName;
            strUserNameExt = strUserNameExt.ToUpper();
            strKey = "1234567";
            Byte[] keyBuffer = Encoding.ASCII.GetBytes(strKey);
            while (strUserNameExt.Length < strKey.Length)
            {
                strUserNameExt = strUserNameExt.Insert(strUserNameExt.Length, strUserNameExt[2].ToString());
            }
            Byte[] bufferUserName = Encoding.ASCII.GetBytes(strUserNameExt);

            for (i = 0; i < strUserNameExt.Length; i++)
            { // A-Z = 65..90
                // make short
                int iResult1 = 0;
                iResult1 = bufferUserName[i] - (int)('A');
                //
                if (i < strKey.Length)
                {
                    for (; iResult1 > 9; iResult1 -= 10) ;
                    int j = keyBuffer[i] - (int)('0');
                    iResult1 = iResult1 ^ j;
                    iResult1 = iResult1 + (int)('a');
                    resultBuffer[i] = (Byte)iResult1;
                }
                else
                {
                    int j = resultBuffer[i - strKey.Length] - (int)('a');
                    for (; iResult1 > 9; iResult1 -= 10) ;
                    iResult1 = iResult1 ^ j;
                    // put back
                    resultBuffer[i - strKey.Length] = (Byte)(iResult1 + (int)('a'));
                }
            }
            // add (shifted) username
            int iLenResult = strKey.Length;
            String strUserPassCode = Encoding.ASCII.GetString(resultBuffer, 0, iLenResult);
            iResult = (strUserPW == strUserPassCode) ? 0 : -1056;
            if (iResult == 0)
            {
                iResult = isNotAuthorisationTimeExpired();
            }
            return iResult;
        }


        private int isNotAuthorisationTimeExpired()
        {
            int iResult = -1;
            if (!m_bAuthorisationStartSet) { return -1057; }
            TimeSpan aMinuteDiff = System.DateTime.Now - m_dtAuthorisationStart;
            if (m_iMaxPWTime != 9999)
            {
                iResult = (aMinuteDiff.TotalMinutes > m_iMaxPWTime) ? -1057 : 0;
            }
            else
            {
                iResult = 0; // no test, always ok
            }
            if (iResult < 0) { m_bAuthorisationStartSet = false; }
            return iResult;
        }

    }

}
