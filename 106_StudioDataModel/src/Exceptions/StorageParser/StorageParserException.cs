/*
 * Defines the exceptions for structure parsing, all deriving from StorageParsingException.
 * CollectionAddException only forwards its constructors; ValidationException and
 * XmlParsingException also expose the source URI, line and column of the failure, copied from a
 * schema validation event or an XmlException when built from one, and left at null and zero by
 * every other constructor.
 */
namespace Studio.Data.Model.Exceptions.StorageParser
{
    using System;

    /// <summary>
    /// Представляет ошибку добавления элемента в коллекцию при парсинге
    /// </summary>
    [Serializable()]
    public class CollectionAddException : StorageParsingException
    {
        public CollectionAddException (string message, Exception ex)
            : base (message, ex)
        {
        }

        public CollectionAddException (string message)
            : base (message)
        {
        }

        public CollectionAddException ()
        {
        }

        protected CollectionAddException (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context) :
            base(info, context)
        {
        }
    }

    /// <summary>
    /// Представляет ошибку парсинга структуры
    /// </summary>
    [Serializable()]
    public class StorageParsingException : Exception
    {
        public StorageParsingException (string message, Exception ex)
            : base (message, ex)
        {
        }

        public StorageParsingException (string message)
            : base (message)
        {
        }

        public StorageParsingException ()
        {
        }

        protected StorageParsingException (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context) :
            base(info, context)
        {
        }

    }

    [Serializable()]
    public class ValidationException : StorageParsingException
    {
        /// <summary>
        /// Taken from the schema exception's SourceUri; null when the exception was built from a
        /// message instead of a validation event.
        /// </summary>
        public string SourceUri { get; private set; }

        public int LinePosition { get; private set; }

        public int Line { get; private set; }

        /// <summary>
        /// The message is always "Validation error" and the inner exception is the schema exception
        /// from the event, whose line, column and URI are copied into the properties above.
        /// </summary>
        public ValidationException (System.Xml.Schema.ValidationEventArgs vae)
            : base ("Validation error", vae.Exception)
        {

            if (vae != null)
            {
                this.Line = vae.Exception.LineNumber;
                this.LinePosition = vae.Exception.LinePosition;
                this.SourceUri = vae.Exception.SourceUri;
            }
        }

        public ValidationException (string message, Exception ex)
            : base (message, ex)
        {
        }

        public ValidationException (string message)
            : base (message)
        {
        }

        public ValidationException ()
        {
        }

        protected ValidationException (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context) :
            base(info, context)
        {
        }


    }

    /// <summary>
    /// Mirrors ValidationException's position properties but takes them from an XmlException rather
    /// than a validation event.
    /// </summary>
    [Serializable()]
    public class XmlParsingException : StorageParsingException
    {
        public string SourceUri { get; private set; }

        public int LinePosition { get; private set; }

        public int Line { get; private set; }

        public XmlParsingException (string message, Exception ex)
            : base (message, ex)
        {
        }

        public XmlParsingException (string message)
            : base (message)
        {
        }

        public XmlParsingException ()
        {
        }

        protected XmlParsingException (
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context) :
            base(info, context)
        {
        }

        /// <summary>
        /// Message is fixed to "Xml exception" with the original XmlException as the inner
        /// exception; a null argument leaves Line and LinePosition at 0 and SourceUri null.
        /// </summary>
        public XmlParsingException (System.Xml.XmlException xmle)
            : base ("Xml exception", xmle)
        {
            if (xmle != null)
            {
                this.Line = xmle.LineNumber;
                this.LinePosition = xmle.LinePosition;
                this.SourceUri = xmle.SourceUri;
            }
        }
    }
}
