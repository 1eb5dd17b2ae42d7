/*
 * Builds window titles for the application's forms, chosen by a MyFormType value. The details come
 * either from a clone of an IED identification or from an SCL file name; the standard title is
 * read from the SCL header of that file, or of the IED when no file name is set. Any failure while
 * building a title is rethrown as a fatal form-title error.
 */
using System;
using Microsoft.VisualBasic;
using System.Windows.Forms;
using SCLLib;

namespace IEC61850_IED_Configurator
{
    public class cFormTitles
    {
        public enum MyFormType
        {
            EXPLORER,
            MCLEDITOR_ICD,
            MCLEDITOR_SCL,
            MCLEDITOR_MCB_DISK,
            MCLEDITOR_MCB_IED,
            VALIDATION,
            SCLVIEW,
            GOOSE_QUICK_PICK,
            MANAGE_SCL_SCHEMA,
            DATASET_FCDA_PICKER,
            MCLEDITOR_CID
        }

        /// <summary>
        /// Set only by the IED constructor; with the file-name constructor it stays null.
        /// </summary>
        private cIEDIdentification m_IED;
        private string m_Filename = string.Empty;

        /// <summary>
        /// Constructor to instantiate the object with the IED to title details from
        /// </summary>
        /// <param name="IED">The IED object management variable</param>
        public cFormTitles(cIEDIdentification IED)
        {
            // Keeps what IED.Clone returns, not the argument itself; a null IED throws here.
            m_IED = (cIEDIdentification)IED.Clone();
        }

        /// <summary>
        /// Constructor to instantiate the object with a filename to title details from
        /// </summary>
        /// <param name="Filename">The filename to extract the title details from</param>
        public cFormTitles(string Filename)
        {
            m_Filename = Filename;
        }

        /// <summary>
        /// Public function to compile the required form title
        /// </summary>
        /// <param name="FormType">Type of form</param>
        /// <returns>A string containing the form title</returns>
        public string CompileFormTitle(MyFormType FormType)
        {
            string FormTitle = null;

            try
            {
                switch (FormType)
                {
                    case MyFormType.EXPLORER:
                        FormTitle = CompileStandardTitle();
                        break;
                    case MyFormType.MCLEDITOR_ICD:
                        FormTitle = My.Resources.TITLE_NEW_CONFIGURATION;
                        break;
                    case MyFormType.MCLEDITOR_SCL:
                    // These cases read m_IED.IEDName and so need the IED constructor; with only a
                    // file name, m_IED is null, the access throws and the catch below reports it
                    // as a fatal error.
                    case MyFormType.MCLEDITOR_MCB_IED:
                        FormTitle = CompileStandardTitle() + ", IED: " + m_IED.IEDName;
                        break;
                    case MyFormType.MCLEDITOR_MCB_DISK:
                    case MyFormType.SCLVIEW:
                    case MyFormType.MCLEDITOR_CID:
                        // The file name given to the constructor is used only when there is no
                        // IED; the chosen path is then replaced by the ShortPathName that
                        // cShortPathName produces.
                        if (m_IED == null)
                        {
                            FormTitle = m_Filename;
                        }
                        else
                        {
                            FormTitle = m_IED.Filename;
                        }

                        cShortPathName SPN = new cShortPathName(FormTitle);
                        SPN.Execute();
                        FormTitle = SPN.ShortPathName;
                        break;
                    case MyFormType.VALIDATION:
                        FormTitle = CompileStandardTitle() + ", IED: " + m_IED.IEDName + " - " + My.Resources.TITLE_VALIDATION_LOG;
                        break;
                    case MyFormType.GOOSE_QUICK_PICK:
                        FormTitle = My.Resources.TITLE_GOOSE_QUICK_PICK;
                        break;
                    case MyFormType.MANAGE_SCL_SCHEMA:
                        FormTitle = My.Resources.TITLE_MANAGE_SCHEMAS;
                        break;
                    case MyFormType.DATASET_FCDA_PICKER:
                        FormTitle = My.Resources.TITLE_DATASET_PICKER;
                        break;
                    default:
                        FormTitle = string.Empty;
                        break;
                }
            }
            catch (Exception ex)
            {
                // The new exception carries only text, the resource message, a period, a newline
                // and the original message, not the original exception or its stack trace.
                throw new Exception(My.Resources.ERROR_FATAL_FORM_TITLES + "." + Constants.vbNewLine + ex.Message);
            }

            return FormTitle;
        }


        /// <summary>
        /// Private function to compile the standard self-compiling title
        /// </summary>
        /// <returns>A string containing the standard title</returns>
        private string CompileStandardTitle()
        {
            string Title = null;
            cSCLHeaderData myHeader;

            // A file name takes priority over the IED header, and a new cSCL is built from that
            // file on every call.
            if (!string.IsNullOrEmpty(m_Filename))
            {
                myHeader = new cSCL(m_Filename).GetSCLHeaderData();
            }
            else
            {
                myHeader = m_IED.SCLHeader;
            }

            // The version is trimmed of trailing spaces and the period is added only before a
            // non-empty revision: ID "Bay1", version "2 " and revision "A" give "Bay1 (v2.A)", and
            // an empty revision gives "Bay1 (v2)".
            Title = myHeader.HeaderID + " (v" + myHeader.HeaderVersion.TrimEnd();
            if (!string.IsNullOrEmpty(myHeader.HeaderRevision))
            {
                Title = Title + ".";
            }
            Title = Title + myHeader.HeaderRevision + ")";

            return Title;
        }
    }
}
