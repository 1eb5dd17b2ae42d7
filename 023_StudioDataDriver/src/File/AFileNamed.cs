/*
 * Holds a file's name and directory and joins them into a full path for the file classes built on
 * top of it. Both values start as empty strings, FullFileName combines them through Path.Combine,
 * and Dispose(true) sets both to null.
 */
using System;

using System.Diagnostics;
using System.Runtime.InteropServices;
using System.IO;

//==============================================================================
// Studio.Data.Driver.File namespace
//==============================================================================
namespace Studio.Data.Driver.File
{
    //==============================================================================
    // AFileNamed
    //------------------------------------------------------------------------------
    /// <summary>
    ///		The <see cref="T:AFileNamed"/> class implements the file IO, which
    ///		supports the file's name.
    /// </summary>
    //==============================================================================
    public abstract class AFileNamed : IDisposable
    {
        protected AFileNamed()
        {
            // Both fields start empty rather than null.
            m_strFileName = string.Empty;
            m_strFilePath = string.Empty;
        }

        private string    m_strFileName;
        private string    m_strFilePath;

        public virtual string FileName
        {
            set
            {
                m_strFileName = value;
            }

            get
            {
                return m_strFileName;
            }
        }

        public virtual string FilePath
        {
            set
            {
                // Null is accepted and stored; the length is traced only for non-null values.
                Trace.WriteLine("Setting AFileNamed->FilePath: '" + value + "'");
                if (value != null)
                {
                    Int32 vFilePathLength = value.Length;
                    Trace.WriteLine("AFileNamed->FilePath Lenght:" + vFilePathLength.ToString());
                }
                m_strFilePath = value;
            }

            get
            {
                // Every read writes to the trace listeners, so reading FilePath repeatedly
                // produces trace output on each call.
                Trace.WriteLine("Getting AFileNamed->FilePath: '" + m_strFilePath + "'");
                if (m_strFilePath != null)
                {
                    Int32 vFilePathLength = m_strFilePath.Length;
                    Trace.WriteLine("AFileNamed->FilePath Lenght:" + vFilePathLength.ToString());
                }
                return m_strFilePath;
            }
        }

        public virtual string FullFileName
        {
            get
            {
                // The asserts require both parts in debug builds only. In release a null FilePath
                // yields FileName alone, and an empty FilePath makes Path.Combine return FileName
                // unchanged. Example: FilePath "dir" and FileName "a.cfg" give "dir", the platform
                // separator, then "a.cfg".
                Debug.Assert(!string.IsNullOrEmpty(FileName));
                Debug.Assert(!string.IsNullOrEmpty(FilePath));
                string strFullFileName = FileName;
                if (FilePath != null)
                    strFullFileName = Path.Combine(FilePath, FileName);
                return strFullFileName;
            }
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)]bool disposing)
        {
            if (disposing)
            {
                // After disposal both fields are null, so FullFileName then returns null.
                m_strFileName = null;
                m_strFilePath = null;
            }
        }
        #region IDisposable Members

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }
}
