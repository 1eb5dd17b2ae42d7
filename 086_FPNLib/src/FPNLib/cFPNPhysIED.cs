#region using

using System;
using System.IO;
using System.Security;
using System.Xml;
using System.Xml.Linq;
using FPNDataTypes;
using FPNLib.Helpers;

#endregion

namespace FPNLib
{
    /// <summary>
    /// Responsible for handling the operations concerning the input (PHYSICAL) IED.
    /// </summary>
    /// <seealso cref="cFPNIED"/>
    internal class cFPNPhysIED : cFPNIED
    {
        #region Data

        /// <summary>
        /// A parent object of cFPNData, contains all the required data.
        /// </summary>
        private cFPNData fpnData;

        /// <summary>
        /// Denotes whether a rollback change should be implemented.
        /// </summary>
        private bool isRollBackChange;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor of the cFPNPhysIED class.
        /// </summary>
        /// <param name="fpnDataObj">FPN data object.</param>
        public cFPNPhysIED( cFPNData fpnDataObj )
        {
            this.fpnData = fpnDataObj;
            Initialize( );
        }

        #endregion

        #region Public Interface

        /// <summary>
        /// Initializes the Physical ICD's XML and its namespace.
        /// </summary>
        /// <exception cref="SecurityException">Not enough permissions to read the ICD template.</exception>
        /// <exception cref="XmlException">Invalid ICD template.</exception>
        /// <exception cref="FileNotFoundException">ICD template file does not exist.</exception>
        protected override void Initialize( )
        {
            // A missing path or file throws before any load, leaving the previous PhysXMLObj and
            // namespace in place.
            if ( !string.IsNullOrEmpty( this.fpnData.PhysXMLPath) && File.Exists( this.fpnData.PhysXMLPath ) )
            {
                try
                {
                    // Load and namespace change together; if loading fails both keep their old
                    // values.
                    this.fpnData.PhysXMLObj = XDocument.Load( this.fpnData.PhysXMLPath );
                    this.fpnData.PhysIEDNameSpace = cIedHelper.GetNameSpace( this.fpnData.PhysXMLObj );
                }
                catch ( SecurityException e )
                {
                    throw new SecurityException("Not enough permissions to read the ICD template." , e.InnerException);
                }
                catch ( XmlException e )
                {
                    throw new XmlException("Invalid ICD template." , e.InnerException);
                }
            }
            else
            {
                throw new FileNotFoundException("ICD template file does not exist.");
            }
        }

        /// <summary>
        /// Creates the LN tree.
        /// </summary>
        public override cFPNMapNode CreateLNTree( )
        {
            cFPNInputLNTreeCreator tree = new cFPNInputLNTreeCreator
            {
                TreeName = "Physical"
            };
            return tree.CreateTree( this.fpnData.PhysXMLObj );
        }

        /// <summary>
        /// Changes the IED.
        /// </summary>
        /// <param name="ied">IED to change to.</param>
        /// <param name="error">Error in case of any.</param>
        public override bool ChangeIED( string ied, ref string error )
        {
            // A null ied throws here, outside the try, so no rollback happens.
            if ( fpnData != null && ( !ied.Equals( this.fpnData.PhysXMLPath ) ) )
            {
                string currentFile = this.fpnData.PhysXMLPath;
                // The new path is set before Initialize reads it; currentFile keeps the old one
                // for rollback.
                this.fpnData.PhysXMLPath = ied;

                try
                {
                    Initialize( );
                    // This is true only inside the rollback call, so a successful rollback still
                    // returns false with an error, telling the caller the new template was not
                    // taken.
                    if ( isRollBackChange )
                    {
                        isRollBackChange = false;
                        error = "Error Changing the IED.";
                        return false;
                    }
                }
                catch ( Exception )
                {
                    if ( !isRollBackChange )
                    {
                        isRollBackChange = true;
                        // A single recursive attempt to reload the previous file; the flag stops
                        // it from recursing again.
                        return this.ChangeIED( currentFile , ref error );
                    }
                    else
                    {
                        // When rollback also fails, PhysXMLPath is left pointing at the previous
                        // file while PhysXMLObj holds whatever was loaded last.
                        isRollBackChange = false;
                        error = "Error rolling back on change IED exception.";
                        return false;
                    }
                }
                return true;
            }
            else
            {
                // Also reached when fpnData is null, so this message does not always mean the same
                // path was passed.
                error = "IED is same as the old one.";
                return false;
            }
        }



        #endregion
    }
}
