/*
 * Holds a slash-separated path that starts at the root "/", and can move it one level up or trim
 * its trailing slashes. Both operations change the one stored path in place and leave the root "/"
 * as it is.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace SyvaLin.GeneralUtilities
{
    public class CDirectory
    {
        private string _strPath;
        private const string m_INIT_DIR = CRJVResources.DLMFOLDER;
        public CDirectory()
        {
            Path = m_INIT_DIR;
        }
        public CDirectory(string _Path)
        {
            Path = _Path;
        }

        public string Path
        {
            get { return _strPath; }
            set { _strPath = value; }
        }

        public void Init()
        {
            _strPath = m_INIT_DIR;
        }
        /// <summary>
        /// Trailing slashes are stripped first, then the last segment and the slash before it are
        /// cut off. For example, "/a/b/" becomes "/a/b" and splits into "", "a" and "b"; the
        /// substring of length 4-1-1=2 gives "/a". Going up from "/a" gives an empty string.
        /// </summary>
        public void DirUp()
        {
            if (_strPath == m_INIT_DIR) { return; }
            char[] delimiter = m_INIT_DIR.ToCharArray();
            while (_strPath.EndsWith(m_INIT_DIR))
            {
                _strPath = _strPath.Remove(_strPath.Length - 1);
            }
            string[] splittedDirectory = _strPath.Split(delimiter);
            int newIndex = splittedDirectory.Count() - 1;
            int stringLength = _strPath.Length;
            int dirLength = splittedDirectory[newIndex].Length;
            string tempWD = _strPath.Substring(0, Math.Max(0, stringLength - dirLength - 1));

            _strPath = tempWD;
        }
        public void stripLastDelimiter()
        {
            if (_strPath == m_INIT_DIR)
                return;
            // The loop stops at "/" itself, so "///" becomes "/" and "/a//" becomes "/a".
            while ((_strPath.EndsWith(m_INIT_DIR)) && (_strPath != m_INIT_DIR))
            {
                _strPath = _strPath.Remove(_strPath.Length - 1);
            }
        }
    }
}
