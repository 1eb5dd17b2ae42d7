#region using

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using FPNDataTypes;
using FPNLib.Helpers;


#endregion

namespace FPNLib
{
    /// <summary>
    /// Responsible for handling the operations concerning the output (VIRTUAL) IED.
    /// </summary>
    /// <seealso cref="cFPNIED"/>
    internal class cFPNOutputIED
    {
        #region Data

        /// <summary>
        /// A parent object of cFPNData, contains all the required data.
        /// </summary>
        private cFPNData fpnData;

        /// <summary>
        /// Performs the merging operation of LN and FCDA nodes.
        /// </summary>
        private cDTTMerger dttMerger;

        #endregion

        #region Constructor

        /// <summary>
        /// Default constructor for the cFPNOutputIED class.
        /// </summary>
        public cFPNOutputIED( )
        {
        }

        /// <summary>
        /// Constructor for the cFPNOutputIED class.
        /// </summary>
        /// <param name="fpnDataObj">Fpn data object.</param>
        public cFPNOutputIED( cFPNData fpnDataObj )
        {
            this.fpnData = fpnDataObj;
            // Order matters: the output document must exist before the merger is given OutXMLObj
            // below.
            CreateOutputXDoc( );

            this.dttMerger = new cDTTMerger( fpnData.PhysXMLObj , fpnData.OutXMLObj );
        }

        /// <summary>
        /// Constructor for the cFPNOutputIED class.
        /// </summary>
        /// <param name="fpnDataObj">Fpn data object.</param>
        /// <param name="shouldReadMappingInfo">Whether we should read the mapping information or not.</param>
        public cFPNOutputIED( cFPNData fpnDataObj, bool shouldReadMappingInfo )
        {
            this.fpnData = fpnDataObj;
            // This overload skips CreateOutputXDoc, so OutXMLObj must already be set on fpnData or
            // the merger gets whatever value it currently holds.
            this.dttMerger = new cDTTMerger( fpnData.PhysXMLObj , fpnData.OutXMLObj );
        }

        #endregion

        #region Public interface

        /// <summary>
        /// Gets the DTT merger object.
        /// </summary>
        /// <returns>DTT Merger object.</returns>
        public cDTTMerger GetDttMerger( )
        {
            return this.dttMerger;
        }

        /// <summary>
        /// Creates the output XML document.
        /// </summary>
        /// <remarks>
        /// All the other functions, like creating communication AP, are executed through this function only.
        /// Must be executed in order to get the IED correct.
        /// </remarks>
        public void CreateOutputXDoc( )
        {
            // Without a virtual template nothing is built and OutXMLObj keeps its previous value.
            if ( this.fpnData != null && this.fpnData.VirtXMLObj != null )
            {
                // SCL Element and its corresponding data.
                fpnData.OutXMLObj = new XDocument( this.fpnData.VirtXMLObj );
                // The namespace is read from the copy, and every later lookup in the output relies
                // on it being set first.
                fpnData.OutIEDNameSpace = cIedHelper.GetNameSpace( this.fpnData.OutXMLObj );
                // Strips every Private element copied from the virtual template; private data is
                // then taken from the physical template in the configure steps.
                fpnData.OutXMLObj.Descendants( ).Elements( fpnData.OutIEDNameSpace + "Private" ).Remove( );
                // Header first, then access point, then IED; AddFpnProjectData runs at the end of
                // ConfigureOutputIED, so it lands after all copying.
                this.ConfigureOutputSCLElement( );
                this.ConfigureOutputCommunicationAP( );
                this.ConfigureOutputIED( );
            }
        }

        /// <summary>
        /// Configures the SCl element by adding the physical ICD's SCL element and appends its attributes within it.
        /// </summary>
        private void ConfigureOutputSCLElement( )
        {
            if ( this.fpnData != null && this.fpnData.PhysXMLObj != null && this.fpnData.OutXMLObj != null )
            {
                XElement outputXMLSCL = fpnData.OutXMLObj.Descendants( this.fpnData.OutIEDNameSpace + "SCL" ).FirstOrDefault( );
                if ( outputXMLSCL != null)
                {
                    // All SCL attributes are cleared, so the output header keeps none of the
                    // virtual template's attributes, only the physical ones.
                    outputXMLSCL.RemoveAttributes( );
                    IEnumerable<XAttribute> attributes = null;
                    XElement physicalXMLSCL = fpnData.PhysXMLObj.Descendants( this.fpnData.PhysIEDNameSpace + "SCL" ).FirstOrDefault( );
                    if ( physicalXMLSCL != null )
                    {
                        attributes = physicalXMLSCL.Attributes( );
                    }
                    if ( attributes != null)
                    {
                        foreach ( XAttribute attrib in attributes )
                        {
                            // Attributes are rebuilt by name and value so the output does not
                            // share nodes with the physical document.
                            outputXMLSCL.Add( new XAttribute( attrib.Name , attrib.Value ) );
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Configures the Communication AP element depending upon the physical ICD and subsequently virtual ICD.
        /// </summary>
        private void ConfigureOutputCommunicationAP( )
        {
            if ( this.fpnData != null && this.fpnData.PhysXMLObj != null && this.fpnData.OutXMLObj != null )
            {
                // Keeps only the access points that belong to the virtual IED name, so the
                // FirstOrDefault below finds that IED's point.
                fpnData.OutXMLObj.Descendants( this.fpnData.VirtSCDNameSpace + "ConnectedAP" ).Where( x => ( string )x.Attribute( "iedName" ) != this.fpnData.VirtualIEDName ).Remove( );
                // Descendants never returns null, so the check below always passes and Remove
                // simply does nothing on an empty sequence.
                IEnumerable<XElement> outputCommunication = fpnData.OutXMLObj.Descendants( this.fpnData.OutXMLObj.Root.Name.Namespace + "Substation" );
                if ( outputCommunication != null )
                {
                    outputCommunication.Remove( );
                }
                XElement outputCommunicationAPElement = fpnData.OutXMLObj.Descendants( fpnData.OutIEDNameSpace + "ConnectedAP" ).FirstOrDefault( );
                XElement physicalCommunicationAPElement = fpnData.PhysXMLObj.Descendants( fpnData.PhysIEDNameSpace + "ConnectedAP" ).FirstOrDefault( );
                // The virtual access point is looked up with the physical namespace, so if the two
                // templates use different namespaces it comes back null.
                XElement virtualCommunicationAPElement = fpnData.VirtXMLObj.Descendants( fpnData.PhysIEDNameSpace + "ConnectedAP" ).FirstOrDefault( );
                if ( outputCommunicationAPElement != null && physicalCommunicationAPElement != null )
                {
                    cIedHelper.CopyAllPrivateTypes( physicalCommunicationAPElement , 
                        outputCommunicationAPElement , 
                        virtualCommunicationAPElement );
                }
            }
        }

        /// <summary>
        /// Configures the output IED by copying the attributes of the physical ICD IED node and the services.
        /// </summary>
        private void ConfigureOutputIED( )
        {
            if ( this.fpnData != null && this.fpnData.PhysXMLObj != null && this.fpnData.OutXMLObj != null )
            {
                // Configure the IED node, with the values coming from both of the ICD nodes.
                XElement outputIEDElement = fpnData.OutXMLObj.Descendants( this.fpnData.OutIEDNameSpace + "IED" ).FirstOrDefault( );
                XElement physIEDElement = fpnData.PhysXMLObj.Descendants( this.fpnData.PhysIEDNameSpace + "IED" ).FirstOrDefault( );

                if ( outputIEDElement != null && physIEDElement != null )
                {
                    cIedHelper.CopyAllPrivateTypes( physIEDElement , outputIEDElement , null );
                    // Copying all the attributes of ICD onto the SCD.
                    IEnumerable<XAttribute> xAttributesOutput = outputIEDElement.Attributes( );
                    foreach ( XAttribute attrib in physIEDElement.Attributes( ) )
                    {
                        // Attributes are matched by local name, so one that differs only in
                        // namespace still counts as present and is overwritten.
                        if ( !xAttributesOutput.Any( x => x.Name.LocalName == attrib.Name.LocalName ) )
                        {
                            outputIEDElement.Add( new XAttribute( attrib ) );
                        }
                        else if (attrib.Name != "name")
                        {
                            // The IED name attribute is kept from the virtual template; every
                            // other matching attribute takes the physical value.
                            outputIEDElement.Attribute( attrib.Name.LocalName ).Value = attrib.Value;
                        }
                    }


                    // SingleOrDefault throws if a document holds more than one Server element.
                    outputIEDElement = fpnData.OutXMLObj.Descendants( this.fpnData.OutIEDNameSpace + "Server" ).SingleOrDefault( );
                    physIEDElement = fpnData.PhysXMLObj.Descendants( this.fpnData.PhysIEDNameSpace + "Server" ).SingleOrDefault( );

                    if ( outputIEDElement != null && physIEDElement != null )
                    {
                        xAttributesOutput = outputIEDElement.Attributes( );
                        foreach ( XAttribute attrib in physIEDElement.Attributes( ) )
                        {
                            if ( !xAttributesOutput.Any( x => x.Name.LocalName == attrib.Name.LocalName ) )
                            {
                                outputIEDElement.Add( new XAttribute( attrib ) );
                            }
                            else
                            {
                                // Unlike the IED element, the Server element has no exception for
                                // "name", so every shared attribute is overwritten.
                                outputIEDElement.Attribute( attrib.Name.LocalName ).Value = attrib.Value;
                            }
                        }

                        // Configuring the services.
                        XElement physicalIEDServices = fpnData.PhysXMLObj.Descendants( this.fpnData.PhysIEDNameSpace + "Services" ).SingleOrDefault( );
                        XElement virtualIEDServices = fpnData.OutXMLObj.Descendants( this.fpnData.OutIEDNameSpace + "Services" ).SingleOrDefault( );
                        // Replaces the whole Services element with a copy of the physical one; if
                        // either Services element is missing nothing is replaced.
                        if ( physicalIEDServices != null && virtualIEDServices != null )
                        {
                            virtualIEDServices.ReplaceWith( new XElement( physicalIEDServices ) );
                        }
                    }
                    // Project data is added only when both IED elements are found.
                    this.AddFpnProjectData( );
                }
            }
        }

        /// <summary>
        /// Creates the SCL tree.
        /// </summary>
        public cFPNMapNode CreateSCLTree( )
        {
            var tree = new cFPNOutputLNTreeCreator( );
            return tree.CreateTree( fpnData.OutXMLObj );
        }

        /// <summary>
        /// Adds the project data, like paths of both physical as well as virtual ICDs.
        /// </summary>
        public void AddFpnProjectData( )
        {
            try
            {
                if ( this.fpnData.OutXMLObj != null )
                {
                    XElement addPrivateInfo = new XElement( this.fpnData.OutXMLObj.Root.Name.Namespace + "FpnProjectData" );

                    // Only file names are stored, not full paths, so the output does not record
                    // folders.
                    addPrivateInfo.SetAttributeValue( "PhysicalXMLPath" , Path.GetFileName( fpnData.PhysXMLPath ) );
                    addPrivateInfo.SetAttributeValue( "VirtualXMLPath" , Path.GetFileName( fpnData.VirtXMLPath ) );
                    addPrivateInfo.SetAttributeValue( "VirtualIEDNAME" , this.fpnData.VirtualIEDName );
                    // AddFirst puts the element at the top of the root, ahead of the header and
                    // IED.
                    this.fpnData.OutXMLObj.Root.AddFirst( addPrivateInfo );
                }
            }
            catch (NullReferenceException e)
            {
                // Only the inner exception is passed on, so the original null reference is lost as
                // the cause when it has no inner exception.
                throw new NullReferenceException("Cannot add invalid nodes to the XmlDocument." , e.InnerException);
            }
        }
        #endregion
    }
}
