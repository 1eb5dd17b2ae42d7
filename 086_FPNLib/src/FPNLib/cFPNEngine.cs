/*
 * Holds one mapping project between a physical IED and a virtual IED taken from an SCD file. It
 * offers loading, capacity validation, node mapping, comparison, export and saving, all over one
 * shared cFPNData. Both constructors build cFPNData first. The physical, virtual and output IED
 * objects, the mapper and the compare engine are then built from that same instance, and the last
 * three are rebuilt together whenever the virtual or physical IED changes. GetMapperData turns the
 * XML models into trees, patches missing LLN0, LPHD, Mod and Beh content into both the trees and
 * the XML, and then marks mapped nodes from the isMapped attributes of the output XML.
 * MapNodesUsing replays another engine's mappings onto this one, and GetIdenticalVirtIEDsList
 * searches an SCD file for IEDs whose model matches the current virtual IED, caching its answer
 * and reporting through the two events.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.IO;
using System.Text;
using System.Xml.Serialization;
using System.Security;
using System.Security.Permissions;
using System.Security.Cryptography;

using CommonsLib;
using CommonsLib.BackgroundOperation;
using FPNLib.Properties;
using System.Xml;

using SCLLib;

namespace FPNLib
{
    using cFPNMapNode = FPNDataTypes.cFPNMapNode;
    using FPNNodeType = FPNDataTypes.FPNNodeType;
    using DeviceType = CommonsLib.Common.DeviceType;

    /// <summary>
    /// Class used as an interface for FPN library
    /// </summary>
    public class cFPNEngine
    {
        /// <summary>
        /// Represents the default extension used by FPN library (without '.')
        /// </summary>
        public const string FPN_EXTENSION = "fpn";

        /// <summary>
        /// Extension for CID files, also given without the leading dot.
        /// </summary>
        public const string CID_EXTENSION = "cid";

        #region member

        /// <summary>
        /// Store Physical IED object
        /// </summary>
        private cFPNPhysIED physIEDObj;

        /// <summary>
        /// Store Virtual IED object
        /// </summary>
        private cFPNVirtIED virtIEDObj;

        /// <summary>
        /// Store Output IED object
        /// </summary>
        private cFPNOutputIED outIEDObj;

        /// <summary>
        /// Store data about FPN project
        /// </summary>
        private cFPNData fpnData;

        /// <summary>
        /// Instance of mapper object
        /// </summary>
        private cFPNMapper fpnMapper;

        /// <summary>
        /// Instance to compare engine
        /// </summary>
        private cFPNCompare fpnCompare;

        /// <summary>
        /// Result of the last GetIdenticalVirtIEDsList search. It is returned again while
        /// fpnData.VirtualIEDName and the requested SCD path equal cachedVirtualIEDName and
        /// cachedScdFilePath. Both keys start empty and a search needs a non-empty virtual IED
        /// name, so nothing is served from this field before a search has stored it.
        /// </summary>
        private List<cFPNEngine.cIEDData> cachedMachingVirtualIEDsList;

        /// <summary>
        /// Cached Virtual IED name
        /// </summary>
        private string cachedVirtualIEDName = string.Empty;

        /// <summary>
        /// Cached SCD file path
        /// </summary>
        private string cachedScdFilePath = string.Empty;

        #endregion

        #region Enums

        /// <summary>
        /// Severity sent with each OnRaportMessageChange message. In this class, warnings come from
        /// nodes missing while replaying a mapping, errors from exceptions during the identical-IED
        /// search, and info from the per-IED progress text.
        /// </summary>
        public enum ReportMessageType
        {
            Info,
            Warning,
            Error,
        }

        #endregion

        #region Delegates

        /// <summary>
        /// Receives a whole percentage. Callers here compute it as done divided by total, times
        /// 100, and the int cast truncates it.
        /// </summary>
        public delegate void RaportProgressDelegate(int percentProgress);

        /// <summary>
        /// Receives a text message and its severity; the severity defaults to Info when the caller
        /// leaves it out.
        /// </summary>
        public delegate void RaportProgressMessageDelegate(string progressMessage, ReportMessageType status = ReportMessageType.Info);

        #endregion

        #region Events

        /// <summary>
        /// Raised once per logical device in MapNodesUsing and once per candidate IED in
        /// GetIdenticalVirtIEDsList. Every raise uses a null-conditional invoke, so having no
        /// subscriber is allowed.
        /// </summary>
        public event RaportProgressDelegate OnRaportProgressChange;
        /// <summary>
        /// Carries warnings for nodes that cannot be found while replaying a mapping, plus progress
        /// and error text from the identical-IED search.
        /// </summary>
        public event RaportProgressMessageDelegate OnRaportMessageChange;
        #endregion
        #region constructor
        /// <summary>
        /// Create a new instance of FPNEngine class
        /// </summary>
        /// <param name="physIEDPath">Physical IED path</param>
        /// <param name="scdPath">SCD path</param>
        /// <param name="schemaPath">Schema path</param>
        public cFPNEngine(string physIEDPath, string scdPath, string schemaPath)
        {
            // Builds only the physical side. virtIEDObj, outIEDObj, fpnMapper and fpnCompare stay
            // null until SetVirtIED is called with a virtual IED name, so mapping, comparing and
            // searching need that call first.
            fpnData = new cFPNData(physIEDPath, scdPath, schemaPath);
            physIEDObj = new cFPNPhysIED(fpnData);
            // The device type is derived from the type attribute of the physical IED element, so
            // it can only be set once fpnData holds the physical document.
            fpnData.PhysicalDeviceType = GetPhysicalDeviceType();
        }

        /// <summary>
        /// Create a new instance of FPNEngine class
        /// </summary>
        /// <param name="projectPath">FPN Project path</param>
        /// <param name="schemaPath">XML Schema path</param>
        public cFPNEngine(string projectPath, string schemaPath)
        {
            // When the project file does not exist, nothing is built and every field stays null.
            // ProjectPath, GetScdFilePath, GetIcdFilePath and the template version getters then
            // return empty strings, but most other members dereference fpnData or the IED objects.
            if (File.Exists(projectPath))
            {
                // The serializer returns the project content as a string, and cFPNData is rebuilt
                // from that string and the schema path.
                string iedContent = cFPNSerializer.OpenProject(projectPath);
                fpnData = new cFPNData(iedContent, schemaPath);
                physIEDObj = new cFPNPhysIED(fpnData);
                virtIEDObj = new cFPNVirtIED(fpnData);
                // Unlike the rebuilds in SetVirtIED and UpdateOutputIedObj, this output object is
                // constructed with the extra true argument.
                outIEDObj = new cFPNOutputIED(fpnData, true);
                // The mapper gets outIEDObj by reference. It is therefore recreated right after
                // outIEDObj here, and again each time outIEDObj is replaced.
                fpnMapper = new cFPNMapper(fpnData, ref outIEDObj);
                fpnCompare = new cFPNCompare(fpnData);
                fpnData.PhysicalDeviceType = GetPhysicalDeviceType();
            }
        }

        #endregion

        #region private methodes

        /// <summary>
        /// Update instance of output IED object
        /// </summary>
        private void UpdateOutputIedObj()
        {
            // Called after a successful physical or virtual IED change. The output object, mapper
            // and compare engine are all built from the current fpnData, so they are recreated
            // together. The mapper comes after the new outIEDObj it receives.
            outIEDObj = new cFPNOutputIED(fpnData);
            fpnMapper = new cFPNMapper(fpnData, ref outIEDObj);
            fpnCompare = new cFPNCompare(fpnData);
        }
        
        /// <summary>
        /// Configure mapping information
        /// </summary>
        /// <param name="physTreeObj">Physical IED mapping informations</param>
        /// <param name="virtTreeObj">Virtual IED mapping informations</param>
        /// <param name="outputTreeObj">Output IED mapping informations</param>
        /// <param name="OutXml">Output XDocument</param>
        private static void ConfigureMappingInformation(ref cFPNMapNode physTreeObj, ref cFPNMapNode virtTreeObj,
            ref cFPNMapNode outputTreeObj, XDocument OutXml)
        {
            // Visits every element of the output XML that has an isMapped attribute, whatever its
            // value. currentElementPath locates the node in the virtual and output trees, and
            // mappedElementPath locates it in the physical tree. A missing attribute leaves that
            // path empty.
            foreach (var item in OutXml.Descendants().Where(x => x.Attribute("isMapped") != null))
            {
                string itemVirtSrcNode = string.Empty;
                string itemPhysSrcNode = string.Empty;

                itemVirtSrcNode = item.Attribute("currentElementPath") != null ? item.Attribute("currentElementPath").Value : string.Empty;
                itemPhysSrcNode = item.Attribute("mappedElementPath") != null ? item.Attribute("mappedElementPath").Value : string.Empty;

                //--- Get the corresponding virtual node
                cFPNMapNode virtNode = new cFPNMapNode();
                // TrasversTree overwrites virtNode, so the fresh node created above is never the
                // result. A path that does not resolve leaves null, and this side's update is
                // skipped.
                TrasversTree(virtTreeObj, itemVirtSrcNode, ref virtNode);
                if (virtNode != null)
                {
                    virtNode.IsMapped = true;
                    virtNode.MappedNodePath = itemPhysSrcNode;
                }

                //--- Get the corresponding physical node
                cFPNMapNode physNode = new cFPNMapNode();
                // The physical node is found by the mapped path, because that path points into the
                // physical tree.
                TrasversTree(physTreeObj, itemPhysSrcNode, ref physNode);
                if (physNode != null)
                {
                    physNode.IsMapped = true;
                    // One physical node can feed several virtual nodes, so their paths are joined
                    // with commas. A first mapping to X stores X, and a later one to Y makes it
                    // X,Y.
                    if (string.IsNullOrEmpty(physNode.MappedNodePath))
                    {
                        physNode.MappedNodePath = itemVirtSrcNode;
                    }
                    else
                    {
                        physNode.MappedNodePath += "," + itemVirtSrcNode;
                    }
                }

                //--- Get the corresponding output node
                cFPNMapNode outputNode = new cFPNMapNode();
                // The output tree uses the same paths as the virtual tree, so the output node is
                // found by the virtual path and gets the same physical path as the virtual node.
                TrasversTree(outputTreeObj, itemVirtSrcNode, ref outputNode);
                if (outputNode != null)
                {
                    outputNode.IsMapped = true;
                    outputNode.MappedNodePath = itemPhysSrcNode;
                }

            }
        }
        /// <summary>
        /// Traverse the given tree look for the given item (by name)
        /// </summary>
        /// <param name="treeNode">Node of tree</param>
        /// <param name="Path">Path of item</param>
        /// <param name="MapNode">Mapper of item</param>
        private static void TrasversTree(cFPNMapNode treeNode, string Path, ref cFPNMapNode MapNode)
        {
            // Colons are removed before splitting, so path segments are compared with node names
            // without any ':' in them. Each '/' separated segment then goes one level deeper.
            Path = Path.Replace(":", string.Empty);
            foreach (var nodeName in Path.Split('/'))
            {
                // Each step searches only the current node's children. Once a segment is not
                // found, MapNode becomes null, and every following step stays null because
                // GetChildNode returns null for a null tree. For A/B/C, the root's child A is
                // found first, then B under A, then C under B.
                GetChildNode(treeNode, nodeName, ref MapNode);
                treeNode = MapNode;
            }
        }

        /// <summary>
        /// Get child node
        /// </summary>
        /// <param name="SCLtree">Node of tree</param>
        /// <param name="NodeName">Name of node</param>
        /// <param name="childNode">Child node</param>
        private static void GetChildNode(cFPNMapNode SCLtree, string NodeName, ref cFPNMapNode childNode)
        {
            // Linear search by exact, case-sensitive name. The first match wins if names repeat,
            // and a null tree, a null child list or no match sets childNode to null.
            bool found = false;
            if (SCLtree != null && SCLtree.ChildNodes != null)
            {
                foreach (var Node in SCLtree.ChildNodes)
                {
                    if (Node.Name == NodeName)
                    {
                        childNode = Node;
                        found = true;
                        break;
                    }
                }
            }
            if (found == false)
            {
                childNode = null;
            }
        }

        #endregion

        #region methods

        /// <summary>
        /// Change virtual IED
        /// </summary>
        /// <param name="virtIEDName">New virtual IED name</param>
        /// <param name="errorMessage">Error message</param>
        public bool SetVirtIED(string virtIEDName, ref string errorMessage)
        {
            try
            {
                // The new name is stored first, so fpnData keeps it even when validation fails and
                // false is returned. virtIEDObj has also already been rebuilt for that name by
                // then.
                fpnData.VirtualIEDName = virtIEDName;
                virtIEDObj = new cFPNVirtIED(fpnData);
                // New output, mapper and compare objects are built only for a virtual IED within
                // the physical IED's capacity limits. Otherwise the previous ones stay in place.
                if (ValidateVirtualXML(ref errorMessage))
                {

                    outIEDObj = new cFPNOutputIED(fpnData);
                    fpnMapper = new cFPNMapper(fpnData, ref outIEDObj);
                    fpnCompare = new cFPNCompare(fpnData);                }
                else
                {
                    return false;
                }
            }
            catch (Exception ex)
            {
                // Any exception becomes a false result carrying its message. This includes a
                // non-numeric limit attribute that Convert.ToInt32 rejects during validation.
                errorMessage = ex.Message;
                return false;
            }

            return true;
        }

        /// <summary>
        /// Validate virtual IED
        /// </summary>
        /// <returns>Valid or not</returns>
        private bool ValidateVirtualXML(ref string errorMessage)
        {
            // Needs both the physical and the virtual XML loaded. The dataset, report-control and
            // GOOSE checks run in that order, and the first one that fails sets errorMessage and
            // stops the rest.
            if (fpnData != null && fpnData.PhysXMLObj != null && fpnData.VirtXMLObj != null)

            {
                //--- Dataset validation
                if (!ValidateDataSet(ref errorMessage)) return false;

                //--- Report control block validation
                if (!ValidateRCB(ref errorMessage)) return false;

                //--- GOOSE validation
                if (!ValidateGoose(ref errorMessage)) return false;
            }
            else
            {
                errorMessage = "FPN data is not loaded correctly.";
                return false;
            }

            return true;
        }

        private bool ValidateDataSet(ref string errorMessage)
        {
            // Both limits default to 0. When the physical IED has no ConfDataSet element, or it
            // lacks max, any DataSet fails. When it lacks maxAttributes, any DataSet holding at
            // least one FCDA fails.
            int dsMaxCount = 0;
            int dsMaxAttribCount = 0;

            // Only the first ConfDataSet anywhere in the physical document sets the limits, and it
            // is looked up in the namespace of the physical root.
            XElement confDataSetNode = fpnData.PhysXMLObj.Descendants(fpnData.PhysXMLObj.Root.Name.Namespace + "ConfDataSet").FirstOrDefault();
            if (confDataSetNode != null)
            {
                var confDataSetNodeMaxAttrib = confDataSetNode.Attribute("max");
                if (confDataSetNodeMaxAttrib != null)
                {
                    dsMaxCount = Convert.ToInt32(confDataSetNodeMaxAttrib.Value);
                }

                var confDataSetNodeMaxAttribsAttrib = confDataSetNode.Attribute("maxAttributes");
                if (confDataSetNodeMaxAttribsAttrib != null)
                {
                    dsMaxAttribCount = Convert.ToInt32(confDataSetNodeMaxAttribsAttrib.Value);
                }
            }

            var dataSetNodes = fpnData.VirtXMLObj.Descendants(fpnData.VirtXMLObj.Root.Name.Namespace + "DataSet");
            if (dataSetNodes != null)
            {
                // Every DataSet anywhere in the virtual document is counted. With max 4, a virtual
                // IED holding 5 DataSets is rejected.
                if (dataSetNodes.Count() > dsMaxCount)
                {
                    errorMessage = "Dataset exceeded the maximum allowed count.";
                    return false;
                }

                // maxAttributes is checked per DataSet, against that DataSet's direct FCDA
                // children. With a limit of 10, one DataSet holding 11 FCDAs fails even when all
                // the others are small.
                if (dataSetNodes.Any(x => x.Elements(x.Name.Namespace + "FCDA").Count() > dsMaxAttribCount))
                {
                    errorMessage = "Dataset attribute exceeded the maximum allowed count.";
                    return false;
                }
            }

            return true;
        }

        private bool ValidateRCB(ref string errorMessage)
        {
            // The limit stays 0 when the physical IED has no ConfReportControl or no max
            // attribute, and then any virtual ReportControl fails.
            int maxcount = 0;

            XElement confReportControlNode = fpnData.PhysXMLObj.Descendants(fpnData.PhysXMLObj.Root.Name.Namespace + "ConfReportControl").FirstOrDefault();
            if (confReportControlNode != null)
            {
                var confReportControlNodeMaxAttrib = confReportControlNode.Attribute("max");
                if (confReportControlNodeMaxAttrib != null)
                {
                    maxcount = Convert.ToInt32(confReportControlNodeMaxAttrib.Value);
                }
            }

            var reportControlNodes = fpnData.VirtXMLObj.Descendants(fpnData.VirtXMLObj.Root.Name.Namespace + "ReportControl");
            // All ReportControl elements in the virtual document are counted together, whatever
            // their attributes.
            if (reportControlNodes != null && reportControlNodes.Count() > maxcount)
            {
                errorMessage = "Report control blocks exceeded the maximum allowed count.";
                return false;
            }

            return true;
        }

        private bool ValidateGoose(ref string errorMessage)
        {
            // As with datasets and report controls, a missing GOOSE element or max attribute
            // leaves the limit at 0.
            int gooseMaxcount = 0;

            XElement gooseNode = fpnData.PhysXMLObj.Descendants(fpnData.PhysXMLObj.Root.Name.Namespace + "GOOSE").FirstOrDefault();
            if (gooseNode != null)
            {
                var gooseNodeMaxAttrib = gooseNode.Attribute("max");
                if (gooseNodeMaxAttrib != null)
                {
                    gooseMaxcount = Convert.ToInt32(gooseNodeMaxAttrib.Value);
                }
            }

            // Every GoCB element in the virtual document is counted against the max of the
            // physical GOOSE element.
            var goCBNodes = fpnData.VirtXMLObj.Descendants(fpnData.VirtXMLObj.Root.Name.Namespace + "GoCB");
            if (goCBNodes != null && goCBNodes.Count() > gooseMaxcount)
            {
                errorMessage = "GoCB exceeded the maximum allowed count.";
                return false;
            }

            return true;
        }
        /// <summary>
        /// Save current project in specified file path
        /// </summary>
        /// <param name="filePath">File path</param>
        public void SaveProject(string filePath)
        {
            try
            {
                // The path is stored in fpnData before serializing. ProjectPath and later
                // parameterless saves therefore use the new location even if this write throws.
                fpnData.ProjectFilePath = filePath;
                cFPNSerializer objSer = new cFPNSerializer(fpnData);
                objSer.SaveProject();
            }
            catch (SecurityException ex)
            {
                // The rethrown exception gets the original's inner exception, not the caught
                // exception itself, under a fixed message. Other exception types pass through
                // unchanged.
                throw new SecurityException("Not enough permissions to write the ICD template.", ex.InnerException);
            }
        }

        /// <summary>
        /// Updates the version of the generated IID/CID.
        /// </summary>
        /// <param name="version">String with the new version</param>
        public void UpdateMappedSCLVersion(string version)
        {
            try
            {
                // Works on fpnData.OutXMLObj, the in-memory output model that
                // AreRequiredNodesMapped and GetFPNTemplateVersionFromOutputXml also read. A
                // SecurityException is rewrapped the same way as in SaveProject.
                cFPNUtils.MergeMappedSCLVersion(fpnData.OutXMLObj, version);
            }
            catch (SecurityException ex)
            {
                throw new SecurityException("Updating mapped SCL version failed.", ex.InnerException);
            }
        }

        /// <summary>
        /// Sets the GOOSE Subscribe document and stores it in fpn data
        /// </summary>
        /// <param name="doc"></param>
        public void SetGooseSubscribeXml(XDocument doc)
        {
            // The document is stored as given, with no check. The same instance is handed back by
            // GetGooseSubscribeXml, so changes made to it are seen there.
            fpnData.GooseSubscribeObj = doc;
        }

        /// <summary>
        /// Gets the GOOSE Subscribe document from fpn data
        /// </summary>
        /// <returns></returns>
        public XDocument GetGooseSubscribeXml()
        {
            return fpnData.GooseSubscribeObj;
        }

        #endregion
        /// <summary>
        /// Get Project path
        /// </summary>
        public string ProjectPath { 
            get 
            {
                // Covers the case where the project constructor found no file and fpnData was
                // never built.
                if (fpnData != null)
                    return fpnData.ProjectFilePath;
                else
                    return string.Empty;
            } 
        }
        /// <summary>
        /// Save current project
        /// </summary>
        public void SaveProject()
        {
            try
            {
                // Saves to whatever ProjectFilePath fpnData currently holds, for example one set
                // by SaveProject(filePath).
                cFPNSerializer objSer = new cFPNSerializer(fpnData);
                objSer.SaveProject();
            }
            catch (SecurityException ex)
            {
                throw new SecurityException("Not enough permissions to write the ICD template.", ex.InnerException);
            }
        }
        /// <summary>
        /// Export a CID file based on template
        /// </summary>
        /// <param name="filepath">Output file path</param>
        /// <param name="version">Customer version</param>
        public void ExportToIID(string filepath, string version, GooseConfig gooseConfig, bool isICD, DeviceType deviceType)
        {
            // A new serializer is made for each export over the shared fpnData, and all arguments
            // are passed on unchanged.
            cFPNSerializer sr = new cFPNSerializer(fpnData);
            sr.ExportToIID(filepath, version, gooseConfig, isICD, deviceType);
        }

        /// <summary>
        /// Export a CID file based on template
        /// </summary>
        /// <param name="filepath">Output file path</param>
        /// <param name="version">Customer version</param>
        public void ExportToCID(string filepath, string version, GooseConfig gooseConfig, DeviceType deviceType)
        {
            // Same path as ExportToIID, but without the isICD switch.
            cFPNSerializer sr = new cFPNSerializer(fpnData);
            sr.ExportToCID(filepath, version, gooseConfig, deviceType);
        }
        /// <summary>
        /// Checks that the minimum required nodes
        /// </summary>
        /// <returns>True: all required nodes mapped</returns>
        public bool AreRequiredNodesMapped()
        {
            // Looks only at LDevice elements of the output XML in the physical IED namespace. With
            // none there, false is returned.
            var outNodes = fpnData.OutXMLObj.Descendants(fpnData.PhysIEDNameSpace + "LDevice").Select(x => x);
            if (outNodes.Count() == 0)
            {
                return false;
            }
            foreach (var node in outNodes)
            {
                // An LDevice qualifies only if one of its LN0 elements is mapped itself or has
                // mapped children. Each flag counts only when its value equals "true", ignoring
                // case.
                if (node.Descendants(fpnData.PhysIEDNameSpace + "LN0").Any(x => (x.Attribute("isMapped") != null &&
                x.Attribute("isMapped").Value.Equals("true", StringComparison.InvariantCultureIgnoreCase)) ||
                (x.Attribute("isChildrenMapped") != null &&
                x.Attribute("isChildrenMapped").Value.Equals("true", StringComparison.InvariantCultureIgnoreCase))))
                {
                    // The same LDevice must also have an LPHD LN that is mapped or has mapped
                    // children. The first LDevice meeting both conditions returns true, so other
                    // LDevices can stay unmapped.
                    if (node.Descendants(fpnData.PhysIEDNameSpace + "LN").Where(x => x.Attribute("lnClass").Value.Equals("LPHD")).Any(x => (x.Attribute("isMapped") != null &&
                     x.Attribute("isMapped").Value.Equals("true", StringComparison.InvariantCultureIgnoreCase)) ||
                     (x.Attribute("isChildrenMapped") != null &&
                     x.Attribute("isChildrenMapped").Value.Equals("true", StringComparison.InvariantCultureIgnoreCase))))
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Fix missing elements
        /// </summary>
        ///<param name="physDoc">Physical IED</param>
        /// <param name="node">Current node</param>
        public static void FixMissingElements(XDocument physDoc, cFPNMapNode node, cFPNMapNode physIEDObj, DeviceType deviceType, List<string> missingElemList = null)
        {
            // Static flag shared by all engines. When it is set, every logical device in node
            // first gets LLN0 and LPHD tree nodes if it lacks them.
            if (AddMissingLLN0LPHDFlag)
            {
                AddMissingLLN0LPHD(node, physIEDObj, physDoc, missingElemList);
            }
            // fix missing: Data Objects and Mod DOs
            for (int i = 0; i < node.ChildNodes.Count; i++)
            {
                // node is an IED tree: its children are logical devices and their children are
                // logical nodes. New nodes are added to these lists in place, so the caller's tree
                // itself changes.
                var ld = node.ChildNodes[i];
                for (int j = 0; j < ld.ChildNodes.Count; j++)
                {
                    var ln = ld.ChildNodes[j];
                    // Only Tortenor devices get a missing Mod added to LLN0. It is copied from the
                    // physical Relay LD.
                    if (ln.Name == "LLN0" && deviceType == DeviceType.Tortenor)
                    {
                        var modToCopy = GetModToCopy(physIEDObj);
                        if (modToCopy != null && ln.ChildNodes.Find(x => x.Name == "Mod") == null)
                        {
                            // The Mod node is a copy of the physical Relay device's LLN0 Mod,
                            // placed under this LLN0's path. Its children are filled from the Mod
                            // DO of the Relay LLN0 type in physDoc's templates.
                            var modNode = CreateNodeCopy(modToCopy, ln.ElementPath);
                            FillChildNodes(physDoc, GetModDataTemplate(physDoc), modNode);
                            ln.ChildNodes.Add(modNode);
                            if (missingElemList != null)
                            {
                                // Recorded paths drop ':' and use backslashes, so a node at A/B/C
                                // is listed as A\B\C.
                                missingElemList.Add(modNode.ElementPath.Replace(":", "").Replace("/", "\\"));
                            }
                        }
                    }
                    // Every logical node except LPHD gets a Beh if it has none, LLN0 included.
                    if (ln.GetAttributeValue("lnClass") != "LPHD")
                    {
                        var behNode = ln.ChildNodes.Find(x => x.Name == "Beh");
                        if (behNode == null)
                        {
                            cFPNMapNode behToCopy = null;
                            // Beh is taken first from this device's own LLN0. If that has none, it
                            // comes from the physical device of the same name, then from the first
                            // physical device. Without any source, the node is left unchanged.
                            behToCopy = GetBehToCopy(ld, physIEDObj);
                            if (behToCopy != null)
                            {
                                var newBehNode = CreateNodeCopy(behToCopy, ln.ElementPath);
                                FillChildNodes(physDoc, GetBehDataTemplate(physDoc), newBehNode);
                                ln.ChildNodes.Add(newBehNode);
                                if (missingElemList != null)
                                {
                                    missingElemList.Add(newBehNode.ElementPath.Replace(":", "").Replace("/", "\\"));
                                }
                            }
                        }
                    }
                }
            }
        }

        private void FixMissingElements(XDocument doc, DeviceType deviceType)
        {
            // Patches the DataTypeTemplates of doc, which is the virtual or output XML, using the
            // physical templates as the source. If either DataTypeTemplates section is missing,
            // nothing changes.
            XNamespace ns = doc.Root.Name.Namespace;
            XNamespace physIEDNs = fpnData.PhysXMLObj.Root.Name.Namespace; 
            var dttNode = doc.Descendants(ns + "DataTypeTemplates").FirstOrDefault();
            var physDTTNode = fpnData.PhysXMLObj.Descendants(physIEDNs + "DataTypeTemplates").FirstOrDefault();
            if (dttNode == null || physDTTNode == null)
            {
                return;
            }

            // fix missing: Data Objects and Mod DOs
            if (AddMissingLLN0LPHDFlag)
            {
                // The first LLN0 and LPHD anywhere in the physical XML give the type ids that doc
                // must define. These are the same elements AddMissingLLN0LPHD copies into doc.
                var physLLN0 = fpnData.PhysXMLObj.Descendants().Where(x => (x.Attribute("lnClass") != null) && (x.Attribute("lnClass").Value == "LLN0")).FirstOrDefault();
                var physLPHD = fpnData.PhysXMLObj.Descendants().Where(x => (x.Attribute("lnClass") != null) && (x.Attribute("lnClass").Value == "LPHD")).FirstOrDefault();
                var LLN0Type = dttNode.Descendants(ns + "LNodeType").Where(x => (x.Attribute("id") != null) && (x.Attribute("id").Value == physLLN0.Attribute("lnType").Value)).FirstOrDefault();
                var LPHDType = dttNode.Descendants(ns + "LNodeType").Where(x => (x.Attribute("id") != null) && (x.Attribute("id").Value == physLPHD.Attribute("lnType").Value)).FirstOrDefault();
                // A missing LLN0 or LPHD type is copied to the top of doc's templates, together
                // with the types its DOs refer to.
                if (LLN0Type == null)
                {
                    CopyLNType(physLLN0.Attribute("lnType").Value, physDTTNode, dttNode);
                }

                if (LPHDType == null)
                {
                    CopyLNType(physLPHD.Attribute("lnType").Value, physDTTNode, dttNode);
                }
            }

            if (deviceType == DeviceType.Tortenor)
            {
                // For the device type that gets Mod added, each LLN0 LNodeType of doc without a
                // Mod DO receives the Mod DO of the physical Relay device's LLN0 type.
                var LLN0Types = dttNode.Descendants(ns + "LNodeType").Where(x => (x.Attribute("lnClass") != null) && (x.Attribute("lnClass").Value == "LLN0"));
                if (LLN0Types != null)
                {
                    var modToCopy = GetModDataTemplate(fpnData.PhysXMLObj);
                    if (modToCopy != null)
                    {
                        foreach (var LLN0 in LLN0Types)
                        {
                            if (!LLN0.Elements().Where(x => (x.Name.LocalName == "DO") && (x.Attribute("name").Value == "Mod")).Any())
                            {
                                // modToCopy already has a parent in the physical document, and
                                // LINQ to XML clones such content on Add, so each LNodeType gets
                                // its own copy.
                                LLN0.Add(modToCopy);
                            }
                        }
                        // The types referenced by the Mod DO are copied once, after the loop, even
                        // when no LNodeType needed the DO.
                        CopyTypes(modToCopy, physDTTNode, dttNode);
                    }
                }
            }

            // The template is the first Beh DO found in doc's own LNodeTypes. If there is none, no
            // Beh is added anywhere.
            var LNodeTypes = dttNode.Descendants(ns + "LNodeType");
            XElement behToCopy = null;
            foreach (var LN in LNodeTypes)
            {
                behToCopy = LN.Descendants(ns + "DO").Where(x => x.Attribute("name").Value == "Beh").FirstOrDefault();
                if (behToCopy != null)
                {
                    break;
                }
            }

            if (behToCopy == null)
            {
                return;
            }

            // LPHD types are skipped. Every other LNodeType without a Beh DO gets a copy of the
            // template.
            foreach (var LN in LNodeTypes)
            {
                if (LN.Attribute("lnClass") != null && ((string)LN.Attribute("lnClass") == "LPHD"))
                {
                    continue;
                }
                var behDO = LN.Descendants(ns + "DO").Where(x => x.Attribute("name").Value == "Beh");
                if (behDO.Count() == 0)
                {
                    LN.Add(behToCopy);
                }
            }
            // behToCopy comes from doc, but its type is looked up in the physical templates, so
            // only types defined there are copied.
            CopyTypes(behToCopy, physDTTNode, dttNode);
        }

        private static void AddMissingLLN0LPHD(cFPNMapNode node, cFPNMapNode physIEDObj, XDocument physDoc, List<string> missingElemList = null)
        {
            // The templates come from the first physical logical device only. Its LLN0 and LPHD
            // are copied under each target device's name.
            var physLLN0 = physIEDObj.ChildNodes[0].ChildNodes.Where(x => x.GetAttributeValue("lnClass") == "LLN0").FirstOrDefault();
            var physLPHD = physIEDObj.ChildNodes[0].ChildNodes.Where(x => x.GetAttributeValue("lnClass") == "LPHD").FirstOrDefault();
            
            for (int i = 0; i < node.ChildNodes.Count; i++)
            {
                // A missing LLN0 is inserted at index 0 and filled with the DOs of the first LLN0
                // instance in physDoc.
                if (!node.ChildNodes[i].ChildNodes.Any(x => x.GetAttributeValue("lnClass") == "LLN0"))
                {
                    node.ChildNodes[i].ChildNodes.Insert(0, CreateNodeCopy(physLLN0, node.ChildNodes[i].Name));
                    FillDOs(physDoc, "LLN0", node.ChildNodes[i].ChildNodes[0]);
                    if (missingElemList != null)
                    {
                        missingElemList.Add(node.ChildNodes[i].ChildNodes[0].ElementPath.Replace(":", "").Replace("/", "\\"));
                    }
                }
                if (!node.ChildNodes[i].ChildNodes.Any(x => x.GetAttributeValue("lnClass") == "LPHD"))
                {
                    // A missing LPHD is inserted at index 1 and filled from the first LPHD
                    // instance in physDoc.
                    node.ChildNodes[i].ChildNodes.Insert(1, CreateNodeCopy(physLPHD, node.ChildNodes[i].Name));
                    FillDOs(physDoc, "LPHD", node.ChildNodes[i].ChildNodes[1]);
                    if (missingElemList != null)
                    {
                        missingElemList.Add(node.ChildNodes[i].ChildNodes[1].ElementPath.Replace(":", "").Replace("/", "\\"));
                    }
                }
            }
        }

        public static void AddMissingLLN0LPHD(XDocument doc, XDocument physDoc)
        {
            XNamespace ns = doc.Root.Name.Namespace;
            XNamespace physIEDNs = physDoc.Root.Name.Namespace;
            // The LDevice list is materialized first because elements are added to those LDevices
            // inside the loop.
            var lDevices = doc.Descendants(ns + "LDevice").ToList();
            
            var physLLN0 = physDoc.Descendants().Where(x => (x.Attribute("lnClass") != null) && (x.Attribute("lnClass").Value == "LLN0")).FirstOrDefault();
            // A copy of the first physical LLN0 with its ReportControl, GSEControl and Inputs
            // removed, so the physical IED's control blocks and inputs are not carried into doc.
            XElement LLN0 = new XElement(physLLN0);
            LLN0.Descendants(physIEDNs + "ReportControl").Remove();
            LLN0.Descendants(physIEDNs + "GSEControl").Remove();
            LLN0.Descendants(physIEDNs + "Inputs").Remove();
            // LPHD is used unchanged, and a new copy is made for each LDevice.
            var physLPHD = physDoc.Descendants().Where(x => (x.Attribute("lnClass") != null) && (x.Attribute("lnClass").Value == "LPHD")).FirstOrDefault();
            var dttNode = doc.Descendants(ns + "DataTypeTemplates").FirstOrDefault();
            var physDTTNode = physDoc.Descendants(physIEDNs + "DataTypeTemplates").FirstOrDefault();
            
            foreach (var ld in lDevices)
            {
                var lln0FoundXEl = ld.Elements().Where(x => (x.Attribute("lnClass") != null) && (x.Attribute("lnClass").Value == "LLN0")).FirstOrDefault();
                var lphdFoundXEl = ld.Elements().Where(x => (x.Attribute("lnClass") != null) && (x.Attribute("lnClass").Value == "LPHD")).FirstOrDefault();

                var firstLN = ld.Elements(ns + "LN").FirstOrDefault();
                // LLN0 goes before the first LN, or at the end when the LDevice has no LN.
                if (lln0FoundXEl == null)
                {
                    if (firstLN == null)
                    {
                        // The same LLN0 element serves every LDevice. LINQ to XML clones content
                        // that already has a parent, so the second and later LDevices each get
                        // their own copy.
                        ld.Add(LLN0);
                    }
                    else
                    {
                        firstLN.AddBeforeSelf(LLN0);
                    }

                    // The physical lnType id must exist in doc's templates, and it is copied from
                    // the physical templates only when it is missing.
                    var LLN0Type = dttNode.Descendants(ns + "LNodeType").Where(x => (x.Attribute("id") != null) && (x.Attribute("id").Value == physLLN0.Attribute("lnType").Value)).FirstOrDefault();
                    if (LLN0Type == null)
                    {
                        CopyLNType(physLLN0.Attribute("lnType").Value, physDTTNode, dttNode);
                    }
                }
                if (lphdFoundXEl == null)
                {
                    if (firstLN == null)
                    {
                        ld.Add(new XElement(physLPHD));
                    }
                    else
                    {
                        // LPHD is added before the same first LN, which places it after any LLN0
                        // just inserted. The order becomes LLN0, LPHD, then the original LNs.
                        firstLN.AddBeforeSelf(new XElement(physLPHD));
                    }

                    var LPHDType = dttNode.Descendants(ns + "LNodeType").Where(x => (x.Attribute("id") != null) && (x.Attribute("id").Value == physLPHD.Attribute("lnType").Value)).FirstOrDefault();
                    if (LPHDType == null)
                    {
                        CopyLNType(physLPHD.Attribute("lnType").Value, physDTTNode, dttNode);
                    }
                }
            }
        }

        private static void CopyLNType(string typeID, XElement sourceDTT, XElement targetDTT)
        {
            XNamespace ns = targetDTT.Name.Namespace;
            XNamespace physIEDNs = sourceDTT.Name.Namespace;

            // Finds the LNodeType with the given id in the source templates. An unknown id copies
            // nothing.
            var LNToCopy = sourceDTT.Descendants(physIEDNs + "LNodeType").Where(x => (x.Attribute("id") != null) && 
                               (x.Attribute("id").Value == typeID)).FirstOrDefault();
            if (LNToCopy != null)
            {
                //--- Put node on top
                targetDTT.AddFirst(new XElement(LNToCopy));

                //--- Read the list of LNode DO's
                var dataEntries = targetDTT.Descendants(ns + "LNodeType").
                    Where(x => (x.Attribute("id") != null) && (x.Attribute("id").Value == typeID)).FirstOrDefault().Elements(ns + "DO").ToList();
                // The DOs are read from the copy just placed at the top of the target, and each
                // DO's type is then copied recursively.
                foreach (var target in dataEntries)
                {
                    CopyTypes(target, sourceDTT, targetDTT);
                }
            }
        }

        private static void CopyTypes(XElement elem, XElement sourceDTT, XElement targetDTT)
        {
            // Elements without a type attribute end the recursion.
            if (elem.Attribute("type") == null)
            {
                return;
            }
            var elemType = elem.Attribute("type").Value;
            // Looks for a direct child of the source templates with that id, whatever its element
            // name.
            var elemTypeTemplate = sourceDTT.Elements().Where(x => (x.Attribute("id") != null) && (x.Attribute("id").Value == elemType)).FirstOrDefault();
            if (elemTypeTemplate != null)
            {
                // copy out to the datatypetemplates
                if (!targetDTT.Elements().Where(x => (x.Attribute("id") != null) && (x.Attribute("id").Value == elemType)).Any())
                {
                    //--- Add after the last element of the same kind
                    var lastElem = targetDTT.Elements().Where(x => x.Name.LocalName == elemTypeTemplate.Name.LocalName).LastOrDefault();
                    // A new type goes after the last target template with the same element name.
                    // If the target has none of that kind, nothing is added, but the recursion
                    // below still runs.
                    if (lastElem != null)
                    {
                        lastElem.AddAfterSelf(new XElement(elemTypeTemplate));
                    }
                }
                // Children of the source template are visited even when the type already existed
                // in the target, so nested types missing there are still copied.
                foreach (var item in elemTypeTemplate.Elements())
                {
                    CopyTypes(item, sourceDTT, targetDTT);
                }
            }


        }
        /// <summary>
        /// Fills a DOI tree node from the DOType named by doType's type attribute, looked up in
        /// doc's DataTypeTemplates. Without that section or a matching DOType, the node keeps no
        /// children.
        /// </summary>
        private static void FillChildNodes(XDocument doc, XElement doType, cFPNMapNode doiNode)
        {
            XNamespace ns = doc.Root.Name.Namespace;
            var dttNode = doc.Descendants(ns + "DataTypeTemplates").FirstOrDefault();
            if (dttNode != null)
            {
                string DOType = doType.Attribute("type").Value;
                var DOTypeTemplate = dttNode.Descendants(ns + "DOType").Where(x => x.Attribute("id").Value == DOType).FirstOrDefault();
                if (DOTypeTemplate != null)
                {
                    // CreateNodeCopy does not set ChildNodes, so the list is created here when it
                    // is missing.
                    if (doiNode.ChildNodes == null)
                    {
                        doiNode.ChildNodes = new List<cFPNMapNode>();
                    }
                    var treeCreator = new cFPNLNTreeCreator();
                    treeCreator.FillDoiChildNodes(doc, DOTypeTemplate, doiNode);
                }
            }
        }

        /// <summary>
        /// Fills an LN tree node from the first LN0 or LN element in doc with the given lnClass. If
        /// doc has no DataTypeTemplates or no such element, the node stays empty.
        /// </summary>
        private static void FillDOs(XDocument doc, string lnClass, cFPNMapNode lnNode)
        {
            XNamespace ns = doc.Root.Name.Namespace;
            var dttNode = doc.Descendants(ns + "DataTypeTemplates").FirstOrDefault();
            if (dttNode != null)
            {
                var lnIntstance = GetFirstLNElem(doc, lnClass);
                if (lnIntstance != null)
                {
                    var treeCreator = new cFPNLNTreeCreator();
                    treeCreator.FillLNChildNodes(doc, lnIntstance, lnNode);
                }
            }
        }
        /// <summary>
        /// Copies a node's attribute list, name, type and VirtualDataTypePresent under a new parent
        /// path. Children are not copied, and MappedNodePath starts empty.
        /// </summary>
        private static cFPNMapNode CreateNodeCopy(cFPNMapNode node, string parentPath)
        {
            cFPNMapNode copyNode = new cFPNMapNode();
            copyNode.Attributes = new List<KeyValuePair<string, string>>(node.Attributes);
            if (node.NodeType == FPNNodeType.LN)
            {
                // For LN nodes, the original path is kept from its first '/' onward and only the
                // part before it is replaced. Copying PLD/LLN0 under VLD gives VLD/LLN0.
                copyNode.ElementPath = parentPath + node.ElementPath.Substring(node.ElementPath.IndexOf("/"));
            }
            else
            {
                // Other nodes get the parent path, a slash and their name. Beh under VLD/LLN0
                // gives VLD/LLN0/Beh.
                copyNode.ElementPath = parentPath + "/" + node.Name;
            }
            copyNode.Name = node.Name;
            copyNode.NodeType = node.NodeType;
            copyNode.MappedNodePath = "";
            copyNode.VirtualDataTypePresent = node.VirtualDataTypePresent;
            return copyNode;
        }

        private static cFPNMapNode GetBehToCopy(cFPNMapNode LDNode, cFPNMapNode physIEDObj)
        {
            cFPNMapNode behToCopy = null;
            try
            {
                var LLN0 = LDNode.ChildNodes.Where(x => x.Name == "LLN0").FirstOrDefault();
                if (LLN0 != null)
                {
                    behToCopy = LLN0.ChildNodes.Where(x => x.Name == "Beh").FirstOrDefault();
                }
                if (behToCopy == null)
                {
                    // Falls back to the physical logical device with the same name, then to the
                    // first physical device. Any exception, such as an empty physical tree, yields
                    // null.
                    var Device = physIEDObj.ChildNodes.Where(x => x.Name == LDNode.Name).FirstOrDefault();
                    if (Device == null)
                    {
                        Device = physIEDObj.ChildNodes[0];
                    }
                    LLN0 = Device.ChildNodes.Find(y => y.Name == "LLN0");
                    if (LLN0 != null)
                    {
                        behToCopy = LLN0.ChildNodes.Where(x => x.Name == "Beh").FirstOrDefault();
                    }
                }
            }
            catch { }

            return behToCopy;
        }

        private static cFPNMapNode GetModToCopy(cFPNMapNode physIEDObj)
        {
            cFPNMapNode behToCopy = null;
            try
            {
                // Mod is only looked for in the physical LD node named Relay, in its LLN0. Any
                // exception yields null.
                var relay = physIEDObj.ChildNodes.Where(x => (x.NodeType == FPNNodeType.LD) && (x.Name == "Relay")).FirstOrDefault();
                if (relay != null)
                {
                    var LLN0 = relay.ChildNodes.Where(x => (x.NodeType == FPNNodeType.LN) && (x.Name == "LLN0")).FirstOrDefault();
                    if (LLN0 != null)
                    {
                        behToCopy = LLN0.ChildNodes.Where(x => x.Name == "Mod").FirstOrDefault();
                    }
                }
            }
            catch { }
            return behToCopy;
        }
        private static XElement GetModDataTemplate(XDocument doc)
        {
            XElement modDOType = null;
            XNamespace ns = doc.Root.Name.Namespace;
            try
            {
                // Same lookup as GetModToCopy, but on XML: the LDevice with inst Relay, its LLN0,
                // that LNodeType, and its Mod DO element. Any exception, for example from a
                // missing attribute, returns null.
                var relay = doc.Root.Descendants(ns + "LDevice").Where(x => x.Attribute("inst").Value == "Relay").FirstOrDefault();
                if (relay != null)
                {
                    var LLN0 = relay.Descendants(ns + "LN0").Where(x => x.Attribute("lnClass").Value == "LLN0").FirstOrDefault();
                    if (LLN0 != null)
                    {
                        var LLN0Type = LLN0.Attribute("lnType").Value;
                        var LLN0Elem = doc.Descendants(ns + "DataTypeTemplates").FirstOrDefault().Elements().Where(x => (x.Name.LocalName == "LNodeType") &&
                                                                                                                       (x.Attribute("id").Value == LLN0Type)).FirstOrDefault();
                        if (LLN0Elem != null)
                        {
                            modDOType = LLN0Elem.Elements().Where(x => (x.Name.LocalName == "DO") &&
                                                                       (x.Attribute("name").Value == "Mod")).FirstOrDefault();
                        }
                    }
                }
            }
            catch { }
            return modDOType;
        }
        private static XElement GetBehDataTemplate(XDocument doc)
        {
            XElement LN0Type = null;
            XNamespace ns = doc.Root.Name.Namespace;
            try
            {
                var dttNode = doc.Descendants(ns + "DataTypeTemplates").FirstOrDefault();
                if (dttNode != null)
                {
                    // Returns the Beh DO of the first LLN0 LNodeType in doc's templates. It is
                    // null when there is none or when any step throws.
                    var LNodeType = dttNode.Descendants(ns + "LNodeType").Where(x => x.Attribute("lnClass").Value == "LLN0").FirstOrDefault();
                    if (LNodeType != null)
                    {
                        LN0Type = LNodeType.Elements().Where(x => (x.Name.LocalName == "DO") &&
                                                                  (x.Attribute("name").Value == "Beh")).FirstOrDefault();
                    }
                }
            }
            catch { }
            return LN0Type;
        }
        private static XElement GetFirstLNElem(XDocument doc, string lnClass)
        {
            XElement lnInst = null;
            XNamespace ns = doc.Root.Name.Namespace;
            try
            {

                // Matches LN0 and LN by local name, so any namespace qualifies, and returns the
                // first one with the given lnClass. An exception gives null.
                lnInst = doc.Descendants().Where(x => (x.Name.LocalName == "LN0") || (x.Name.LocalName == "LN")).ToList().Where(x => x.Attribute("lnClass").Value == lnClass).FirstOrDefault();
            }
            catch { }
            return lnInst;
        }

        #region Node select Methods
        /// <summary>
        /// Rebuilds the three trees and patches both the trees and the XML before marking mappings.
        /// The order matters because ConfigureMappingInformation can only flag nodes that exist,
        /// including the LLN0, LPHD, Mod and Beh added just before it.
        /// </summary>
        public void GetMapperData(ref cFPNMapNode physTreeObj, ref cFPNMapNode virtTreeObj,
                        ref cFPNMapNode outputTreeObj, DeviceType deviceType, List<string> missingMandatoryDO = null)
        {
            // missingMandatoryDO is cleared, then filled only with nodes added to the virtual
            // tree, not with those added to the output tree.
            if (missingMandatoryDO != null)
                missingMandatoryDO.Clear();
            //--- Create tree objects.
            physTreeObj = physIEDObj.CreateLNTree();
            virtTreeObj = virtIEDObj.CreateLNTree();
            outputTreeObj = outIEDObj.CreateSCLTree();

            // The virtual tree is patched using the physical document and the physical tree as
            // sources.
            FixMissingElements(fpnData.PhysXMLObj, virtTreeObj, physTreeObj, deviceType, missingMandatoryDO);
            
            // The virtual XML then gets the same patches in its templates and LDevices, so the
            // tree and the document agree. The LLN0/LPHD step runs here whatever the static flag
            // says.
            FixMissingElements(fpnData.VirtXMLObj, deviceType);
            AddMissingLLN0LPHD(fpnData.VirtXMLObj, fpnData.PhysXMLObj);
            // The same tree, template and LDevice steps follow for the output tree and output XML.
            FixMissingElements(fpnData.PhysXMLObj, outputTreeObj, physTreeObj, deviceType);
            FixMissingElements(fpnData.OutXMLObj, deviceType);
            AddMissingLLN0LPHD(fpnData.OutXMLObj, fpnData.PhysXMLObj);

            //--- Settings the setting mappings...
            ConfigureMappingInformation(ref physTreeObj, ref virtTreeObj, ref outputTreeObj, fpnData.OutXMLObj);
        }

        /// <summary>
        /// Get updated output tree node
        /// </summary>
        /// <param name="outputNode">Output IED</param>
        /// <returns>Updated node</returns>
        public cFPNMapNode GetUpdatedOutputTreeNode(cFPNMapNode outputNode)
        {
            var treeCreator = new cFPNOutputLNTreeCreator();
            return treeCreator.GetUpdatedOutputTreeNode(outputNode, fpnData);
        }
        /// <summary>
        /// Make mapping between two node
        /// </summary>
        /// <param name="nodeV">Virtual node</param>
        /// <param name="nodeP">Physical node</param>
        public void MapNode(cFPNMapNode nodeV, cFPNMapNode nodeP)
        {
            // Both overloads forward to the mapper, which exists only after SetVirtIED or the
            // project constructor.
            fpnMapper.MapNode(nodeV, nodeP);
        }
        /// <summary>
        /// Map node when has list of data attributes to be mapped
        /// </summary>
        /// <param name="nodeV">Virtual node</param>
        /// <param name="nodeP">Physical node</param>
        /// <param name="doiMapList">Data attributes</param>
        public void MapNode(cFPNMapNode nodeV, cFPNMapNode nodeP, List<KeyValuePair<string, string>> doiMapList)
        {
            fpnMapper.MapNode(nodeV, nodeP, doiMapList);
        }

        /// <summary>
        /// Maps the virtual IED nodes from the opened .fpn project using another .fpn project as base for mapping
        /// </summary>
        /// <param name="baseMapping">Reference for the mapping</param>
        public void MapNodesUsing(cFPNEngine baseMapping)
        {
            //---Get the output and IED nodes from the base mapping
            cFPNMapNode outputNode = baseMapping.outIEDObj.CreateSCLTree();
            // The base engine's trees are patched and flagged as in GetMapperData, so its mapping
            // can be read from IsMapped and MappedNodePath. The XML steps below change this
            // engine's own virtual and output documents.
            cFPNMapNode colVirtNode = baseMapping.virtIEDObj.CreateLNTree();
            cFPNMapNode colPhysNode = baseMapping.physIEDObj.CreateLNTree();
            // The device type comes from this engine's physical IED, but it is also applied to the
            // base engine's trees.
            var deviceType = GetPhysicalDeviceType();
            FixMissingElements(baseMapping.fpnData.PhysXMLObj, colVirtNode, colPhysNode, deviceType);
            FixMissingElements(fpnData.VirtXMLObj, deviceType);
            AddMissingLLN0LPHD(fpnData.VirtXMLObj, fpnData.PhysXMLObj);
            FixMissingElements(baseMapping.fpnData.PhysXMLObj, outputNode, colPhysNode, deviceType);
            FixMissingElements(fpnData.OutXMLObj, deviceType);
            AddMissingLLN0LPHD(fpnData.OutXMLObj, fpnData.PhysXMLObj);
            //---Get the output with mapping information
            ConfigureMappingInformation(ref colPhysNode, ref colVirtNode, ref outputNode, baseMapping.fpnData.OutXMLObj);

            //---Output and IED nodes from the currently opened project (.fpn)
            var currProjPhysNode = physIEDObj.CreateLNTree();
            // The target trees come from this engine without patches or mapping flags. Nodes are
            // found in them by path, and for DOIs also by cdc.
            var currProjVirtNode = virtIEDObj.CreateLNTree();

            //---For reporting progress
            int totalNodesToMap = colVirtNode.ChildNodes.Count;
            // Progress counts logical devices of the base virtual tree. With 4 devices it reports
            // 25, 50, 75 and 100.
            int currNodesMapped = 0;

            //---For each LD node
            foreach (var ld in colVirtNode.ChildNodes)
            {
                foreach (var lnNodeV in ld.ChildNodes)
                {
                    //---Is this LN node mapped?
                    if (lnNodeV.IsMapped)
                    {
                        //---Get the mapped LN node
                        var lnNodeP = FindNodeInTree(lnNodeV.MappedNodePath, lnNodeV.Attributes, currProjPhysNode);

                        // An LN mapped in the base whose physical counterpart is missing here is
                        // reported as a warning and skipped, together with all its DOIs.
                        if (lnNodeP == null)
                        {
                            LogMissingLN(lnNodeV.MappedNodePath, Resources.PhysicalIED);
                        }
                        else
                        {
                            //---Get the LN node
                            var lnNode = FindNodeInTree(lnNodeV.ElementPath, lnNodeV.Attributes, currProjVirtNode);

                            if (lnNode == null)
                            {
                                LogMissingLN(lnNodeV.ElementPath, Resources.VirtualIED);
                            }
                            else
                            {
                                // The LN is mapped only once, just before its first DOI whose both
                                // ends are found, and it is passed a null DOI list. If none of its
                                // DOIs can be mapped, the LN stays unmapped here.
                                bool lnMapped = true;
                                foreach (var doiNodeV in lnNodeV.ChildNodes)
                                {
                                    //Is this DOI node mapped?
                                    if (doiNodeV.IsMapped)
                                    {
                                        //---Get the mapped doi node
                                        var doiNodeP = FindNodeInTree(doiNodeV.MappedNodePath, doiNodeV.Attributes, currProjPhysNode);

                                        if (doiNodeP == null)
                                        {
                                            LogMissingDOI(doiNodeV.MappedNodePath,
                                                doiNodeV.Attributes.Exists(x => x.Key.Equals("cdc")) ? doiNodeV.Attributes.Single(x => x.Key.Equals("cdc")).Value : string.Empty,
                                                Resources.PhysicalIED);
                                        }
                                        else
                                        {
                                            var doiNode = FindNodeInTree(doiNodeV.ElementPath, doiNodeV.Attributes, currProjVirtNode);

                                            if (doiNode == null)
                                            {
                                                LogMissingDOI(doiNodeV.ElementPath,
                                                    doiNodeV.Attributes.Exists(x => x.Key.Equals("cdc")) ? doiNodeV.Attributes.Single(x => x.Key.Equals("cdc")).Value : string.Empty,
                                                    Resources.VirtualIED);
                                            }
                                            else
                                            {
                                                //---Map the LN node.
                                                if (lnMapped)
                                                {
                                                    //---Map the LN node.
                                                    this.MapNode(lnNode, lnNodeP, null);
                                                    lnMapped = false;
                                                }

                                                //---Map the doi
                                                this.MapNode(doiNode, doiNodeP);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // For an LN not mapped in the base, only its mapped DOIs are replayed, and
                        // the LN itself is not mapped.
                        foreach (var doiNodeV in lnNodeV.ChildNodes)
                        {
                            //Is this DOI node mapped?
                            if (doiNodeV.IsMapped)
                            {
                                //---Get the mapped doi node
                                var doiNodeP = FindNodeInTree(doiNodeV.MappedNodePath, doiNodeV.Attributes, currProjPhysNode);

                                if (doiNodeP == null)
                                {
                                    LogMissingDOI(doiNodeV.MappedNodePath,
                                        doiNodeV.Attributes.Exists(x => x.Key.Equals("cdc")) ? doiNodeV.Attributes.Single(x => x.Key.Equals("cdc")).Value : string.Empty,
                                        Resources.PhysicalIED);
                                }
                                else
                                {
                                    var doiNode = FindNodeInTree(doiNodeV.ElementPath, doiNodeV.Attributes, currProjVirtNode);

                                    if (doiNode == null)
                                    {
                                        LogMissingDOI(doiNodeV.ElementPath,
                                            doiNodeV.Attributes.Exists(x => x.Key.Equals("cdc")) ? doiNodeV.Attributes.Single(x => x.Key.Equals("cdc")).Value : string.Empty,
                                            Resources.VirtualIED);
                                    }
                                    else
                                    {
                                        //---Map the doi
                                        this.MapNode(doiNode, doiNodeP);
                                    }
                                }
                            }
                        }
                    }
                }

                //---Report progress
                currNodesMapped++;
                // Percent after each logical device, truncated by the cast. 1 of 3 gives 33.
                OnRaportProgressChange?.Invoke((int)((double)currNodesMapped / (double)totalNodesToMap * 100.0));
            }
        }

        /// <summary>
        /// Splits the path into prefix, class and instance for the resource message template, then
        /// sends the result as a warning.
        /// </summary>
        private void LogMissingLN(string nodePath, string iedType)
        {
            cFPNPath pathObj = cFPNPath.GetPathObject(nodePath);
            string prefix = pathObj.LogicalNodePrefix;
            string lnClass = pathObj.LogicalNodeClassName;
            string lnInst = pathObj.LogicalNodeInstance;

            string message = string.Format(Resources.LNNotFound, prefix, lnClass, lnInst, iedType) + ".";

            OnRaportMessageChange?.Invoke(message, ReportMessageType.Warning);
        }

        /// <summary>
        /// Same as LogMissingLN, with the DO name and CDC added to the message.
        /// </summary>
        private void LogMissingDOI(string doiPath, string doiCDC, string iedType)
        {
            cFPNPath pathObj = cFPNPath.GetPathObject(doiPath);
            string lnPrefix = pathObj.LogicalNodePrefix;
            string lnClass = pathObj.LogicalNodeClassName;
            string lnInst = pathObj.LogicalNodeInstance;
            string doiName = pathObj.DataObjectName;

            string message = string.Format(Resources.DOINotFound, doiName, doiCDC, lnPrefix, lnClass, lnInst, iedType) + ".";
            OnRaportMessageChange?.Invoke(message, ReportMessageType.Warning);
        }

        /// <summary>
        /// Searches the given node path in given node attributes within the tree rooted at the given node
        /// </summary>
        /// <param name="nodePath">The path to the node we are searching for</param>
        /// <param name="nodesAttributes">The attributes of the node we are searching for</param>
        /// <param name="rootNode">Root node used to specify the tree which will be traversed</param>
        /// <returns></returns>
        private cFPNMapNode FindNodeInTree(string nodePath, List<KeyValuePair<string, string>> nodesAttributes, cFPNMapNode rootNode)
        {
            // The search must start at an IED node whose children are logical devices, and an
            // empty path is rejected with an exception.
            if (rootNode.NodeType != FPNNodeType.IED)
            {
                throw new ArgumentException(Resources.IEDRootNodeIsRequired);
            }

            if (string.IsNullOrEmpty(nodePath))
            {
                throw new ArgumentNullException("nodePath is empty");
            }

            cFPNPath pathObj = cFPNPath.GetPathObject(nodePath);
            for (int i = 0; i < rootNode.ChildNodes.Count; i++)
            {
                var LD = rootNode.ChildNodes[i];
                // Device names are compared ignoring case. A path that names only a device returns
                // that LD node.
                if (LD.Name.Equals(pathObj.LogicalDeviceName, StringComparison.InvariantCultureIgnoreCase))
                {
                    if (string.IsNullOrEmpty(pathObj.LogicalNodeClassName))
                    {
                        return LD;
                    }

                    for (int j = 0; j < LD.ChildNodes.Count; j++)
                    {
                        var LNDevice = LD.ChildNodes[j];
                        cFPNPath pathObjLN = cFPNPath.GetPathObject(LNDevice.ElementPath);
                        string phCurr = pathObjLN.LogicalNodePrefix;
                        string lnTypeCurr = pathObjLN.LogicalNodeClassName;
                        string lnInstCurr = pathObjLN.LogicalNodeInstance;

                        // An LN matches when the class, instance and prefix parsed from its own
                        // ElementPath all equal the path's values, ignoring case.
                        if (lnTypeCurr.Equals(pathObj.LogicalNodeClassName, StringComparison.InvariantCultureIgnoreCase) &&
                            lnInstCurr.Equals(pathObj.LogicalNodeInstance, StringComparison.InvariantCultureIgnoreCase) &&
                            phCurr.Equals(pathObj.LogicalNodePrefix, StringComparison.InvariantCultureIgnoreCase))
                        {
                            if (string.IsNullOrEmpty(pathObj.DataObjectName))
                            {
                                return LNDevice;
                            }

                            for (int k = 0; k < LNDevice.ChildNodes.Count; k++)
                            {
                                var DOIInst = LNDevice.ChildNodes[k];
                                // A DOI also needs the same cdc value as the node being searched
                                // for. Single requires nodesAttributes to hold exactly one cdc
                                // entry and throws otherwise. A name match with a different cdc
                                // keeps looking.
                                if (DOIInst.Name.Equals(pathObj.DataObjectName, StringComparison.InvariantCultureIgnoreCase))
                                {
                                    //--- Check for CDC attribute
                                    if(DOIInst.Attributes.Exists(x => x.Key.Equals("cdc") && x.Value.Equals(nodesAttributes.Single(y => y.Key.Equals("cdc")).Value)))
                                    {
                                        return DOIInst;
                                    }
                                }
                            }

                            //--- Only one LNDevice found with the name of pathObjLN
                            break;
                        }
                    }

                    //--- Only one LD found with the name of pathObjLN
                    break;
                }
            }
            
            // Reached when no device, no LN, or no DOI with a matching name and cdc is found. Only
            // the first matching device and the first matching LN are searched.
            return null;
        }

        /// <summary>
        /// Make unmapping between two node
        /// </summary>
        /// <param name="nodePath">Node path</param>
        /// <param name="nodeType">Node type</param>
        public void UnMap(string nodePath, FPNNodeType nodeType)
        {
            fpnMapper.UnMap(nodePath, nodeType);
        }
        #endregion
        #region setter/getter
        /// <summary>
        /// Change physical IED
        /// </summary>
        /// <param name="icdPath">Physical IED path</param>
        /// <param name="error">Error description</param>
        /// <returns>Is it changed</returns>
        public bool ChangePhysIED(string icdPath, ref string error)
        {
            // The output, mapper and compare objects are rebuilt only when the IED object reports
            // success. On failure, error holds the reason and the previous objects stay.
            bool ret = physIEDObj.ChangeIED(icdPath, ref error);
            if (ret)
            {
                UpdateOutputIedObj();
            }
            return ret;
        }
        /// <summary>
        /// Change virtual IED
        /// </summary>
        /// <param name="iedName">Virtual IED name</param>
        /// <param name="error">Error description</param>
        /// <returns>Is it changed</returns>
        public bool ChangeVirtIED(string iedName, ref string error)
        {
            // Same rebuild rule as ChangePhysIED, applied to the virtual IED.
            bool ret = virtIEDObj.ChangeIED(iedName, ref error);
            if (ret)
            {
                UpdateOutputIedObj();
            }
            return ret;
        }
        /// <summary>
        /// Get virtual IED name in project file
        /// </summary>
        /// <returns>Virtual IED name</returns>
        public string GetVirtIEDName()
        {
            return fpnData.VirtualIEDName;
        }
        /// <summary>
        /// Get full path of scd file of current project
        /// </summary>
        /// <returns>SCD File path</returns>
        public string GetScdFilePath()
        {
            string ret = string.Empty;
            if (fpnData != null)
            {
                // The SCD path is the path held for the virtual XML.
                ret = fpnData.VirtXMLPath;
            }

            return ret;
        }

        /// <summary>
        /// Get the full path of the icd file of the current project
        /// </summary>
        /// <returns>ICD File path</returns>
        public string GetIcdFilePath()
        {
            string ret = string.Empty;
            if (fpnData != null)
            {
                ret = fpnData.PhysXMLPath;
            }

            return ret;
        }

        /// <summary>
        /// Get physical IED type
        /// </summary>
        /// <returns>Physical IED type</returns>
        public string GetPhysIEDType()
        {
            string ret = string.Empty;
            if (fpnData != null)
            {
                // Reads the type attribute of the first IED element in the physical document, so
                // such an element with a type attribute must exist.
                ret = fpnData.PhysXMLObj.Descendants(fpnData.PhysIEDNameSpace + "IED").FirstOrDefault().Attribute("type").Value;
            }

            return ret;
        }

        public string GetFPNTemplateVersionFromOutputXml()
        {
            if (fpnData == null)
            {
                return string.Empty;
            }
            // Finds the first IED element of the output XML in the physical namespace. It returns
            // the text of that element's first child whose type attribute is
            // fPN-Template-VersionNumber. Any missing step gives an empty string.
            var iedNode = fpnData.OutXMLObj.Descendants(fpnData.PhysIEDNameSpace + "IED").FirstOrDefault();
            if (iedNode == null)
            {
                return string.Empty;
            }
            var privateNode = iedNode.Elements().Where(x => ((x.Attribute("type") != null) &&
                                                           (x.Attribute("type").Value == "fPN-Template-VersionNumber"))).FirstOrDefault();
            if (privateNode == null)
            {
                return string.Empty;
            }
            return privateNode.Value;
        }

        public string GetFPNTemplateVersionFromICD()
        {
            if (fpnData == null)
            {
                return string.Empty;
            }
            // Same lookup as GetFPNTemplateVersionFromOutputXml, but on the physical document.
            var iedNode = fpnData.PhysXMLObj.Descendants(fpnData.PhysIEDNameSpace + "IED").FirstOrDefault();
            if (iedNode == null)
            {
                return string.Empty;
            }
            var privateNode = iedNode.Elements().Where(x => ((x.Attribute("type") != null) &&
                                                           (x.Attribute("type").Value == "fPN-Template-VersionNumber"))).FirstOrDefault();
            if (privateNode == null)
            {
                return string.Empty;
            }
            return privateNode.Value;
        }

        /// <summary>
        /// Gets the default file name for export
        /// Format is: {physicalIAD} - {version}
        /// </summary>
        /// <param name="version">Version of the export file</param>
        /// <returns></returns>
        public string GetDefaultExportFileName(string version)
        {
            var icdFilepath = GetIcdFilePath();
            if (string.IsNullOrEmpty(icdFilepath))
            {
                return string.Empty;
            }
            // Invalid file-name characters become underscores, and the dots are removed next. An
            // ICD named Relay1.icd with version 1.2/3 gives Relay1-12_3.
            version = string.Join("_", version.Split(Path.GetInvalidFileNameChars()));
            return System.IO.Path.GetFileNameWithoutExtension(icdFilepath) + "-" + version.Replace(".", "");
        }

        /// <summary>
        /// Get virtual IED list
        /// </summary>
        /// <returns>List of names</returns>
        public List<cIEDData> GetVirtIEDsList()
        {
            if (fpnData.virtualIEDList != null)
            {
                // Each entry is cloned, so callers can change the returned objects without
                // touching fpnData's list. The result is null when no list is loaded.
                return ((from x in fpnData.virtualIEDList select x.Clone() as cIEDData).ToList());
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Get the list of matching virtual IEDs from the .scd file chosen for .fpn file
        /// </summary>
        /// <returns>List of names</returns>
        public List<cIEDData> GetIdenticalVirtIEDsList(BackgroundOperation worker = null)
        {
            // Uses the project's own SCD path, so candidates come from the loaded IED list.
            return GetIdenticalVirtIEDsList(fpnData.VirtXMLPath, worker);
        }

        /// <summary>
        /// Get the list of matching virtual IEDs from the given .scd file
        /// </summary>
        /// <returns>List of names</returns>
        public List<cIEDData> GetIdenticalVirtIEDsList(string scdPath,
            BackgroundOperation worker = null)
        {
            //---Result of function
            List<cIEDData> result = new List<cIEDData>();

            try
            {
                //---Virtual IED name must be specified
                if (string.IsNullOrEmpty(fpnData.VirtualIEDName))
                {
                    // Without a current virtual IED there is nothing to compare against. null is
                    // returned and the cache is left unchanged.
                    return null;
                }

                //---If the cached data is the same with the given one just return it
                if (cachedVirtualIEDName.Equals(fpnData.VirtualIEDName) &&
                   cachedScdFilePath.Equals(scdPath))
                {
                    // On a cache hit, progress jumps straight to 100 and the same list instance is
                    // returned, so all callers share it.
                    OnRaportProgressChange?.Invoke(100);
                    return cachedMachingVirtualIEDsList;
                }

                //---LIST of Virtual IEDs available in the .fpn
                List<cIEDData> virtList = null;
                // For the project's own SCD, the loaded IED list is reused without the current
                // virtual IED. For any other file, the IED summary is read through cSCL.
                if (scdPath.Equals(GetScdFilePath()))
                {
                    //---LIST of Virtual IEDs available in the current .fpn file (excpeting the already mapped)
                    virtList = (from x in GetVirtIEDsList() where !x.Name.Equals(fpnData.VirtualIEDName) select x).ToList();
                }
                else
                {
                    //---LIST of Virtual IEDs available in the .scd
                    SCLLib.cSCL scl = new SCLLib.cSCL(scdPath);
                    virtList = (from x in scl.GenerateIEDSummary(true) select new cIEDData() { Name = x.IEDName, ConfigRev = x.ConfigRev, Type = x.IEDType, IsSEIED = x.MelrovexIED, APName = x.APName, SubnetworkName = x.SubNetworkName }).ToList();
                }

                //---If there are no virtual IEDs then there is nothing to check
                if (virtList == null)
                {
                    return null;
                }

                // An empty candidate list is returned as is, before the cache is updated.
                if (virtList.Count() == 0)
                {
                    return virtList;
                }

                //---Load .scd in XDoc
                var scdDoc = XDocument.Load(scdPath);

                //--- Get the current physical IED
                var physIED = physIEDObj.CreateLNTree();
                // The current virtual tree is the reference model. Each candidate is compared
                // against its logical devices, logical nodes and DOs.
                var currVirtIED = virtIEDObj.CreateLNTree();
                var currOutIED = outIEDObj.CreateSCLTree();
                ConfigureMappingInformation(ref physIED, ref currVirtIED, ref currOutIED, fpnData.OutXMLObj);
                //--- Get the current virtual IED
                var currVirtIedSrc = fpnData.VirtXMLObj.Descendants(fpnData.VirtSCDNameSpace + "IED").Where(x => x.Attribute("name").Value.Equals(fpnData.VirtualIEDName)).Single();

                //---For each available virtual IED from the .scd switch its name with actual virtual IED name
                int count = 0;
                bool result2;
                foreach (var ied in virtList)
                {
                    //--- Check if cancel was requested
                    if (worker != null && worker.Canceled)
                    {
                        // On cancel, the matches found so far are returned without being cached.
                        return result;
                    }

                    //---Switch virtual IED
                    OnRaportMessageChange?.Invoke(string.Format("{0}...", string.Format(Resources.ProcessingVirtualIED, ied.Name)), ReportMessageType.Info);
                    result2 = true;

                    // Single requires exactly one IED with that name in the SCD. None or
                    // duplicates throw and end the whole search in the catch.
                    XElement currIedSrc = scdDoc.Descendants(fpnData.VirtSCDNameSpace + "IED").Where(x => x.Attribute("name").Value.Equals(ied.Name)).Single();

                    foreach (var physLDSrc in currVirtIED.ChildNodes)
                    {
                        //--- Device must exist
                        string canidateLogicalDeviceName = physLDSrc.Name;
                        // Each logical device of the reference must exist in the candidate under
                        // the same inst.
                        var lDevicesFound = currIedSrc.Descendants(fpnData.VirtSCDNameSpace + "LDevice").Where(x => x.Attribute("inst").Value.Equals(canidateLogicalDeviceName));
                        if (!lDevicesFound.Any())
                        {
                            result2 = false;
                        }

                        if (result2 == false)
                        {
                            break;
                        }

                        //--- Number of LNs must be equal
                        XElement lDeviceFound = lDevicesFound.First();
                        // The candidate device's LN0 plus LN elements must number the same as the
                        // reference device's logical nodes.
                        if (Enumerable.Union(lDeviceFound.Elements(fpnData.VirtSCDNameSpace + "LN0"), lDeviceFound.Elements(fpnData.VirtSCDNameSpace + "LN")).Count() != physLDSrc.ChildNodes.Count)
                        {
                            result2 = false;
                        }
                        if (result2 == false)
                        {
                            break;
                        }

                        foreach (var physLNSrc in physLDSrc.ChildNodes)
                        {
                            var pathObj = cFPNPath.GetPathObject(physLNSrc.ElementPath);
                            string canidatePhysPrefix = pathObj.LogicalNodePrefix;
                            string canidatePhysLNClass = pathObj.LogicalNodeClassName;
                            string canidatePhysLNInst = pathObj.LogicalNodeInstance;

                            // Each reference LN must appear with the same class, prefix and
                            // instance, where a missing prefix or inst counts as empty. LLN0 is
                            // looked for among LN0 elements only.
                            var lnsFound = (canidatePhysLNClass.Equals("LLN0") ? lDeviceFound.Elements(fpnData.VirtSCDNameSpace + "LN0") : lDeviceFound.Elements(fpnData.VirtSCDNameSpace + "LN")).Where(x =>
                            { 
                                if (x.Attribute("lnClass").Value.Equals(canidatePhysLNClass)) 
                                { 
                                    string prefix = x.Attribute("prefix") != null ? x.Attribute("prefix").Value : string.Empty;
                                    if (prefix.Equals(canidatePhysPrefix)) 
                                    {
                                        string inst = x.Attribute("inst") != null ? x.Attribute("inst").Value : string.Empty;
                                        return inst.Equals(canidatePhysLNInst);
                                    } 
                                } 
                                return false;
                            });

                            result2 = lnsFound.Any();
                            if (result2 == false)
                            {
                                break;
                            }

                            var lnFoundXEl = lnsFound.First();
                            //--- Check for ModelElements
                            var modelElementsFound = new XElement(lnFoundXEl);
                            // Copies of the candidate LN and the reference LN keep only their
                            // DataSet children, which are then sorted and serialized. Two LNs
                            // match only when their DataSets are equal, regardless of element or
                            // attribute order.
                            modelElementsFound.ReplaceNodes(lnFoundXEl.Elements(fpnData.VirtSCDNameSpace + "DataSet"));
                            SortElement(modelElementsFound);
                            var modelElementsOfFound = modelElementsFound.Elements().Count() == 0 ? string.Empty : string.Join(string.Empty, modelElementsFound.Elements().Select(x => x.ToString()).ToArray());

                            var lnFoundXELSrc = Enumerable.Where(Enumerable.Where(currVirtIedSrc.Descendants(fpnData.VirtSCDNameSpace + "LDevice"), x => x.Attribute("inst").Value.Equals(canidateLogicalDeviceName)).Elements(canidatePhysLNClass.Equals("LLN0") ? fpnData.VirtSCDNameSpace + "LN0" : fpnData.VirtSCDNameSpace + "LN"), x =>
                            {
                                if (x.Attribute("lnClass").Value.Equals(canidatePhysLNClass))
                                {
                                    string prefix = x.Attribute("prefix") != null ? x.Attribute("prefix").Value : string.Empty;
                                    if (prefix.Equals(canidatePhysPrefix))
                                    {
                                        string inst = x.Attribute("inst") != null ? x.Attribute("inst").Value : string.Empty;
                                        return inst.Equals(canidatePhysLNInst);
                                    }
                                }
                                return false;
                            }).Single();
                            //--- Check for ModelElements
                            var modelElementsFoundSrc = new XElement(lnFoundXELSrc);
                            modelElementsFoundSrc.ReplaceNodes(lnFoundXELSrc.Elements(fpnData.VirtSCDNameSpace + "DataSet"));
                            SortElement(modelElementsFoundSrc);
                            var modelElementsOfFoundSrc = modelElementsFoundSrc.Elements().Count() == 0 ? string.Empty : string.Join(string.Empty, modelElementsFoundSrc.Elements().Select(x => x.ToString()).ToArray());
                            
                            if (!modelElementsOfFoundSrc.Equals(modelElementsOfFound))
                            {
                                result2 = false;
                                break;
                            }
                            //--- Check the values of each DOI
                            var typeFoundXEl = Enumerable.Where(scdDoc.Descendants(fpnData.VirtSCDNameSpace + "LNodeType"), x => x.Attribute("id").Value.Equals(lnFoundXEl.Attribute("lnType").Value) && x.Attribute("lnClass").Value.Equals(lnFoundXEl.Attribute("lnClass").Value)).First();

                            // The candidate's LNodeType must have as many DOs as the reference LN
                            // has DO nodes.
                            var dosFoundXEl = typeFoundXEl.Elements(fpnData.VirtSCDNameSpace + "DO");
                            if (dosFoundXEl.Count() != physLNSrc.ChildNodes.Count)
                            {
                                result2 = false;
                                break;
                            }

                            foreach (var physDOSrc in physLNSrc.ChildNodes)
                            {
                                string doiNameCandidate = cFPNPath.GetPathObject(physDOSrc.ElementPath).DataObjectName;
                                string doiCDCCandidate = physDOSrc.Attributes.Exists(x => x.Key.Equals("cdc")) ? physDOSrc.Attributes.Single(x => x.Key.Equals("cdc")).Value : string.Empty;

                                // Each reference DO needs a DO of the same name in the candidate
                                // type whose DOType has the same cdc. The first failure rejects
                                // the IED.
                                result2 = Enumerable.Any(Enumerable.Where(scdDoc.Descendants(fpnData.VirtSCDNameSpace + "DOType"), y =>
                                {
                                    var matches = Enumerable.Where(dosFoundXEl, z => z.Attribute("name").Value.Equals(doiNameCandidate));

                                    return (y.Attribute("cdc").Value.Equals(doiCDCCandidate) &&
                                             matches.Any() && (y.Attribute("id").Value.Equals(matches.First().Attribute("type").Value)));
                                }));

                                if (result2 == false)
                                {
                                    break;
                                }
                            }
                            if (result2 == false)
                            {
                                break;
                            }
                        }

                        if (result2 == false)
                        {
                            break;
                        }

                    }

                    // A candidate is kept only if every device, LN, DataSet and DO check passed.
                    if (result2)
                    {
                        result.Add(ied);
                    }

                    //--- Report progress
                    count++;
                    // Progress is reported per candidate; 2 of 5 gives 40.
                    OnRaportProgressChange?.Invoke((int)((double)count / (double)virtList.Count * 100.0));
                }
            }
            catch (Exception ex)
            {
                // An exception ends the search. Its full text goes out as an error and progress is
                // set to 100. The partial result is still cached and returned.
                OnRaportMessageChange?.Invoke(ex.ToString(), cFPNEngine.ReportMessageType.Error);
                OnRaportProgressChange?.Invoke(100);
            }

            //--- Cache the result
            cachedMachingVirtualIEDsList = result;
            cachedVirtualIEDName = fpnData.VirtualIEDName;
            cachedScdFilePath = scdPath;

            return result;
        }

        /// <summary>
        /// Puts attributes in local-name order, sorts each child recursively, and then orders the
        /// children by name plus their already sorted attributes. The serialized form then no
        /// longer depends on order in the source.
        /// </summary>
        protected static void SortElement(XElement xe)
        {
            xe.ReplaceAttributes(from P in xe.Attributes()
                                 orderby P.Name.LocalName
                                 select P);
            foreach (XElement child in xe.Elements())
            {
                SortElement(child);
            }
            xe.ReplaceNodes(from P in xe.Elements()
                            orderby GetFullOpeningTagContent(P)
                            select P);
        }

        /// <summary>
        /// For &lt;FCDA ldInst="A" fc="ST"/&gt; after sorting, the key is FCDA fc="ST" ldInst="A".
        /// Child elements and text are not part of the key.
        /// </summary>
        protected static string GetFullOpeningTagContent(XElement xe)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append(xe.Name.LocalName);

            foreach (XAttribute attribute in xe.Attributes())
            {
                sb.Append(string.Format(" {0}=\"{1}\"", attribute.Name, attribute.Value));
            }
            return sb.ToString();
        }
        #endregion
        
        #region Compare engine
        /// <summary>
        /// Compare Summary (Whether Compatibility or Incompatibility)
        /// </summary>
        public FPNDataTypes.StructFPNCompatibilitySummary CompatibilitySummary
        {
            get
            {
                // The compare engine exists only after SetVirtIED or the project constructor. This
                // and the following getters pass its results through.
                return fpnCompare.GetCompatibilitySummary();
            }
        }

        public void FillComareViewDetails()
        {
            fpnCompare.ReFillCompareViewDetails();
        }

        /// <summary>
        /// Compare Details, getting list of active downloads virtual IED
        /// </summary>
        public List<FPNDataTypes.cFPNCompareNode> VirtualIedCompareNodes
        {
            get
            {
                return fpnCompare.VirtualIedCompareNodes;
            }
        }

        /// <summary>
        /// Compare Details, getting list of Physical IED nodes by class name
        /// </summary>
        public Dictionary<string, List<FPNDataTypes.cFPNCompareNode>> PhysicalIedCompareNodesByClassType
        {
            get
            {
                return fpnCompare.PhysicalIedCompareNodesByClassType;
            }
        }

        /// <summary>
        /// Compare Details, getting list of Active download virtual IED buffered RCB's
        /// </summary>
        public List<FPNDataTypes.cFPNCompareNode> VirtualIedBufferedRcbs
        {
            get
            {
                return fpnCompare.VirtualIedBufferredRcbs;
            }
        }

        /// <summary>
        /// Compare Details, getting list of Active download virtual IED unbuffered RCB's
        /// </summary>
        public List<FPNDataTypes.cFPNCompareNode> VirtualIedUnbufferedRcbs
        {
            get
            {
                return fpnCompare.VirtualIedUnbufferredRcbs;
            }
        }

        /// <summary>
        /// Compare Details, getting list of Physical IED buffered RCB's
        /// </summary>
        public List<FPNDataTypes.cFPNCompareNode> PhysicalIedBufferedRcbs
        {
            get
            {
                return fpnCompare.PhysicalIedBufferredRcbs;
            }
        }

        /// <summary>
        /// Compare Details, getting list of Physical IED unbuffered RCB's
        /// </summary>
        public List<FPNDataTypes.cFPNCompareNode> PhysicalIedUnbufferedRcbs
        {
            get
            {
                return fpnCompare.PhysicalIedUnbufferredRcbs;
            }
        }

        /// <summary>
        /// Compare Details, getting list of Active download virtual IED GCB's
        /// </summary>
        public List<FPNDataTypes.cFPNCompareNode> VirtualIedGcbs
        {
            get
            {
                return fpnCompare.VirtualIedGcbs;
            }
        }

        /// <summary>
        /// Compare Details, getting list of Physical IED GCB's
        /// </summary>
        public List<FPNDataTypes.cFPNCompareNode> PhysicalIedGcbs
        {
            get
            {
                return fpnCompare.PhysicalIedGcbs;
            }
        }

        /// <summary>
        /// Compare Details, getting list of Active download virtual IED Datasets
        /// </summary>
        public List<FPNDataTypes.cFPNCompareNode> VirtualIedDataSets
        {
            get
            {
                return fpnCompare.VirtualIedDataSets;
            }
        }

        /// <summary>
        /// Compare Details, getting list of Physical IED Datasets
        /// </summary>
        public List<FPNDataTypes.cFPNCompareNode> PhysicalIedDataSets
        {
            get
            {
                return fpnCompare.PhysicalIedDataSets;
            }
        }

        /// <summary>
        /// Compare Details, getting list of Physical IED LDs
        /// </summary>
        public List<string> PhysicalIedLDs
        {
            get
            {
                return fpnCompare.PhysicalIedLDs;
            }
        }

        /// <summary>
        /// Compare Details, getting list of Virtual IED LDs
        /// </summary>
        public List<string> VirtualIedLDs
        {
            get
            {
                return fpnCompare.VirtualIedLDs;
            }
        }

        #endregion

        #region GOOSE Engine

        /// <summary>
        /// Set property to add physical data attributein virtual without mapping.
        /// </summary>
        /// <param name="newValue"></param>
        public void SetFlagAddPhysicalDAs(bool newValue)
        {
            // Does nothing before a mapper exists.
            if (fpnMapper != null)
            {
                fpnMapper.SetFlagAddPhysicalDAs(newValue);
            }            
        }

        /// <summary>
        /// get property to get physical data attributein virtual without mapping is allowed.
        /// </summary>
        /// <returns></returns>
        public bool IsNodeTypePresentInVirtualIED(cFPNMapNode node)
        {
            // Returns false while no mapper exists yet.
            bool isNodeTypePresentInVirtualIED = false;
            if (fpnMapper != null)
            {
                isNodeTypePresentInVirtualIED = fpnMapper.IsNodeTypePresentInVirtualIED(node);
            }

            return isNodeTypePresentInVirtualIED;
        }

        #endregion

        #region

        /// <summary>
        /// Static, so it applies to every engine. When false, FixMissingElements adds neither the
        /// LLN0/LPHD templates nor the LLN0/LPHD tree nodes, but GetMapperData and MapNodesUsing
        /// still call the XML AddMissingLLN0LPHD directly.
        /// </summary>
        public static bool AddMissingLLN0LPHDFlag { get; set; } = true;
        #endregion
        public DeviceType GetPhysicalDeviceType()
        {
            // Unknown is returned for an empty type or one that matches no rule. Examples are a
            // type whose third character is neither 3 nor 4, and a type shorter than 4 characters
            // such as P14.
            DeviceType deviceType = DeviceType.Unknown;
            string iedType = GetPhysIEDType();
            if (!string.IsNullOrEmpty(iedType))
            {
                // "Tortenor P5" is checked before the generic rule. The generic rule needs a type
                // that starts with P and has at least 4 characters, and it reads the third
                // character. For example, "P143" gives Px4 and "P632" gives Px3.
                if (iedType.Equals("Tortenor P5", StringComparison.InvariantCultureIgnoreCase))
                {
                    deviceType = DeviceType.Tortenor;
                }
                else if (iedType.StartsWith("P", StringComparison.InvariantCultureIgnoreCase) && iedType.Length >= 4)
                {
                    switch (iedType[2])
                    {
                        case ('3'):
                            deviceType = DeviceType.Px3;
                            break;
                        case ('4'):
                            deviceType = DeviceType.Px4;
                            break;
                    }
                }
            }
            return deviceType;
        }

        /// <summary>
        /// Identification data of an IED
        /// </summary>
        [Serializable]
        public class cIEDData : ICloneable, IEquatable<cIEDData>
        {
            [XmlAttribute]
            public string Name { get; set; }

            [XmlAttribute]
            public string Type { get; set; }

            [XmlAttribute]
            public string ConfigRev { get; set; }

            [XmlAttribute]
            public bool IsSEIED { get; set; }

            [XmlAttribute]
            public string SubnetworkName { get; set; }

            [XmlAttribute]
            public string APName { get; set; }

            /// <summary>
            /// Field-by-field copy. All members are strings or a bool, so the copy shares nothing
            /// mutable with the original.
            /// </summary>
            public object Clone()
            {
                return new cIEDData()
                {
                    Name = Name,
                    Type = Type,
                    ConfigRev = ConfigRev,
                    IsSEIED = IsSEIED,
                    SubnetworkName = SubnetworkName,
                    APName = APName
                };
            }

            /// <summary>
            /// Two entries are equal when all six properties match, with strings compared by
            /// ordinal value and null equal only to null.
            /// </summary>
            public bool Equals(cIEDData other)
            {
                if (other == null)
                {
                    return false;
                }
                if (other.Name == Name && other.Type == Type && other.ConfigRev == ConfigRev &&
                    other.IsSEIED == IsSEIED && other.SubnetworkName == SubnetworkName && other.APName == APName)
                {
                    return true;
                }
                return false;
            }
        }
    }
}
