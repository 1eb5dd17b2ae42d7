using System;

namespace Melrovex.Common
{
    /// <summary>
    /// A message of the data-model service about an operation; handed over from the service to its clients.
    /// </summary>
    [Serializable]
    public class ServiceMessage
    {
        public ServiceMessage(object content)
            : this(content, ServiceMessageImportance.Normal)
        {
        }

        /// <summary>
        /// The content is a text or an exception; an exception gives its message and, where its kind has one, the error type.
        /// </summary>
        public ServiceMessage(object content, ServiceMessageImportance importance)
        {
            MessageType = importance;
            Title = string.Empty;
            Subtitle = string.Empty;

            Exception exception = content as Exception;
            if (exception != null)
            {
                Message = exception.Message;
                ServiceMessageErrorType errorType;
                if (Enum.TryParse(exception.GetType().Name.Replace("NotEnough", "NoEnough"), out errorType))
                {
                    ErrorType = errorType;
                }
            }
            else
            {
                Message = content == null ? string.Empty : content.ToString();
            }
        }

        public string Message { get; set; }

        public string Title { get; set; }

        public string Subtitle { get; set; }

        public ServiceMessageImportance MessageType { get; set; }

        public ServiceMessageErrorType? ErrorType { get; set; }

        /// <summary>
        /// The type of the value the message text carries, where it carries one (e.g. int for a new progress maximum).
        /// </summary>
        public Type ObjectType { get; set; }

        public override string ToString()
        {
            return Message;
        }
    }
}
