/*
 * Writes text lines to a log file whose location is built from a directory, a name and an
 * extension. Each part falls back to the temp directory or to the default name and extension when
 * it is unset. Lines can also be collected in memory and appended later in one pass. create builds
 * the full file spec and starts an empty file; Log and printMemoryToFile append to it, and they
 * refuse or skip while no spec is set. Every operation reports through one shared TResultMessage
 * that holds a success flag, an integer code and a message: 0 means success and failures use
 * negative codes. A per-instance lock serialises Log, memorize and printMemoryToFile.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SyvaLin;
namespace SyvaLin.GeneralUtilities
{
    public class CLogFile
    {
        /// <summary>
        /// Starts with no file spec and does not call create, so Log returns -1039 until create is
        /// called; the memory buffer is ready at once.
        /// </summary>
        public CLogFile()
        {
            m_LogFileSpec = "";
            m_bLog2File = CRJVResources.local_bWriteLogFile;
            m_MemoLog = new List<string>();
            if (m_MemoLog != null)
            {
                m_MemoLog.Clear();
            }
        }
        /// <summary>
        /// setLogFilePath runs before create so that create uses the given directory, name and
        /// extension; no file is moved here because no spec exists yet.
        /// </summary>
        public CLogFile(bool _bcreate, string strLogFileSpec)
        {
            setLogFilePath(strLogFileSpec);
            initLogFile1(_bcreate);
        }
        /// <summary>
        /// With _bcreate false, no file is created and the memory buffer stays null until memorize
        /// allocates it.
        /// </summary>
        public CLogFile(bool _bcreate)
        {
            initLogFile1(_bcreate);
        }
        /// <summary>
        /// The file-logging switch is copied from the global setting. With that setting off, create
        /// leaves the spec empty and Log reports -1039.
        /// </summary>
        private void initLogFile1(bool _bcreate)
        {
            m_bLog2File = false;
            m_bLog2File = CRJVResources.local_bWriteLogFile;

            if (_bcreate)
            {
                create();
                m_MemoLog = new List<string>();
                if (m_MemoLog != null)
                {
                    m_MemoLog.Clear();
                }
            }
        }
        /// <summary>
        /// _Log2File only raises the switch when _bcreate is true. A false switch is still replaced
        /// by the global setting inside create, through protocol2File.
        /// </summary>
        public CLogFile(bool _bcreate, bool _Log2File, string strLogFileSpec)
        {
            setLogFilePath(strLogFileSpec);
            m_LogFileSpec = "";
            m_bLog2File = false;
            if (_bcreate)
            {
                if (_Log2File)
                {
                    m_bLog2File = true;
                }
                create();
                m_MemoLog = new List<string>();
                if (m_MemoLog != null)
                {
                    m_MemoLog.Clear();
                }
            }
        }

        /// <summary>
        /// Returns 0 both when the file was created and when file logging is off; in the second
        /// case the spec stays empty. With no parts set, the spec is the temp directory joined with
        /// LOGFILENAME plus EXTENSIONTEXT.
        /// </summary>
        public int create()
        {
            // Clearing the spec first means that a disabled create leaves Log unable to write. An
            // exception thrown after the spec is assigned below still leaves the composed path in
            // place.
            m_LogFileSpec = "";
            m_LocResultMsg.iValue = (int)CRJVResources.SUCCESS;
            if (protocol2File())
            {
                clearLocResultMsg();
                try
                {
                    string workdir = "";
                    string strFName = "";
                    string strExt = "";
                    if (string.IsNullOrEmpty(m_LogFilePath))
                    {
                        workdir = Path.GetTempPath();
                    }
                    else
                    {
                        workdir = m_LogFilePath;
                    }
                    if (string.IsNullOrEmpty(m_LogFileName))
                    {
                        strFName = CRJVResources.LOGFILENAME;
                    }
                    else
                    {
                        strFName = m_LogFileName;
                    }
                    if (string.IsNullOrEmpty(m_LogFileExt))
                    {
                        strExt = CRJVResources.EXTENSIONTEXT;
                    }
                    else
                    {
                        strExt = m_LogFileExt;
                    }
                    m_LogFileSpec = Path.Combine(workdir, strFName + strExt);
                    // Any existing file is deleted and a new empty one is created, so each create
                    // starts the log afresh.
                    if (File.Exists(m_LogFileSpec))
                    {
                        File.Delete(m_LogFileSpec);
                    }
                    using (StreamWriter sw = File.CreateText(m_LogFileSpec))
                    {
                        sw.Flush();
                        sw.Close();
                    }
                    m_LocResultMsg.iValue = (int)CRJVResources.SUCCESS;
                }
                catch (UnauthorizedAccessException e)
                {
                    // Derived exception types are caught before their bases, as C# requires:
                    // ArgumentNullException before ArgumentException, and PathTooLongException and
                    // DirectoryNotFoundException before IOException. Every failure yields -1037
                    // with the exception text.
                    m_LocResultMsg.strMessage = e.Message;
                    m_LocResultMsg.iValue = -1037;
                }
                catch (ArgumentNullException e)
                {
                    m_LocResultMsg.strMessage = e.Message;
                    m_LocResultMsg.iValue = -1037;
                }
                catch (ArgumentException e)
                {
                    m_LocResultMsg.strMessage = e.Message;
                    m_LocResultMsg.iValue = -1037;
                }
                catch (PathTooLongException e)
                {
                    m_LocResultMsg.strMessage = e.Message;
                    m_LocResultMsg.iValue = -1037;
                }
                catch (DirectoryNotFoundException e)
                {
                    m_LocResultMsg.strMessage = e.Message;
                    m_LocResultMsg.iValue = -1037;
                }
                catch (IOException e)
                {
                    m_LocResultMsg.strMessage = e.Message;
                    m_LocResultMsg.iValue = -1037;
                }
                catch (NotSupportedException e)
                {
                    m_LocResultMsg.strMessage = e.Message;
                    m_LocResultMsg.iValue = -1037;
                }
                catch (Exception e)
                {
                    m_LocResultMsg.strMessage = e.Message;
                    m_LocResultMsg.iValue = -1037;
                }
            }
            // bSuccess is derived from the code, so it matches the returned value on every path.
            m_LocResultMsg.bSuccess = (m_LocResultMsg.iValue == CRJVResources.SUCCESS);
            return m_LocResultMsg.iValue;
        }
        /// <summary>
        /// Keeps the spec, so a later Log recreates the file by appending. Only IOException is
        /// caught, and on success the previous result is left unchanged.
        /// </summary>
        public void delete()
        {
            if (string.IsNullOrEmpty(m_LogFileSpec))
            {
                return;
            }
            try
            {
                if (File.Exists(m_LogFileSpec))
                {
                    File.Delete(m_LogFileSpec);
                }
            }
            catch (IOException e)
            {
                m_LocResultMsg.bSuccess = false;
                m_LocResultMsg.iValue = -1038;
                m_LocResultMsg.strMessage = e.Message;
            }
        }

        public int Log(string strMessage)
        {
            // Without a spec from create or setLogFilePath, nothing is written and -1039 is
            // returned with a resource message.
            if (string.IsNullOrEmpty(m_LogFileSpec))
            {
                m_LocResultMsg.bSuccess = false;
                m_LocResultMsg.iValue = -1039;
                m_LocResultMsg.strMessage = Resource1.IDM_I_LOGFILENOINITIATED;
                return m_LocResultMsg.iValue;
            }
            clearLocResultMsg();
            if (!String.IsNullOrEmpty(m_LogFileSpec))
            {
                // The lock is per instance. It orders writes from threads sharing this logger, but
                // not writes from other loggers aimed at the same file.
                lock (thisLock)
                {
                    try
                    {
                        // Each call opens the file, appends one line and closes it. Open failures
                        // land in the outer catch and get the "AppendLog: " prefix; write failures
                        // land in the inner one. Both set -1016.
                        using (StreamWriter sw = File.AppendText(m_LogFileSpec))
                        {
                            try
                            {
                                sw.WriteLine(strMessage);
                                sw.Flush();
                                sw.Close();
                            }
                            catch (IOException e)
                            {
                                m_LocResultMsg.bSuccess = false;
                                m_LocResultMsg.iValue = -1016;
                                m_LocResultMsg.strMessage = e.Message;
                            }
                            catch (Exception e)
                            {
                                m_LocResultMsg.bSuccess = false;
                                m_LocResultMsg.iValue = -1016;
                                m_LocResultMsg.strMessage = e.Message;
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        m_LocResultMsg.bSuccess = false;
                        m_LocResultMsg.iValue = -1016;
                        m_LocResultMsg.strMessage = "AppendLog: " + e.Message;
                    }
                }
            }
            return m_LocResultMsg.iValue;
        }
        /// <summary>
        /// Always returns 0, because the result is cleared first and exceptions while adding are
        /// swallowed. The buffer is created on demand when a constructor left it null.
        /// </summary>
        public int memorize(string strMessage)
        {
            try
            {
                clearLocResultMsg();
                lock (thisLock)
                {
                    if (m_MemoLog == null)
                    {
                        m_MemoLog = new List<string>();
                    }
                    if (m_MemoLog != null)
                    {
                        m_MemoLog.Add(strMessage);
                    }
                }
            }
            catch (Exception e)
            {

            }
            return m_LocResultMsg.iValue;
        }

        /// <summary>
        /// Returns 0 without writing, and keeps the buffer, when no spec is set or the buffer is
        /// null or empty.
        /// </summary>
        public int printMemoryToFile()
        {
            clearLocResultMsg();
            if (string.IsNullOrEmpty(m_LogFileSpec))
            { return m_LocResultMsg.iValue; }
            lock (thisLock)
            {
                if (m_MemoLog == null)
                { return m_LocResultMsg.iValue; }
                if (m_MemoLog.Count() <= 0)
                { return m_LocResultMsg.iValue; }
                try
                {
                    using (StreamWriter sw = File.AppendText(m_LogFileSpec))
                    {
                        foreach (string line in m_MemoLog)
                        {
                            sw.WriteLine(line);
                        }
                        sw.Flush();
                        sw.Close();
                    }
                }
                catch (IOException e)
                {
                    m_LocResultMsg.bSuccess = false;
                    m_LocResultMsg.iValue = -1038;
                    m_LocResultMsg.strMessage = e.Message;
                }
                // The buffer is cleared after an IOException as well, so lines that failed to
                // write are dropped. Other exceptions leave the method before this line and keep
                // the buffer intact.
                m_MemoLog.Clear();
            }
            return m_LocResultMsg.iValue;
        }
        public TResultMessage getResultMsg()
        {
            return m_LocResultMsg;
        }
        /// <summary>
        /// Returns only the directory part, which stays empty until setLogFilePath runs, because
        /// create does not fill it.
        /// </summary>
        public string getLogFilePath()
        {
            return m_LogFilePath;
        }
        /// <summary>
        /// The name and extension getters read the active spec, so both return empty strings until
        /// a spec exists.
        /// </summary>
        public string getLogFileFName()
        {
            string retval = "";
            if (string.IsNullOrEmpty(m_LogFileSpec))
            {
                return retval;
            }
            retval = Path.GetFileNameWithoutExtension(m_LogFileSpec);
            return retval;
        }
        public string getLogFileFExt()
        {
            string retval = "";
            if (string.IsNullOrEmpty(m_LogFileSpec))
            {
                return retval;
            }
            retval = Path.GetExtension(m_LogFileSpec);
            return retval;
        }
        /// <summary>
        /// Splits the spec into directory, name and extension. For example, "D:\data\run.log" with
        /// an existing D:\data gives "D:\data", "run" and ".log". "run" alone has no directory and
        /// falls back to the temp path.
        /// </summary>
        public void setLogFilePath(string strLogFileSpec)
        {
            string path = Path.GetDirectoryName(strLogFileSpec);
            string file = Path.GetFileNameWithoutExtension(strLogFileSpec);
            string ext = Path.GetExtension(strLogFileSpec);
            
            // A directory that does not exist is replaced by the temp path rather than created.
            if (Directory.Exists(path))
            {
                m_LogFilePath = path;
            }
            else
            {
                m_LogFilePath = Path.GetTempPath();
            }

            if (string.IsNullOrEmpty(file))
            {
                m_LogFileName = CRJVResources.LOGFILENAME;
            }
            else
            {
                m_LogFileName = file;
            }

            if (string.IsNullOrEmpty(ext))
            {
                m_LogFileExt = CRJVResources.EXTENSIONTEXT;
            }
            else
            {
                m_LogFileExt = ext;
            }
            // Only when a log is already active is its file moved to the new location and the spec
            // switched. Before create, the parts are just stored for create to use.
            if (!string.IsNullOrEmpty(m_LogFileSpec))
            {
                string strNewLogFileSpec = Path.Combine(m_LogFilePath, m_LogFileName + m_LogFileExt);
                moveLogFile(strNewLogFileSpec);
                m_LogFileSpec = strNewLogFileSpec;
            }
        }
        /// <summary>
        /// Sets -1067 with a resource message on any failure, but leaves bSuccess unchanged.
        /// </summary>
        private void moveLogFile(string strNewLogFileSpec)
        {
            m_LocResultMsg.iValue = (int)CRJVResources.SUCCESS;
            try
            {
                // Full paths are compared ordinally, so paths that differ only in letter case
                // count as different and lead to a move.
                if (string.Equals(Path.GetFullPath(strNewLogFileSpec), Path.GetFullPath(m_LogFileSpec), StringComparison.Ordinal))
                {
                    return;
                }
                // Any file already at the target is deleted first, because File.Move fails when
                // the destination exists.
                if (File.Exists(strNewLogFileSpec))
                {
                    File.Delete(strNewLogFileSpec);
                }
                if (File.Exists(m_LogFileSpec))
                {
                    File.Move(m_LogFileSpec, strNewLogFileSpec);
                }
                else
                {
                    using (StreamWriter sw = File.CreateText(m_LogFileSpec))
                    {
                        sw.Flush();
                        sw.Close();
                    }
                }
            }
            catch (Exception e)
            {
                m_LocResultMsg.strMessage = Resource1.IDM_E_LOGFILENOTREFURBISHED + "\n" + e.Message;
                m_LocResultMsg.iValue = -1067;
            }
        }

        private void clearLocResultMsg()
        {
            m_LocResultMsg.bSuccess = true;
            m_LocResultMsg.iValue = (int)CRJVResources.SUCCESS;
            m_LocResultMsg.strMessage = "";
        }
        /// <summary>
        /// Once true, the switch stays true. While it is false, it is re-read from the global
        /// setting on every call, so turning that setting on later takes effect at the next create.
        /// </summary>
        private bool protocol2File()
        {
            if (!m_bLog2File)
            {
                m_bLog2File = CRJVResources.local_bWriteLogFile;
            }
            return m_bLog2File;
        }

        /// <summary>
        /// Named values for the bool arguments of the constructors.
        /// </summary>
        public const bool CREATELOGFILE = true;
        public const bool NOCREATE = false;
        public const bool LOG2FILE = true;

        private string m_LogFilePath = "";
        private string m_LogFileName = "";
        private string m_LogFileExt = "";
        private string m_LogFileSpec = "";
        List<string> m_MemoLog;
        private object thisLock = new object();

        /// <summary>
        /// Shared result of the last operation; read it through getResultMsg after a call that
        /// returned a non-zero code.
        /// </summary>
        TResultMessage m_LocResultMsg;

        private bool m_bLog2File;
    }
}
