using System;
using System.Xml.Linq;
using CommonsLib.Common;
using FPNLib.Exceptions;
using System.Collections.Generic;
using System.IO;
using FPNLib.Extensions;
using static FPNLib.cFPNEngine;

namespace FPNLib
{
    internal class cFPNData
    {
        #region Properties

        /// <summary>
        /// Gets or sets the Physical IED XML object.
        /// </summary>
        /// <value>XDocument object representing the content of Physical XML IED.</value>
        public XDocument PhysXMLObj { get; set; }

        /// <summary>
        /// Gets or sets the Virtual XML object.
        /// </summary>
        /// <value>XDocument object representing the content of Virtual XML SCD.</value>
        public XDocument VirtXMLObj { get; set; }

        /// <summary>
        /// Gets or sets the Output XML object
        /// </summary>
        /// <value>XDocument object representing the content of Output XML.</value>
        public XDocument OutXMLObj { get; set; }

        /// <summary>
        /// Gets or sets the GooseSubscribeObj XML object
        /// </summary>
        /// <value>XDocument object representing the content of Standard Goose XML.</value>
        public XDocument GooseSubscribeObj { get; set; }

        /// <summary>
        /// Gets or sets the namespace of the physical xml.
        /// </summary>
        /// <value>XNamespace of Physical XML namespace</value>
        public XNamespace PhysIEDNameSpace { get; set; }

        /// <summary>
        /// Gets or sets the namespace of the virtual xml.
        /// </summary>
        /// <value>XNamespace of Virtual XML namespace</value>
        public XNamespace VirtSCDNameSpace { get; set; }

        /// <summary>
        /// Gets or sets the namespace of the output xml.
        /// </summary>
        /// <value>XNamespace of Output XML namespace</value>
        public XNamespace OutIEDNameSpace { get; set; }

        /// <summary>
        /// Gets or sets the Physical object's XML file path.
        /// </summary>
        /// <value>Physical IED XML file path.</value>
        public string PhysXMLPath { get; set; }

        /// <summary>
        /// Gets or sets the Virtual IED XML file path.
        /// </summary>
        /// <value>Virtual IED XML file path.</value>
        public string VirtXMLPath { get; set; }

        /// <summary>
        /// Gets or sets the Output XML file path.
        /// </summary>
        /// <value>Output XML file path.</value>
        public string OutXMLPath { get; set; }

        /// <summary>
        /// Gets or sets the virtual IED name.
        /// </summary>
        /// <value>Virtual IED name</value>
        public string VirtualIEDName { get; set; }

        /// <summary>
        /// Gets or sets the schema path.
        /// </summary>
        /// <value>schema file path.</value>
        public string SchemaPath { get; set; }

        /// <summary>
        /// Gets or sets the Project File Name 
        /// </summary>
        /// <value>Project File Name</value>
        public string ProjectFileName { get; set; }

        /// <summary>
        /// Gets or sets the Project File Path 
        /// </summary>
        /// <value>Project File Path </value>
        public string ProjectFilePath { get; set; }

        /// <summary>
        /// Gets or sets the physical object's device type.
        /// </summary>
        /// <value>Device type of the physical device</value>
        public DeviceType PhysicalDeviceType { get; set; }
        #endregion

        /// <summary>
        /// This is a public field rather than a property, and every instance starts with an empty
        /// list.
        /// </summary>
        public List<cIEDData> virtualIEDList = new List<cIEDData>();

		/// <summary>
		/// Prevents a default instance of the <see cref="cFPNData"/> class from being created.
		/// </summary>
		private cFPNData()
        {
         
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="cFPNData"/> class.
        /// </summary>
        /// <param name="physIEDPath">The physical IED path.</param>
        /// <param name="scdPath">The SCD path.</param>
        /// <param name="schemaPath">The schema path.</param>
        public cFPNData(string physIEDPath, string scdPath, string schemaPath)
        {
            this.PhysXMLPath = physIEDPath;
            this.VirtXMLPath = scdPath;
            this.SchemaPath = schemaPath;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="cFPNData"/> class.
        /// </summary>
        /// <param name="projectDir">The project directory.</param>
        /// <param name="schemaPath">The schema path.</param>
        public cFPNData(string projectDir, string schemaPath)
        {
            // The project constructor needs Output.xml in the folder, and the load throws if it is
            // missing.
            var doc = XDocument.Load(Path.Combine(projectDir, "Output.xml"));
            SchemaPath = schemaPath;

            this.OutXMLObj = doc;

            // Load the goose subscribe file
            string gooseFile = Path.Combine(projectDir, "GooseSubscribe.conf");
            // The GOOSE subscribe file is optional; when it is absent, GooseSubscribeObj stays
            // null.
            if (File.Exists(gooseFile))
            {
                this.GooseSubscribeObj = XDocument.Load(gooseFile);
            }

            // The root must have a FpnProjectData child with the PhysicalXMLPath, VirtualXMLPath
            // and VirtualIEDNAME attributes, or a null dereference occurs.
            var fpnProjElem = doc.Root.Element(doc.Root.Name.Namespace + "FpnProjectData");

            // The stored paths are combined with the project folder, so relative entries resolve
            // against it and absolute ones are kept as they are.
            this.PhysXMLPath = Path.Combine(projectDir, fpnProjElem.Attribute("PhysicalXMLPath").Value);
            this.VirtXMLPath = Path.Combine(projectDir, fpnProjElem.Attribute("VirtualXMLPath").Value);
            this.VirtualIEDName = fpnProjElem.Attribute("VirtualIEDNAME").Value;
        }
    }

    
}
