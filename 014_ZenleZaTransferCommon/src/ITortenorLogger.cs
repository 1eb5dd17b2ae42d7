/*
 * Declares the logger contract that the static Logger facade forwards to: four message levels with
 * line-folding and overwrite options, a log file path getter and setter, and a running error
 * count.
 */
using System;

namespace ZenleZa.Transfer.Common
{
    public interface ITortenorLogger
    {
        String GetLogFile();
        void SetLogDirectory(string logDirectory);
        void Info(string msg, bool singleLine = true, bool removePrevMsg = false);
        void Warning(string msg, bool singleLine = true, bool removePrevMsg = false);
        void Error(string msg, bool singleLine = true, bool removePrevMsg = false);
        void Debug(string msg, bool singleLine = false, bool removePrevMsg = false);
        void LogOperationFailed();
        int ErrorCounter();
    }
}
