/*
 * Holds the string names and literal values that other code uses to read and write SCL-style XML.
 * These include attribute and element names, private extension type names, default attribute
 * values, and file and path names for saved projects. Every member is a public const string, so
 * its value is copied into each calling assembly at compile time, and a change here reaches those
 * callers only after they are rebuilt. Several values repeat under different names, and each copy
 * must be edited on its own.
 */
using System;
using System.Resources;

namespace FPNLib.Infrastructure
{
    /// <summary>
    /// Static and made only of constants, so it needs no setup. XML names are case-sensitive, so
    /// values such as lnClass and lnType must keep their exact casing to match a document.
    /// </summary>
    public static class Constants
    {
        #region XML Constants
        /// <summary>
        /// In SCL, prefix, lnClass and inst together identify a logical node instance.
        /// </summary>
        public const string PrefixAttrib = "prefix";
        public const string InstAttrib = "inst";
        public const string LnClassAttrib = "lnClass";
        public const string LNTypeAttrib = "lnType";
        public const string IDAttrib = "id";
        public const string CDCAttrib = "cdc";
        public const string NameAttrib = "name";
        public const string TypeAttrib = "type";
        public const string BTypeAttrib = "bType";
        public const string IEDNameAttrib = "iedName";
        public const string DescriptionAttrib = "desc";
        public const string XmlnsAttrib = "xmlns";
        public const string OriNameAttrib = "oriName";
        public const string OriPathAttrib = "oriPath";
        public const string IsMappedAttrib = "isMapped";
        public const string MappedElementPathAttrib = "mappedElementPath";
        public const string CurrentElementPathAttrib = "currentElementPath";
        public const string IsChildrenMapped = "isChildrenMapped";
        /// <summary>
        /// These two name elements of the data type templates, not attributes, although they sit
        /// among the attribute names.
        /// </summary>
        public const string EnumType = "EnumType";
        public const string Enum = "Enum";
        #endregion

        #region GOOSEServiceConstants
        /// <summary>
        /// Attribute names that a GSE address entry carries to point at its GOOSE control block and
        /// that block's logical device instance.
        /// </summary>
        public const string GseCBNameAttrib = "cbName";
        public const string GseLdInstAttrib = "ldInst";

        #endregion

        #region Project Constants
        /// <summary>
        /// This region mixes project setting keys, such as the physical and virtual XML paths, with
        /// further SCL attribute names.
        /// </summary>
        public const string PhysicalXMLPath = "PhysicalXMLPath";
        public const string VirtualXMLPath = "VirtualXMLPath";
        public const string VirtualIEDNAME = "VirtualIEDNAME";
        public const string MaxAttrib = "max";
        public const string IpAddrAttrib = "ipAddress";
        public const string SubnetAttrib = "subnetMask";
        public const string GatewayAttrib = "gateway";
        public const string AccessPoint = "AccessPoint";
        public const string ConfigRevAttrib = "configVersion";
        public const string APNameAttrib = "apName";
        public const string SupportedVLANsAttrib = "SupportedVLANs";
        public const string InterfaceAttrib = "interface";
        public const string CommDetailAttrib = "commDetail";
        public const string TcpAttrib = "tcp";
        public const string UdpAttrib = "udp";
        public const string MaxOccursAttrib = "maxOccurs";
        public const string MinOccursAttrib = "minOccurs";
        /// <summary>
        /// These are private extension type names built from the shared prefix declared lower down
        /// plus a hyphenated suffix. The prefix is written out literally rather than concatenated,
        /// so a new prefix means editing each one by hand.
        /// </summary>
        public const string PortAssignmentPresentationsAttrib = "FennoZa-PortAssignmentPresentations";
        public const string VlanDetailsAttrib = "FennoZa-VlanDetails";
        public const string PortAssignmentDetailsAttrib = "FennoZa-PortAssignmentDetails";
        public const string BindableType = "FennoZa-BindableType";
        public const string Interface1PublishEnable = "Interface1-Publish-Enable";
        public const string ServiceTypeAttrib = "serviceType";
        public const string IntAddrAttrib = "intAddr";
        public const string MaxGooseAttrib = "maxGOOSE";
        public const string DatSetAttrib = "datSet";
        public const string BufTimeAttrib = "bufTime";
        public const string IntgPdAttrib = "intgPd";
        public const string BufferedAttrib = "buffered";
        /// <summary>
        /// Trigger option attribute names on a TrgOps element: data change, quality change, data
        /// update, integrity period and general interrogation.
        /// </summary>
        public const string TrgOpsDataChangeAttrib = "dchg";
        public const string TrgOpsQualityChangeAttrib = "qchg";
        public const string TrgOpsDataUpdateAttrib = "dupd";
        public const string TrgOpsPeriodAttrib = "period";
        public const string TrgOpsGeneralInterrogationAttrib = "gi";
        /// <summary>
        /// Attribute names on an OptFields element. The configuration revision flag is named
        /// configRef in SCL, even though the member name says ConfigRev.
        /// </summary>
        public const string OptFieldsSequenceNumberAttrib = "seqNum";
        public const string OptFieldsTimestampAttrib = "timeStamp";
        public const string OptFieldsDatasetAttrib = "dataSet";
        public const string OptFieldsReasonCodeAttrib = "reasonCode";
        public const string OptFieldsDataReferenceAttrib = "dataRef";
        public const string OptFieldsEntryIdAttrib = "entryID";
        public const string OptFieldsConfigRevAttrib = "configRef";
        public const string OptFieldsBufferOverflowAttrib = "bufOvfl";
        public const string IedTypeAttrib = "iedType";

        /// <summary>
        /// Element names, as distinct from the attribute names above, covering the SCL hierarchy
        /// from the SCL root through IED, LDevice and LN down to DOI and DAI instances, and their
        /// DOType and DAType templates.
        /// </summary>
        public const string DOElem = "DO";
        public const string DOIElem = "DOI";
        public const string LNodeTypeElem = "LNodeType";
        public const string IEDElem = "IED";
        public const string ConnectedAPElem = "ConnectedAP";
        public const string SubNetworkElem = "SubNetwork";
        public const string LN0Elem = "LN0";
        public const string LNElem = "LN";
        public const string DOTypeElem = "DOType";
        public const string DAElem = "DA";
        public const string DATypeElem = "DAType";
        public const string DAIElem = "DAI";
        public const string SDIElem = "SDI";
        public const string SDOElem = "SDO";
        public const string SCLElem = "SCL";
        public const string ServerElem = "Server";
        public const string SettingControl = "SettingControl";
        public const string ServicesElem = "Services";
        public const string ClientServicesElem = "ClientServices";
        public const string LDeviceElem = "LDevice";
        public const string RCB = "ReportControl";
        public const string RptEnabledElem = "RptEnabled";
        public const string GCB = "GSEControl";
        public const string GSE = "GSE";
        /// <summary>
        /// Same value as OriNameAttrib above, but a separate constant, so editing one leaves the
        /// other unchanged.
        /// </summary>
        public const string OriName = "oriName";

        public const string AddressElem = "Address";
        public const string AddressPElem = "P";
        public const string DatasetElem = "DataSet";
        public const string FCDA = "FCDA";
        public const string PrivateElem = "Private";
        public const string OriginalPNElem = "OriginalPN";
        public const string DataTypeTemplates ="DataTypeTemplates";
        public const string SubstationElement = "Substation";
        public const string fpnDataElem = "FpnProjectData";
        public const string BDAElem = "BDA";
        /// <summary>
        /// Private extension type names below are built with this prefix followed by a hyphen, for
        /// example "FennoZa" plus "-VlanDetails" giving "FennoZa-VlanDetails".
        /// </summary>
        public const string FennozaNSPrefix = "FennoZa";
        public const string ReservedClientsDetailsType = "FennoZa-ReservedClientsIPDetails";
        public const string ReservedClientElem = "ReservedClient";
        public const string ReservedClientsElem = "ReservedClients";
        public const string ClientLNElem = "ClientLN";
        public const string PortElem = "Port";
        public const string PortDetailsElem = "PortDetails";
        public const string PortAssignmentPresentationElem = "PortAssignmentPresentation";
        public const string VLANElem = "VLAN";
        public const string InputsElem = "Inputs";
        public const string ExtRefElem = "ExtRef";
        public const string fPNTemplateVersionNumber = "fPN-Template-VersionNumber";
        public const string TrgOpsElem = "TrgOps";
        public const string OptFieldsElem = "OptFields";
        public const string ServerAtElem = "ServerAt";
        #endregion

        #region Constants

        /// <summary>
        /// ElementMappedStatus, BoolStatus and True all hold lowercase true, and
        /// ElementUnMappedStatus and False hold false, matching the lexical form of xs:boolean.
        /// </summary>
        public const string ElementMappedStatus = "true";
        public const string ElementUnMappedStatus = "false";
        public const string OriginalPNNamespace = "http://www.zallanex-electric.com/FennoZa/XMLSchema";
        public const string OriginalPNPrivateType = "JaldeMex-FennoZa-OriginalPN";
        public const string FennozaConfAttrPrivateType = "FennoZa-ConfigurableAttributes";
        public const string FennozaUniqueIdPrivateType = "FennoZa-UniqueID";
        public const string FennozaUniqueAddress = "JaldeMex-FennoZa-UniqueDataAddress";
        public const string BoolStatus = "true";
        public const string LnClassLLN0Value = "LLN0";
        public const string LnClassLPHDValue = "LPHD";
        public const string BindableTypeVI = "VI";
        public const string BindableTypeOrdRun = "OrdRun";
        public const string BindableTypeAni = "ANI";
        public const string VipName = "VIP-Name";
        public const string OrdRunName = "OrdRun-Name";
        public const string AnInName = "AnIn-Name";
        public const string IndPrefix = "Ind";
        public const string InRefPrefix = "InRef";
        public const string StValDA = "stVal";
        public const string AnInPrefix = "AnIn";
        /// <summary>
        /// Default GOOSE destination in the hyphenated MAC-Address form that SCL uses. It is the
        /// first address of the multicast range IEC 61850 sets aside for GOOSE. The default APPID
        /// below is four hex zeros.
        /// </summary>
        public const string DefaultGoCBMACAddress = "01-0C-CD-01-00-00";
        public const string DefaultGoCBAppID = "0000";
        public const string AppIDType = "APPID";
        public const string MACAddressType = "MAC-Address";
        public const string FennozaPBSupportedType = "FennoZa-PBSupported";
        public const string SMVServiceType = "SMV";
        public const string P5Type = "Tortenor P5";
        public const string LnClassLPVI = "LPVI";
        public const string InstSystem = "System";
        public const string HighPerformGoose = "HighPerformGOOSE";
        /// <summary>
        /// Defaults for bufTime and intgPd, kept as text so they can be written straight into
        /// attributes. SCL measures both in milliseconds, so these give 1 second of buffering and a
        /// 5 second integrity period.
        /// </summary>
        public const string BufTimeDefValue = "1000";
        public const string IntgPdDefValue = "5000";
        public const string True = "true";
        public const string False = "false";
        public const string SubnetworkNameDefValue = "NONE";
        public const string IedNameDefValue = "TEMPLATE";
        public const string P5GooseSupportPrivateType = "JaldeMex-IEDP5x-GOOSE";
        public const string P5LDeviceRelayInst = "Relay";
        public const string P5GooseSubLN = "P5NISTGGIO1";
        /// <summary>
        /// Ends with a hyphen, so a suffix appended to it forms a complete private type name
        /// without an added separator.
        /// </summary>
        public const string SETPrivateTypePrefix = "JaldeMex-SET-";
        public const string DPCControlDOType = "DPC_CONTROL";
        public const string SPCControlDOType = "SPC_CONTROL_NS";

        public const string DPC = "DPC";
        public const string SPC = "SPC";
        #endregion

        public const string GoEnaCBPrefix = "GoEnaCB";
        public const string BehName = "Beh";
        public const string ModName = "Mod";

        #region File Path Constants
        public const string TempProjectDataFolderName = "ProjectData";
        public const string TempZipFileName = "tempzipfile";
        /// <summary>
        /// The extension keeps its leading dot, so it can be appended directly to a base name;
        /// Plant becomes Plant.fpn.
        /// </summary>
        public const string SaveFileExtension = ".fpn";
        public const string OutputSaveFileName = "Output.xml";
        public const string GooseSubscribeFileName = "GooseSubscribe.conf";
        public const string DataTypeTemplatesXmlFileName = "DataTypeTemplates.xml";
        /// <summary>
        /// A colon and a slash held as strings; joining tree item names A, B and C with the slash
        /// gives A/B/C.
        /// </summary>
        public const string LN_NAME_DELIMITER = ":";
        public const string TREE_ITEM_PATH_DELIMITER = "/";
        
        #endregion
        #region LN Prefixes

        public const string PHYSICAL = "Physical";
        public const string VIRTUAL = "Virtual";

        #endregion



    }
}
