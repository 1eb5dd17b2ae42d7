using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using Lorvenia.SettingConverter.Interface.Errors;

namespace Lorvenia.SettingConverter.Errors
{
    /// <inheritdoc/>
    public class ErrorCollection : IErrorCollection
    {
        /// <summary>
        /// The format provider used to format error messages.
        /// </summary>
        public static CultureInfo FormatProvider { get { return CultureInfo.InvariantCulture; } }

        /// <inheritdoc/>
        public IReadOnlyCollection<IError> Errors { get { return this.errors; } }

        /// <summary>
        /// The error list.
        /// </summary>
        protected readonly List<IError> errors = new List<IError>();

        /// <summary>
        /// Constructor.
        /// </summary>
        public ErrorCollection()
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="errors">The errors.</param>
        public ErrorCollection(IEnumerable<IError> errors)
        {
            foreach (var e in errors)
            {
                // Copies each entry through Add rather than reusing the instances, so every copied
                // message is written to the debug log again.
                this.Add(e.Level, e.Message);
            }
        }

        /// <inheritdoc/>
        public void ClearErrors()
        {
            // Clears recorded errors only; lines already written to the debug log stay.
            this.errors.Clear();
        }

        /// <inheritdoc/>
        public void AddErrors(IErrorCollection other)
        {
            foreach (var e in other.Errors)
            {
                // Iterating other.Errors while adding to this list throws if other is this
                // collection, because the list changes during enumeration.
                this.Add(e.Level, e.Message);
            }
        }

        /// <inheritdoc/>
        public void AddInfo(string message)
        {
            this.Add(ErrorLevel.Info, message);
        }

        /// <inheritdoc/>
        public void AddInfo(string format, params object[] args)
        {
            // The message-only overloads skip string.Format, so a message containing braces is
            // stored as is; only these format overloads require valid format items.
            this.Add(ErrorLevel.Info, format, args);
        }

        /// <inheritdoc/>
        public void AddWarning(string message)
        {
            this.Add(ErrorLevel.Warning, message);
        }

        /// <inheritdoc/>
        public void AddWarning(string format, params object[] args)
        {
            this.Add(ErrorLevel.Warning, format, args);
        }

        /// <inheritdoc/>
        public void AddError(string message)
        {
            this.Add(ErrorLevel.Error, message);
        }

        /// <inheritdoc/>
        public void AddError(string format, params object[] args)
        {
            this.Add(ErrorLevel.Error, format, args);
        }

        /// <inheritdoc/>
        public void AddException(string message)
        {
            this.Add(ErrorLevel.Exception, message);
        }

        /// <inheritdoc/>
        public void AddException(string format, params object[] args)
        {
            this.Add(ErrorLevel.Exception, format, args);
        }

        /// <inheritdoc/>
        public void AddFatal(string message)
        {
            this.Add(ErrorLevel.Fatal, message);
        }

        /// <inheritdoc/>
        public void AddFatal(string format, params object[] args)
        {
            this.Add(ErrorLevel.Fatal, format, args);
        }

        /// <inheritdoc/>
        public void Add(ErrorLevel level, string message)
        {
            // Entries are appended in call order and duplicates are kept; nothing is merged or
            // sorted.
            errors.Add(new Error(level, message));

            // Write debug messages in the log file
            Loggers.Debug("Error {0,10} '{1}'", level, message);
        }

        /// <summary>
        /// Helper function that builds a complete error string.
        /// This method builds an error messages string using format item as defined in the method <see cref="string.Format(string, object[])"/>.
        /// </summary>
        /// <param name="level">The error level.</param>
        /// <param name="format">A string.</param>
        /// <param name="args">An object array that contains zero or more objects to format.</param>
        protected void Add(ErrorLevel level, string format, params object[] args)
        {
            // Formats with the invariant culture, so numbers and dates read the same in the log
            // and reports on every machine; a brace mismatch between format and args throws
            // FormatException here.
            var message = string.Format(FormatProvider, format, args);

            this.Add(level, message);
        }
    }
}
