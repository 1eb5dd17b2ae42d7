using VelraBex.Common.Common.Utils;
using VelraBex.Infrastructure.Enums;
using System;
using System.IO;

namespace VelraBex.Common.VF2File
{
    /// <summary>
    /// Slúži na logovanie chýb do súboru ConfigurationParsing.log
    /// </summary>
    public class VF2ErrorLogger : IDisposable
    {
        /// <summary>
        /// Meno súboru, ktorý nám pomáha opravovať alebo sa pomocou neho analizuje chyba.
        /// </summary>
        protected readonly string _fileName;

        /// <summary>
        /// True ak sa zalogovalo meno súboru a pri nasledujúcom logovaní chyby sa už meno neloguje (áno logujeme 2x).
        /// </summary>
        protected bool _isFileNameLogged;

        /// <summary>
        /// True ak bol Dispose volaný.
        /// </summary>
        protected bool _isDisposed;

        /// <summary>
        /// Členská premenná pre <see cref="StreamWriter"/>.
        /// </summary>
        protected StreamWriter _errorLogger;

        /// <summary>
        /// True ak sa pri prvom logovaní chyby nastavilo stopLogging ostatné chyby už nebudeme logovať (zalogujeme prvú chybu).
        /// </summary>
        protected bool _stopLogging;

        /// <summary>
        /// True ak chyba je faktická v štruktúre súboru, napríklad nemá správny počet atribútov.
        /// </summary>
        public bool IsFileStructureError { get; protected set; }

        /// <summary>
        /// Vytvorenie nového objektu na správu <see cref="VF2ErrorLogger"/>.
        /// </summary>
        /// <param name="fileName">Meno súboru spracovávaného aktuálne.</param>
        public VF2ErrorLogger(string fileName)
        {
            _fileName = fileName;
            // The writer is opened without append, so each new logger overwrites the previous
            // contents of ConfigurationParsing.log.
            _errorLogger = new StreamWriter(Path.Combine(EPLogger.Current.GetLogFolder(), "ConfigurationParsing.log"));
        }

        /// <summary>
        /// Zaloguje chybu obsiahnutú v premennej message
        /// </summary>
        /// <param name="message">Chyba, ktorú treba zalogovať.</param>
        /// <param name="lineNo">Aktuálne číslo riadku v súbore (voliteľný parameter)</param>
        public void Log(string message, long lineNo = 0)
        {
            // The flag is set even when logging has stopped, so callers still learn that the file
            // had a structure error.
            IsFileStructureError = true;

            if (_stopLogging)
            {
                return;
            }

            // The file name is written once, before the first message, so every block of errors is
            // headed by the file it came from.
            LogFileName();

            // Zero means no line number was given, so the suffix is left off.
            if (lineNo == 0)
            {
                _errorLogger.WriteLine(message);
            }
            else
            {
                _errorLogger.WriteLine($"{message}  Line no: {lineNo}");
            }
        }

        /// <summary>
        /// Zaloguje chybu obsiahnutú v premennej message a zastaví logovanie.
        /// </summary>
        /// <param name="message">Chyba, ktorú treba zalogovať.</param>
        /// <param name="lineNo">Aktuálne číslo riadku v súbore.</param>
        /// <param name="stopLogging">True zastaví dalšie logovanie.</param>
        public void Log(string message, long lineNo, bool stopLogging)
        {
            // The stop flag is set only after this message, so the message that stops logging is
            // itself still written.
            LogFileName();
            Log(message, lineNo);

            _stopLogging = stopLogging;
        }

        /// <summary>
        /// Zaloguje chybu complexne (so všetkými informáciami).
        /// </summary>
        /// <param name="message">Správa s chybou.</param>
        /// <param name="line">Riadok, ktorý spôsobil chybu.</param>
        /// <param name="lineNo">Číslo riadku na ktorom sa chyba vyskytla.</param>
        /// <param name="isError">True (default) ak sa jedná o chybu, ktorá nám shcová celý vf2 súbor</param>
        public void Log(string message, string line, long lineNo, bool isError = true)
        {
            // OR-assignment: a warning logged with isError false never clears an earlier error.
            IsFileStructureError |= isError;

            if (_stopLogging)
            {
                return;
            }

            LogFileName();
            _errorLogger.WriteLine($"{message}   Line no: {lineNo}   Line: {line?.Trim()}");
        }

        /// <summary>
        /// Dispose pre použitie <see cref="using"/>!
        /// </summary>
        public virtual void Dispose()
        {
            // Guarded so that a second call does nothing.
            if (!_isDisposed)
            {
                _errorLogger?.Dispose();
                _errorLogger = null;

                _isDisposed = true;
            }

            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Destruktor pre <see cref="VF2ErrorLogger"/>.
        /// </summary>
        // The writer is not touched here, because its stream may already have been finalized.
        ~VF2ErrorLogger() => _isDisposed = true;

        /// <summary>
        /// Writes the file name before the first logged line only.
        /// </summary>
        private void LogFileName()
        {
            if (!_isFileNameLogged)
            {
                _errorLogger.WriteLine(_fileName);
                _isFileNameLogged = true;
            }
        }
    }
}
