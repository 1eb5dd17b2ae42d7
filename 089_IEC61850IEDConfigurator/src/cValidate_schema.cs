using System;
using System.IO;
using System.Windows.Forms;
using CommonsLib;
using SCLLib;

namespace IEC61850_IED_Configurator
{
    #region "Class Methods"

    /// <summary>
    /// Validates an SCL file against the schemas held in the schema bank. The check starts at the
    /// latest schema version in the bank and works back through previous versions until the file
    /// passes validation or no further versions are available.
    /// </summary>
	public class cValidate_schema
    {
        #region "User-created definitions"

        // Holds the result of the schema validation regardless of version
        private bool m_Result = false;

        // File to check against schema
        private string m_File = string.Empty;

        // Holds latest error message after premature exit from function
        private string m_Invalidity_reason = string.Empty;

        // Holds latest schema version validated against
        private string m_SchemaVer = string.Empty;

        // Holds application path to where the schemas are held
        private string m_ApplicationPath = Application.StartupPath;

        #endregion

        #region "Constructors"

        /// <summary>
        /// Class constructor simply supporting SCL filename
        /// </summary>
        public cValidate_schema(string SCL_Filename)
        {
            m_File = SCL_Filename;
        }

        #endregion

        #region "Public Functions"

        /// <summary>
        /// Executes the schema checking sequence. The check starts at the latest schema version
        /// in the bank and works back until the file stops failing the check. If no version
        /// passes, the reason of the last failure is kept.
        /// </summary>
        /// <remarks></remarks>
        public void Execute()
        {
            // With no file set, Execute returns at once and the result stays false.
            if (string.IsNullOrEmpty(m_File))
            {
                return;
            }

            string A_SchemaVer;
            string A_TempDir = null;

            A_TempDir = string.Empty;

            try
            {
                bool Just_checking = true;

                // the only failure mode here is invalid XML data or file is not found!
                var A_SCL = new cSCL(m_File);

                // The bank file is looked up under ApplicationPath\Schemas, so a custom path must
                // contain that subfolder.
                var B_Schema = new cSchema(Path.Combine(ApplicationPath + "\\Schemas\\", "SCL_Bank_Ed2.bin"));
                var mySchemaClient = B_Schema;
                mySchemaClient.OpenBank();

                // Start with the latest schema version held in the bank
                A_SchemaVer = mySchemaClient.LatestSchemaVersion;

                // If the bank has no versions, the loop is skipped. Just_checking is then false,
                // so m_Result ends up true with version "Unknown".
                if (string.IsNullOrEmpty(A_SchemaVer))
                {
                    Just_checking = false;
                    m_SchemaVer = "Unknown";
                }

                // Try the latest schema versions first and work back through the previous versions
                while (Just_checking)
                {
                    try
                    {
                        // Make space
                        A_TempDir = PathUtils.GetUniqueTempFolder();
                        Directory.CreateDirectory(A_TempDir);
                        // Extract the schema file in SCL_Bank
                        mySchemaClient.Extract(A_SchemaVer, A_TempDir);
                        // Check the SCL file against extracted schema file
                        string A_FName = Path.Combine(A_TempDir, "scl.xsd");
                        // run validation
                        A_SCL.Validate(A_FName);
                        // Validate signals failure by throwing, so reaching this line means the
                        // file passed against A_SchemaVer.
                        Just_checking = false; // if we get this far then no exceptions thrown
                        m_SchemaVer = A_SchemaVer;
                    }
                    catch (Exception ex)
                    {
                        // One of the checks has thrown. Save error in case this is the last try
                        A_SchemaVer = mySchemaClient.get_PreviousSchemaVersion(A_SchemaVer);
                        if (string.IsNullOrEmpty(A_SchemaVer))
                        {
                            m_SchemaVer = My.Resources.VALUE_INVALID;
                            m_Invalidity_reason = ex.Message;
                            break; 
                        }
                    }
                }

                // close the schema bank and leave the building
                mySchemaClient.CloseBank();

                m_Result = !Just_checking;
                return; // avoid Exception handler and return
            }
            catch (Exception ex)
            {
                // The exception is rethrown with the message only, so its type and stack trace are
                // lost.
                throw new Exception(ex.Message);
            }
            finally
            {
                if (!string.IsNullOrEmpty(A_TempDir) && Directory.Exists(A_TempDir))
                {
                    Directory.Delete(A_TempDir, true);
                }
            }


        }
        
        #endregion
        
        #region "Public Properties"

        /// <summary>
        /// Get property for latest schema version validated against
        /// </summary>
        public string Schema_version
        {
            get { return m_SchemaVer; }
        }

        /// <summary>
        /// Returns information about the validation result failure
        /// </summary>
        public string Invalidity_reason
        {
            get { return m_Invalidity_reason; }
        }

        /// <summary>
        /// Returns a result speaking for the validation against the schema
        /// </summary>
        public bool Is_valid_against_schema
        {
            get { return m_Result; }
        }

        /// <summary>
        /// Path of the directory where the schemas are held
        /// </summary>
        /// <remarks>if the value passed is a valid directory then this is the path taken
        /// to the schemas. Otherwsie the main application path is used</remarks>
        public string ApplicationPath
        {
            get { return this.m_ApplicationPath; }
            // An empty path or one that doesn't exist falls back to the startup folder rather than
            // being stored.
            set
            {
                // See if the path given is a directory
                if (!string.IsNullOrEmpty(value) && Directory.Exists(value))
                {
                    m_ApplicationPath = value;
                }
                else
                {
                    m_ApplicationPath = Application.StartupPath;
                }
            }
        }
        
        #endregion
    }

    #endregion
}
