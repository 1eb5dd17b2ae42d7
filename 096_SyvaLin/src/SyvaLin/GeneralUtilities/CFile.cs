/*
 * Checks whether a path string can be turned into a full path. The message of the latest failure
 * is kept in one static field shared by all callers, so ErrorMessage reflects only the most recent
 * isPathValid call.
 */
using System;
using System.IO;

namespace SyvaLin.GeneralUtilities
{
    public static class CFile
    {
        public static bool isPathValid(string strPath)
        {
            m_ErrorMessage = "";
            // Null or empty counts as valid; exception types from GetFullPath other than the two
            // caught below reach the caller.
            if (string.IsNullOrEmpty(strPath)) { return true; }
            try
            {
                Path.GetFullPath(strPath);
                return true;
            }
            catch (System.NotSupportedException e)
            {
                m_ErrorMessage = e.Message;
                return false;
            }
            catch (ArgumentException e)
            {
                m_ErrorMessage = e.Message;
                return false;
            }
        }
        public static string ErrorMessage()
        {
            return m_ErrorMessage;
        }

        private static string m_ErrorMessage;
    }

}
