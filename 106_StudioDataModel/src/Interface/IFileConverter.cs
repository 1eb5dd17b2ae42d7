using System;
using System.Collections.Generic;

namespace Studio.Data.Model.Interface
{
    /// <summary>
    /// Статусы результата операции конвертирования
    /// </summary>
    public enum ConversionStatus
    {
        /// <summary>
        /// OK
        /// </summary>
        OK,
        /// <summary>
        /// Unknown error
        /// </summary>
        UnknownError,
        /// <summary>
        /// Convert error
        /// </summary>
        ConvertError,
        /// <summary>
        /// Initialize error
        /// </summary>
        InitializeError,
        /// <summary>
        /// Finalize error
        /// </summary>
        FinalizeError,
        // Names the IEC 103 extended-platform converters use for the statuses above
        Success = OK,
        Initialize = InitializeError,
        Convert = ConvertError,
        Finalize = FinalizeError
    }

    /// <summary>
    /// Интерфейс конвертера файла
    /// </summary>
    public interface IFileConverter
    {
        /// <summary>
        /// Последнее сообщение о выполнении операции
        /// </summary>
        string ConversionMessage { get; }
        /// <summary>
        /// Инициализация конвертирования
        /// </summary>
        ConversionStatus InitializeConversion();
        /// <summary>
        /// Конвертирование файла
        /// </summary>
        /// <param name="sourcePath">фактический путь к файлу</param>
        /// <param name="destinationPath">запрашиваемый конечный путь, при возвращении будет установлен фактический конечный путь</param>
        ConversionStatus Convert(string sourcePath, ref string destinationPath);
        /// <summary>
        /// Завершение конвертирования
        /// </summary>
        ConversionStatus FinalizeConversion(); 
        /// <summary>
        /// Получить список всех ConversionMessage
        /// </summary>
        List<string> GetConversionMessagesList();
        /// <summary>
        /// Очистить список
        /// </summary>
        void ClearConversionMessagesList();
    }
}
