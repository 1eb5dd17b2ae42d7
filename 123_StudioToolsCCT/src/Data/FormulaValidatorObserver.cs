using Studio.Tools.CCT.Data.Interface;
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Schema;


namespace Studio.Tools.CCT.Data
{
    /// <summary>
    /// Checks an XML file against a list of schema files; the result is true if at least one schema
    /// accepts the file.
    /// </summary>
    public class FormulaValidatorObserver : IFormulaValidatorObserver
    {
        #region public property XmlFile

        private string mXmlFile = string.Empty;
        public string XmlFile
        {
            get { return mXmlFile; }
            set { mXmlFile = value; }
        }
        #endregion

        #region public property SchemaFiles

        private List<string> mSchemaFiles = new List<string>();
        public List<string> SchemaFiles
        {
            get { return mSchemaFiles; }
            set { mSchemaFiles = value; }
        }
        #endregion

        #region public property ValidationResult

        private bool mValidationResult;
        public bool ValidationResult
        {
            get { return mValidationResult; }
            set { mValidationResult = value; }
        }

        #endregion

        #region Ctors

        public FormulaValidatorObserver(string xmlFile)
        {
            XmlFile = xmlFile;
        }

        public FormulaValidatorObserver(string xmlFile, List<string> schemasFiles)
            : this(xmlFile)
        {
            mSchemaFiles = schemasFiles;
        }

        #endregion

        #region Implementation of IFormulaValidatorObserver Members

        #region ValidateXml

        /// <summary>
        /// Validate an xml file against each of the XML schemas. If the xml file matches any of them,
        /// the validation result is set.
        /// </summary>
        /// <param name="xmlFile">File path to XML for validation.</param>
        /// <param name="eSchema">XML schema type for validation.</param>
        /// <remarks>ValidationResult is set to false if there is an exception.</remarks>
        public void ValidateXml(string xmlFile, XMLSchemaType eSchema)
        {
            #region Initial checkings

            // An empty path or an empty schema list returns without touching ValidationResult, so
            // it keeps whatever it held before.
            if (String.IsNullOrEmpty(xmlFile))
                return;

            // Check if available
            if (SchemaFiles.Count == 0)
                return;

            #endregion

            try
            {
                foreach (string schemaFile in SchemaFiles)
                {
                    using (SchemaValidator sv = new SchemaValidator(schemaFile))
                    {
                        sv.ValidateXml(xmlFile, eSchema);
                        // Results are OR-ed, so once true the flag stays true across later schemas
                        // and later calls until it is reset by hand or an exception occurs.
                        ValidationResult |= sv.ValidationResult;
                    }
                }
            }
            catch (Exception)
            {
                // Any exception, from any schema, sets the overall result to false, even if an
                // earlier schema matched.
                ValidationResult = false;
            }

        }
        #endregion

        #region Notify: Current solution not uses this Observer pattern. If the file was write, the pattern is realized on the fly, 
        // just after the file was read it will fire XML validator. That way when the data is available, all validation is done. 
        // Because of this sequence, we do not need to Notify observing objects.
        public void Notify()
        {
        }
        #endregion

        #endregion Implementation

    }
}
