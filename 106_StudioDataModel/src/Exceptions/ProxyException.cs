/*
 * Defines the exceptions raised by the proxy-table layer, all deriving from ProxyException so one
 * handler can catch the whole family. ProxyNoDatabaseAdapterException and ConsistencyException
 * only forward their constructors, while ParentContainsException also records the name of the
 * parent an element was placed under.
 */
using System;

namespace Studio.Data.Model.Exceptions
{
    /// <summary>
    /// Базовое исключение для прокси-таблиц
    /// </summary>
    [Serializable]
    public class ProxyException : Exception
    {
        /// <summary>
        /// Wraps a lower-level cause as the inner exception while keeping a proxy-specific message.
        /// </summary>
        public ProxyException (string message, Exception ex)
            : base (message, ex)
        {
        }

        public ProxyException (string message)
            : base (message)
        {
        }

        public ProxyException ()
        {
        }

        /// <summary>
        /// Serialization constructor for this [Serializable] type; each derived proxy exception
        /// chains to it.
        /// </summary>
        protected ProxyException (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context) :
            base(info, context)
        {
        }
    }

    /// <summary>
    /// Вырасывается, если для выполнения операции необходим адаптер бд, 
    /// а таковой не указан
    /// </summary>
    [Serializable]
    public class ProxyNoDatabaseAdapterException : ProxyException
    {
        public ProxyNoDatabaseAdapterException (string message, Exception ex)
            : base (message, ex)
        {
        }

        public ProxyNoDatabaseAdapterException (string message)
            : base (message)
        {
        }

        public ProxyNoDatabaseAdapterException ()
        {
        }

        protected ProxyNoDatabaseAdapterException (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context) :
            base(info, context)
        {
        }
    }

    /// <summary>
    /// Вызывается при попадании элемента в недопустимое расположение
    /// </summary>
    [Serializable]
    public class ParentContainsException : ProxyException
    {
        /// <summary>
        /// Имя родителя
        /// </summary>
        public string ParentName { get; private set; }

        /// <summary>
        /// The element name becomes the exception's Message and the parent name is kept separately
        /// in ParentName, so handlers read the two names from different properties.
        /// </summary>
        public ParentContainsException (string elementName, string parentName, Exception ex)
            : base (elementName, ex)
        {
            this.ParentName = parentName;
        }

        public ParentContainsException (string elementName, string parentName)
            : base (elementName)
        {
            this.ParentName = parentName;
        }

        /// <summary>
        /// Leaves ParentName null and Message at the default text supplied by Exception.
        /// </summary>
        public ParentContainsException ()
        {
        }

        protected ParentContainsException (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context) :
            base(info, context)
        {
        }
    }

    /// <summary>
    /// Вырасывается в случае, если бд не соовтетствует конфигурационому файлу или
    /// присутствует нарушение целосности базы данных в целом
    /// </summary>
    [Serializable ()]
    public class ConsistencyException : ProxyException
    {
        /// <summary>
        /// Wraps the failure that exposed the mismatch or integrity problem as the inner exception.
        /// </summary>
        public ConsistencyException (string message, Exception ex)
            : base (message, ex)
        {
        }

        public ConsistencyException (string message)
            : base (message)
        {
        }

        public ConsistencyException ()
        {
        }

        protected ConsistencyException (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context) :
            base(info, context)
        {
        }
    }

}
