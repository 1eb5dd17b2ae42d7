using System;
using Lorvenia.SettingConverter.Interface.Errors;

namespace Lorvenia.Data.Models
{
    /// <summary>
    /// One entry of the log panel: when, how grave, what; Read once the user has seen it.
    /// </summary>
    public class LogModel
    {
        public LogModel(ErrorLevel level, string message)
        {
            DateTime = DateTime.Now;
            Level = level;
            Message = message;
        }

        public DateTime DateTime { get; }

        public ErrorLevel Level { get; }

        public string Message { get; }

        public bool Read { get; set; }
    }
}
