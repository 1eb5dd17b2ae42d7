/*
 * Validates an XML file against a schema file and records the outcome in ValidationResult. The
 * constructor prepares shared reader settings with external resolution disabled and hooks a
 * handler that clears the result on validation errors. ValidateXml loads the schema into those
 * settings, selects DTD or schema validation, and then reads the whole XML document so that every
 * error is raised as an event. Readers created during validation stay open until an XmlException
 * occurs or the object is disposed.
 */
using System;
using System.Xml;
using System.Xml.Schema;
using Studio.Tools.CCT.Data.Interface;

namespace Studio.Tools.CCT.Data
{
    /// <summary>
    /// Functionality for validating XML file with defined schema.
    /// </summary>
    public class SchemaValidator : IValidator, IFormulaValidatorObserver, IDisposable
    {
        private XmlReaderSettings mXmlReaderSettings;
        private XmlReader mXmlReader;
        private XmlTextReader mXmlTextReader;

        public XmlTextReader XmlTextReader
        {
            get { return mXmlTextReader; }
            set { mXmlTextReader = value; }
        }

        public XmlReader XmlReader
        {
            get { return mXmlReader; }
            set { mXmlReader = value; }
        }

        public XmlReaderSettings XmlReaderSettings
        {
            get { return mXmlReaderSettings; }
            set { mXmlReaderSettings = value; }
        }

        public string SchemaFile
        {
            get { return mSchemaFile; }
            set { mSchemaFile = value; }
        }

        private string mSchemaFile = string.Empty;

        public bool ValidationResult
        {
            get { return mValidationResult; }
            protected set { mValidationResult = value; }
        }

        /// <summary>
        /// Starts as true and is only ever set to false, so after one failed validation every later
        /// call on the same instance still reports false.
        /// </summary>
        private bool mValidationResult = true;


        public SchemaValidator(string schemaFile)
        {
            mSchemaFile = schemaFile;

            mXmlReaderSettings = new XmlReaderSettings();
            // With no resolver, external entities and DTDs referenced by the document are not
            // fetched.
            mXmlReaderSettings.XmlResolver = null;
            mXmlReaderSettings.ValidationEventHandler += mXmlReaderSettings_ValidationEventHandler;
        }

        private void mXmlReaderSettings_ValidationEventHandler(object sender, ValidationEventArgs e)
        {
            // Warnings are ignored, so only Error severity marks the document invalid.
            if (e.Severity == XmlSeverityType.Error)
            {
                ValidationResult = false;
            }
        }

        /// <summary>
        /// Validate XML with schema.
        /// </summary>
        public void ValidateXml(string xmlFile, XMLSchemaType eSchema)
        {
            // If the settings are null or no schema path is set, nothing is read and
            // ValidationResult keeps its previous value.
            if ((XmlReaderSettings != null) && (!string.IsNullOrEmpty(SchemaFile)))
            {
                try
                {
                    // Load schema
                    XmlSchemaSet sc = new XmlSchemaSet();
                    XmlTextReader schemaReader = new XmlTextReader(SchemaFile);
                    schemaReader.XmlResolver = null;
                    XmlSchema xschema = XmlSchema.Read(schemaReader, null);
                    sc.Add(xschema);
                    // Each call replaces any schema set held by earlier calls.
                    XmlReaderSettings.Schemas = sc;

                    // Select DTD - Select schema
                    switch (eSchema)
                    {
                        case XMLSchemaType.eDTD:
                            XmlReaderSettings.ValidationType = ValidationType.DTD;
                            break;
                        case XMLSchemaType.eSchema:
                            XmlReaderSettings.ValidationType = ValidationType.Schema;
                            break;
                        // Any unknown enum value falls back to XSD validation.
                        default:
                            XmlReaderSettings.ValidationType = ValidationType.Schema;
                            break;
                    }

                    // Create XML validator 
                    XmlTextReader = new XmlTextReader(xmlFile);
                    XmlTextReader.XmlResolver = null;
                    // The validating reader wraps the text reader, so both must be closed;
                    // CloseReaders handles them together.
                    XmlReader = XmlReader.Create(XmlTextReader, XmlReaderSettings);

                    // Read XML configuration
                    while (XmlReader.Read()) { }
                }
                catch (XmlException)
                {
                    // Only XmlException is caught here; other exception types reach the caller
                    // without the readers being closed.
                    CloseReaders();
                    ValidationResult = false;
                }
            }
        }

        #region IObserver functionality
        /// <summary>
        /// Observer callback with no behaviour; notifications do not affect validation.
        /// </summary>
        public void Notify()
        { }
        #endregion

        #region Implementation

        #region Close Readers
        /// <summary>
        /// Closes the text reader first and then the validating reader, swallowing any exception so
        /// that disposal cannot fail.
        /// </summary>
        private void CloseReaders()
        {
            try
            {
                if (XmlTextReader != null)
                    XmlTextReader.Close();

                if (XmlReader != null)
                    XmlReader.Close();
            }
            catch (Exception)
            { }
        }
        #endregion

        #endregion

        #region IDisposable Implementation
        /// <summary>
        /// Implement IDisposable
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // Finalization is skipped because Dispose(true) has already released the readers.
            GC.SuppressFinalize(this);
        }

        bool disposed;

        /// <summary>
        /// Release managed or/and unmanaged resources
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // The flag makes repeated Dispose calls harmless; the readers are closed at most once
            // through this path.
            if (!disposed)
            {
                // When disposing is false, the readers are not touched and only the flag is set.
                if (disposing)
                {
                    // Close XML Readers
                    CloseReaders();
                }
                disposed = true;
            }
        }
        #endregion

    }
}
