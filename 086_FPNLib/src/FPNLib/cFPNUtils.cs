using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using CommonsLib.Common;
using FPNLib.Extensions;

namespace FPNLib
{
    public class cFPNUtils
    {
        /// <summary>
        /// Merge the SCL version into the IED private
        /// </summary>
        /// <param name="src">The source SCL as an xml document</param>
        /// <param name="version">The SCL version</param>
        public static void MergeMappedSCLVersion(XDocument src, string version)
        {
            var ns = src.Root.Name.Namespace;
            var ele_ied = src.Root.Element(ns + "IED");
            if (ele_ied == null)
            {
                return;
            }

            var lst_versions = ele_ied.Elements()
                                      .Where(x => x.Name == ns + "Private" && x.Attribute("type") != null && x.Attribute("type").Value == "fPN-Template-VersionNumber");
            if (lst_versions.Count() == 0)
            {
                var ele_version = new XElement(ns + "Private", version);
                ele_version.SetAttributeValue("type", "fPN-Template-VersionNumber");

                // The new version Private is placed before the IED's first existing Private.
                var ele_ptype = ele_ied.Elements(ns + "Private").FirstOrDefault();
                if (ele_ptype != null)
                {
                    ele_ptype.AddBeforeSelf(ele_version);
                }
            }
            else
            {
                // Every matching version Private is overwritten, so duplicates end up with the
                // same value.
                foreach (var element in lst_versions)
                {
                    element.Value = version;
                }
            }

            var attr_configVersion = ele_ied.Attribute("configVersion");
            if (attr_configVersion != null)
            {
                // The new suffix has the form _yyyyMMdd_HHmmss and uses local time.
                var str_newSuffix = DateTime.Now.ToString("_yyyyMMdd_HHmmss");
                var reg_oldSuffix = new Regex(@"_\d{8}_\d{6}");
                // Only the first match is used. The value is cut at that match, so any text after
                // an earlier suffix is dropped too, and then the new suffix is appended.
                foreach (Match match in reg_oldSuffix.Matches(attr_configVersion.Value))
                {
                    attr_configVersion.Value = attr_configVersion.Value.Substring(0, match.Index);
                    break;
                }

                attr_configVersion.Value += str_newSuffix;
            }
        }

        /// <summary>
        /// Merge fpn transformations into the src xml document
        /// </summary>
        /// <param name="doc">The SCL as an xml document</param>
        /// <param name="physicalIED">The phyIed as an xml document</param>
        public static void ApplyFpnTransformations(XDocument doc, XDocument physicalIED, bool isICD, DeviceType deviceType)
        {
            // Part for CL T103 Only
            if (deviceType == DeviceType.DeviceCLT103)
            {
                // These CL steps only add what the template is missing from the physical IED, and
                // they run before the data-flow restore.
                AddMissingAPs(doc, physicalIED);
                AddGoEnaCBDOIs(doc, physicalIED);
                AutomapModDOs(doc, physicalIED);
            }

            // Part for ICD files Only
            if (isICD)
            {
                // Data Flow
                RestoreDefaultDataFlow(doc, physicalIED, deviceType);

                // Communication
                RestoreDefaultCommunication(doc, physicalIED, deviceType);
            }

            // This runs for every device type; isICD decides whether the VI is rebuilt from the
            // physical IED or merged into the existing one.
            AddVILogicalNode(doc, physicalIED, isICD, deviceType);

            // Useful for any impacted SCD
            if (isICD)
            {
                // Report Control Parameters
                AddReportControlParameters(doc);
            }

            // Adding GoosePresence and GooseHealth Private
            if (deviceType == DeviceType.DeviceCLT103)
            {
                AddGooseSupportPrivate(doc, physicalIED);
            }

            // Remove SET Setting Privates
            RemoveSETPrivates(doc);

            // Remove iedType Private
            RemoveIedTypeAttributeFromDTT(doc);

            if (deviceType == DeviceType.DeviceT103)
            {
                // The T103 data types are completed first so that the DOType ids checked next are
                // present.
                AddMissingDataTypeTemplates (doc);
                ChangeXCBRDoType (doc);
            }
        }

        /// <summary>
        /// GoEnaCBi are added to the template if they are missing
        /// </summary>
        /// <param name="doc">The SCL as an xml document</param>
        /// <param name="physicalIED">The phyIed as an xml document</param>
        private static void AddGoEnaCBDOIs(XDocument doc, XDocument physicalIED)
        {
            var ns = doc.Root.Name.Namespace;
            var physNamespace = physicalIED.Root.Name.Namespace;

            var lst_goEnaCBs_physical = new List<XElement>();
            var isMore = true;
            var instance = 1;
            // GoEnaCB1, GoEnaCB2 and so on are collected until the first missing number. For
            // example, with 1, 2 and 4 present, only 1 and 2 are used.
            while (isMore)
            {
                // GoEnaCBi exists on physical
                var ele_goEnaCB_physical = physicalIED.Root.Descendants(physNamespace + "DOI")
                                                           .Where(x => x.Attribute("name") != null &&
                                                                       x.Attribute("name").Value == string.Format("{0}{1}", "GoEnaCB", instance))
                                                           .FirstOrDefault();
                if (ele_goEnaCB_physical != null)
                {
                    lst_goEnaCBs_physical.Add(ele_goEnaCB_physical);
                    instance++;
                }
                else
                {
                    isMore = false;
                }
            }

            // Only the first LDevice of the template is considered.
            var ele_server = doc.Root.Descendants(ns + "LDevice").FirstOrDefault();
            if (ele_server != null && lst_goEnaCBs_physical.Count > 0)
            {
                var ele_ln0 = ele_server.Elements(ns + "LN0").FirstOrDefault();
                if (ele_ln0 != null)
                {
                    foreach (var physGoEnaCB in lst_goEnaCBs_physical)
                    {
                        // Check if GoEnaCBi exists in template
                        var doi_out = ele_ln0.Elements(ns + "DOI")
                                             .Where(x => x.Attribute("name") != null &&
                                                         x.Attribute("name").Value == physGoEnaCB.Attribute("name").Value)
                                             .FirstOrDefault();

                        if (doi_out == null)
                        {
                            // The physical DOI is copied so that the physical document keeps its
                            // own element.
                            doi_out = new XElement(physGoEnaCB);

                            // Add mapping information
                            AddMappingInformation(doi_out, physGoEnaCB, physGoEnaCB.Parent);

                            // Add it as the last DOI
                            var lastDOI = ele_ln0.Elements(ns + "DOI").LastOrDefault();
                            // The copy is added only when LN0 already holds at least one DOI.
                            if (lastDOI != null)
                            {
                                lastDOI.AddAfterSelf(doi_out);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// DOI.Mod is added to each performance LN if it is missing
        /// </summary>
        /// <param name="doc">The SCL as an xml document</param>
        /// <param name="physicalIED">The phyIed as an xml document</param>
        private static void AutomapModDOs(XDocument doc, XDocument physicalIED)
        {
            var ns = doc.Root.Name.Namespace;
            var physNamespace = physicalIED.Root.Name.Namespace;

            // All performance LN0s available in template
            var lst_ln0_doc = doc.Descendants(ns + "LN0").ToList();

            // LDevice "Relay" from the physical IED
            var ele_pLDevice = physicalIED.Root.Descendants(physNamespace + "LDevice")
                                        .Where(x => x.Attribute("inst").Value == "Relay")
                                        .FirstOrDefault();

            if (lst_ln0_doc.Count() > 0 && ele_pLDevice != null)
            {
                var ele_pLn0 = ele_pLDevice.Descendants(physNamespace + "LN0").FirstOrDefault();
                if (ele_pLn0 != null)
                {
                    // Physical mod DO
                    var doi_pMod = ele_pLn0.Descendants(physNamespace + "DOI")
                                           .Where(x => x.Attribute("name").Value == "Mod")
                                           .FirstOrDefault();

                    if (doi_pMod != null)
                    {
                        // Every LN0 in the template is checked against the Mod DOI of the physical
                        // "Relay" LN0.
                        foreach (var ele_ln0 in lst_ln0_doc)
                        {
                            // Template mod DO
                            var doi_tMod = ele_ln0.Elements(ns + "DOI").Where(x => x.Attribute("name").Value == "Mod").FirstOrDefault();

                            if (doi_tMod == null)
                            {
                                // Generate and place new Mod DOI
                                var newMod = new XElement(doi_pMod);
                                AddMappingInformation(newMod, doi_pMod, ele_pLn0);

                                // A new Mod is placed in front of the LN0's first DOI.
                                var firstDOI = ele_ln0.Elements(ns + "DOI").FirstOrDefault();
                                if (firstDOI != null)
                                {
                                    firstDOI.AddBeforeSelf(newMod);
                                }
                            }
                            else if (!doi_tMod.IsMapped())
                            {
                                // Add Mapping info for FPN
                                AddMappingInformation(doi_tMod, doi_pMod, ele_pLn0);
                            }
                        }
                    }
                }
            }
        }

        private static void AddMissingAPs(XDocument doc, XDocument physicalIED)
        {
            var ns = doc.Root.Name.Namespace;
            var physNamespace = physicalIED.Root.Name.Namespace;

            var lst_connectedAPs_doc = doc.Root.Descendants (ns + "ConnectedAP").ToList ();
            var lst_accessPoints_doc = doc.Root.Descendants (ns + "AccessPoint").ToList ();
            var lst_connectedAPs_phy = physicalIED.Root.Descendants (physNamespace + "ConnectedAP").ToList ();
            var lst_accessPoints_phy = physicalIED.Root.Descendants (physNamespace + "AccessPoint").ToList ();

            // Check if there are more ConnectedAP in the physical IED than in templateIED
            if (lst_connectedAPs_phy.Count > lst_connectedAPs_doc.Count)
            {
                // Only physical ConnectedAPs beyond the template's count are copied, taken by
                // position.
                for (int i = lst_connectedAPs_doc.Count; i < lst_connectedAPs_phy.Count; i++) 
                {
                    var newConnectedAP = new XElement (lst_connectedAPs_phy [i]);
                    var iedName = doc.Root.Descendants (ns + "IED").FirstOrDefault ().Attribute ("name").Value;
                    // The copy takes the template IED name so that it refers to this IED.
                    newConnectedAP.SetAttributeValue ("iedName", iedName);
                    lst_connectedAPs_doc.Add (newConnectedAP);

                    // Index i - 1 is the element appended in the previous step (or the template's
                    // last one), so the copies keep the physical order.
                    lst_connectedAPs_doc [i - 1].AddAfterSelf (newConnectedAP);
                }
            }

            if (lst_accessPoints_phy.Count > lst_accessPoints_doc.Count) 
            {
                for (int i = lst_accessPoints_doc.Count; i < lst_accessPoints_phy.Count; i++) 
                {
                    var newAP = new XElement (lst_accessPoints_phy [i]);

                    var eleServerAT = newAP.Descendants (physNamespace + "ServerAt").FirstOrDefault ();
                    if (eleServerAT != null) 
                    {
                        // All new APs will point to AP0 which is the default AP.
                        eleServerAT.SetAttributeValue ("apName", lst_connectedAPs_doc[0].Attribute ("apName").Value);
                    }

                    lst_accessPoints_doc.Add (newAP);

                    // As with ConnectedAPs, each new AccessPoint follows the previously placed
                    // one.
                    lst_accessPoints_doc [i - 1].AddAfterSelf (newAP);
                }
            }
        }

        // Placing Gooose Support Private in the SCL Server Element
        private static void AddGooseSupportPrivate(XDocument doc, XDocument physicalIED)
        {
            var ns = doc.Root.Name.Namespace;
            var physNamespace = physicalIED.Root.Name.Namespace;

            var gsePrivateGHL = physicalIED.Root.Descendants(physNamespace + "Private")
                                         .Where(x => x.Attribute("type").Value == "JaldeMex-IEDP5x-GOOSE")
                                         .FirstOrDefault();

            if(gsePrivateGHL != null)
            {
                var ele_server = doc.Root.Descendants(ns + "Server").FirstOrDefault();
                if(ele_server != null)
                {
                    // AddFirst puts the GOOSE Private ahead of the Server's other children.
                    ele_server.AddFirst(new XElement(gsePrivateGHL));
                }
            }
        }

        /// <summary>
        /// If it does not exist, a VI logical node is created and inserted into the doc
        /// </summary>
        /// <param name="doc">The SCL as an xml document</param>
        /// <param name="physicalIED">The phyIed as an xml document</param>
        private static void AddVILogicalNode(XDocument doc, XDocument physicalIED, bool getVIFromTemplate, 
                                                                            DeviceType deviceType)
        {
            var ns = doc.Root.Name.Namespace;
            var physNamespace = physicalIED.Root.Name.Namespace;

            XElement ele_localLN = null;
            XElement ele_physLN = null;

            // Attempt to get the VI first from the template
            ele_localLN = doc.Root.Descendants(ns + "LN")
                                  .Where(x => x.Attribute("lnClass").Value == "LPVI")
                                  .FirstOrDefault();

            // If the VI is null fetch the first LN containig the FennoZa-BindableType private type
            if (ele_localLN == null)
            {
                if (deviceType == DeviceType.DeviceCLT103)
                {
                    // For CL, the VI is the LN whose prefix, lnClass and inst join to
                    // "P5NISTGGIO1".
                    ele_localLN = doc.Root.Descendants(ns + "LN")
                                     .Where(x => x.Attribute("prefix") != null && x.Attribute("lnClass") != null && x.Attribute("inst") != null &&
                                            string.Format("{0}{1}{2}", x.Attribute("prefix").Value, x.Attribute("lnClass").Value, x.Attribute("inst").Value) == "P5NISTGGIO1")
                                     .FirstOrDefault();
                }
                else
                {
                    ele_localLN = doc.Root.Descendants(ns + "LN")
                                     .Where(x => x.Descendants(ns + "Private")
                                                  .Any(y => y.Attribute("type").Value == "FennoZa-BindableType"))
                                     .FirstOrDefault();
                }
            }

            if (deviceType == DeviceType.DeviceCLT103)
            {
                ele_physLN = physicalIED.Root.Descendants(physNamespace + "LN")
                                        .Where(x => x.Attribute("prefix") != null && x.Attribute("lnClass") != null && x.Attribute("inst") != null &&
                                               string.Format("{0}{1}{2}",
                                               x.Attribute("prefix").Value,
                                               x.Attribute("lnClass").Value,
                                               x.Attribute("inst").Value) == "P5NISTGGIO1")
                                        .FirstOrDefault();
            }
            else
            {
                ele_physLN = physicalIED.Root.Descendants(physNamespace + "LN")
                                         .Where(x => x.Descendants(physNamespace + "Private")
                                                      .Any(y => y.Attribute("type").Value == "FennoZa-BindableType"))
                                         .FirstOrDefault();
            }

            // If there is no VI from the template or if we were instructed to get the VI from the template
            if (ele_localLN == null || getVIFromTemplate)
            {
                if (ele_physLN != null)
                {
                    var newVI = new XElement(ele_physLN);
                    // For any non-default device type, the VI is renamed to LPVI and its LNodeType
                    // follows. For the default type, the LNodeType is copied under its own class.
                    if (deviceType != default(DeviceType))
                    {
                        SetLPVIAttributes(newVI);
                        SetVILnTypeInDataTypeTemplates(newVI, doc, physicalIED, true);
                    }
                    else
                    {
                        SetVILnTypeInDataTypeTemplates(newVI, doc, physicalIED, false);
                    }

                    // Set default ExtRef attributes
                    AddDefaultExtRefs(newVI, doc, physicalIED, deviceType);

                    // Add the mapping information
                    MapVirtualInputDOs(newVI, ele_physLN);

                    // Add the new VI to the SCL
                    if (ele_localLN != null)
                    {
                        // The replacement takes the old VI's position in its LN list.
                        ele_localLN.ReplaceWith(newVI);
                        return;
                    }
                    else
                    {
                        ele_localLN = newVI;

                        // A new VI goes into the "System" LDevice if there is one, otherwise into
                        // the first LDevice.
                        var ele_ldToPlaceVI = doc.Root.Descendants(ns + "LDevice")
                                            .Where(x => x.Attribute("inst").Value == "System")
                                            .FirstOrDefault();
                        if (ele_ldToPlaceVI == null)
                        {
                            ele_ldToPlaceVI = doc.Root.Descendants(ns + "LDevice").FirstOrDefault();
                        }

                        ele_ldToPlaceVI.Add(ele_localLN);
                        return;
                    }
                }
            }
            else // VI Exists and we were told to merge
            {
                if (deviceType != default(DeviceType))
                {
                    SetLPVIAttributes(ele_localLN);
                    SetVILnTypeInDataTypeTemplates(ele_localLN, doc, physicalIED, true);
                }
                else
                {
                    SetVILnTypeInDataTypeTemplates(ele_localLN, doc, physicalIED, false);
                }

                // We want to place the Inputs element as the last item in the LPVI,
                // this will make sure that new or missing inputs are placed before
                // this element
                PlaceInputsAsLastLPVIElement (ele_localLN);

                if (ele_physLN != null) 
                {
                    // The merge only happens when a physical VI was found; otherwise the template
                    // VI is only renamed.
                    AddMappingInformation(ele_localLN, ele_physLN);
                    MergeVirtualInputs(ele_localLN, ele_physLN, deviceType);
                }
            }
        }

        /// <summary>
        /// Places the Inputs element as the last item in the lpvi LN
        /// </summary>
        /// <param name="viLN">LPVI LN.</param>
        private static void PlaceInputsAsLastLPVIElement(XElement viLN)
        {
            // Move the Inputs element to the end of the LPVI LN
            var inputs = viLN.Elements (viLN.Name.Namespace + "Inputs").FirstOrDefault ();

            // Inputs is moved only when it is not already the last node. The copy is appended
            // after the remaining last node.
            if (inputs != null && inputs != viLN.LastNode) {
                var cloneInputs = new XElement (inputs);
                inputs.Remove ();
                viLN.LastNode.AddAfterSelf (cloneInputs);
            }
        }

        /// <summary>
        /// Merges the virtual input. DOI elements from the physical LPVI to the template LPVI
        /// </summary>
        /// <param name="outViLN">Template LPVI LN</param>
        /// <param name="physViLN">Physical LPVI LN</param>
        private static void MergeVirtualInputs(XElement outViLN, XElement physViLN, DeviceType deviceType)
        {
            // Get the Ind DOIs from both templateLPVI and patternLPVI
            var physInds = physViLN.Elements(physViLN.Name.Namespace + "DOI")
                                   .Where(x => x.Attribute("name").Value.StartsWith("Ind"))
                                   .ToList();
            var physInRefs = physViLN.Elements(physViLN.Name.Namespace + "DOI")
                                     .Where(x => x.Attribute("name").Value.StartsWith("InRef"))
                                     .ToList();

            var lpviInds = outViLN.Elements(outViLN.Name.Namespace + "DOI")
                                  .Where(x => x.Attribute("name").Value.StartsWith("Ind"))
                                  .ToList();
            var lpviInRefs = outViLN.Elements(outViLN.Name.Namespace + "DOI")
                                    .Where(x => x.Attribute("name").Value.StartsWith("InRef"))
                                    .ToList();

            // The format will be LDinst/PrefixLNClassLNinst
            string physOriPath = string.Format("{0}/{1}{2}{3}", 
                                               physViLN.Parent.Attribute("inst").Value,
                                               physViLN.Attribute("prefix") == null ? string.Empty : physViLN.Attribute("prefix").Value,
                                               physViLN.Attribute("lnClass").Value,
                                               physViLN.Attribute("inst").Value);

            XNamespace pnNamespace = "http://www.zallanex-electric.com/FennoZa/XMLSchema";
            // Iterate through all physical DOIs
            foreach (var physInd in physInds)
            {
                // Check if a DOI already exists in the LPVI DOIs
                bool indExists = lpviInds.Any(x => x.Attribute("name").Value == physInd.Attribute("name").Value);
                if (!indExists)
                {
                    // Check if the DO is available in the template through mapping info
                    var originalDOI = lpviInds.Where (x => x.Descendants (pnNamespace + "OriginalPN")
                                              .Any (y => y.Attribute ("oriName").Value == physInd.Attribute ("name").Value &&
                                                         y.Attribute ("oriPath").Value == physOriPath)).FirstOrDefault ();

                    if (originalDOI == null) 
                    {
                        // Get the DOIs from Physical LPVI
                        var newInd = new XElement(physInd);

                        // Attempt to insert the new ind after the last DOI
                        var lastDOI = outViLN.Elements(outViLN.Name.Namespace + "DOI")
                                             .Where(x => x.Attribute("name").Value.StartsWith("Ind") ||
                                                         x.Attribute("name").Value.StartsWith("InRef"))
                                             .LastOrDefault();
                        if (lastDOI != null)
                        {
                            lastDOI.AddAfterSelf(newInd);
                        }
                        else
                        {
                            // Try to add the new DOI before the last Inputs element
                            var inputs = outViLN.Elements(outViLN.Name.Namespace + "Inputs")
                                                .LastOrDefault();
                            if (inputs != null)
                            {
                                inputs.AddBeforeSelf(newInd);
                            }
                            else
                            {
                                outViLN.Add(newInd);
                            }
                        }

                        // Add the new Ind element to the list of Ind elements
                        lpviInds.Add(newInd);

                        // Add FPN Mapping
                        AddMappingInformation(newInd, physInd, physViLN);
                    }
                }
            }

            // InRefs are merged for every device type except CL.
            if (deviceType != DeviceType.DeviceCLT103)
            {
                foreach (var physInRef in physInRefs)
                {
                    bool exists = lpviInRefs.Any(x => x.Attribute("name").Value == physInRef.Attribute("name").Value);

                    if (!exists)
                    {
                        // Check if the DO is available in the template through mapping info
                        var originalDOI = lpviInRefs.Where (x => x.Descendants (pnNamespace + "OriginalPN")
                    .Any (y => y.Attribute ("oriName").Value == physInRef.Attribute ("name").Value &&
                        y.Attribute ("oriPath").Value == physOriPath)).FirstOrDefault ();

                        if (originalDOI == null) 
                        {
                            var newInRef = new XElement (physInRef);

                            // An InRef is placed right after the Ind with the same number. For
                            // example, "InRef5" goes after "Ind5".
                            var matchingInd = FindCorrespondingIndElement (physInRef, lpviInds);

                            if (matchingInd != null) {
                                matchingInd.AddAfterSelf (newInRef);
                            } else {
                                var inputs = outViLN.Elements (outViLN.Name.Namespace + "Inputs").LastOrDefault ();

                                if (inputs != null) {
                                    inputs.AddBeforeSelf (newInRef);
                                } else {
                                    outViLN.Add (newInRef);
                                }
                            }
                            lpviInRefs.Add (newInRef);
                            AddMappingInformation (newInRef, physInRef, physViLN);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Finds the corresponding ind element by converting the inRef name into ind name.
        /// </summary>
        /// <returns>The corresponding ind element for inref.</returns>
        /// <param name="inRef">inRef element.</param>
        /// <param name="inds">List of Ind elements.</param>
        private static XElement FindCorrespondingIndElement (XElement inRef, List<XElement> inds)
        {
            // Every occurrence of "InRef" is removed, so "InRef12" gives "12" and the lookup name
            // is "Ind12".
            var digitFromInRef = inRef.Attribute ("name").Value.Replace ("InRef", string.Empty);
            var indName = "Ind" + digitFromInRef;

            return inds.Where(x => x.Attribute("name").Value == indName).FirstOrDefault();
        }

        /// <summary>
        /// Copy the mapping info for the virtual inputs (DOI) from the physical VI to the output.
        /// </summary>
        /// <param name="outViLN">Template LPVI LN element.</param>
        /// <param name="physViLN">Physical LPVI LN.</param>
        private static void MapVirtualInputDOs(XElement outViLN, XElement physViLN)
        {
            // Add mapping information for the output VI element
            AddMappingInformation(outViLN, physViLN);

            // Get the DOIs from both templateLPVI and patternLPVI
            var lpviDOIs = outViLN.Elements(outViLN.Name.Namespace + "DOI").ToList();
            var physDOIs = physViLN.Elements(physViLN.Name.Namespace + "DOI").ToList();

            // Only template DOIs whose name also exists on the physical VI receive mapping
            // information.
            foreach (var outDOIElem in lpviDOIs)
            {
                var currentDOIElem = physDOIs.Where(x => x.Attribute("name").Value == outDOIElem.Attribute("name").Value).FirstOrDefault();
                if (currentDOIElem != null)
                {
                    AddMappingInformation(outDOIElem, currentDOIElem, physViLN);
                }
            }
        }

        /// <summary>
        /// Add FPN Mapping to the elements
        /// </summary>
        /// <param name="outElem">Template LPVI LN element.</param>
        /// <param name="physElem">Physical LPVI element.</param>
        /// <param name="physViLN">Physical LPVI LN element (default = null).</param>
        private static void AddMappingInformation(XElement outElem, XElement physElem, XElement physViLN = null)
        {
            // Remove old mapping info
            var oldMapping = outElem.Elements(outElem.Name.Namespace + "Private")
                                    .Where(x => x.Attribute("type") != null && x.Attribute("type").Value == "JaldeMex-FennoZa-OriginalPN")
                                    .FirstOrDefault();
            if (oldMapping != null)
            {
                oldMapping.Remove();
            }

            XNamespace fpnNSP = "http://www.zallanex-electric.com/FennoZa/XMLSchema";

            // Get new mapping info
            var newMapping = new XElement(outElem.Name.Namespace + "Private");
            newMapping.Add(new XAttribute("type", "JaldeMex-FennoZa-OriginalPN"));
            var newChild = new XElement(fpnNSP + "OriginalPN");
            newChild.Add(new XAttribute(XNamespace.Xmlns + "FennoZa", fpnNSP));

            // Get the name of the element if its a DO, we use the physElem DO name
            // Get the LDevice/LN path, the physViLN was sent as a parameter if its a DO/DOI
            string oriPath, oriName;
            // Without physViLN, physElem is the LN itself: oriPath is its LD inst and oriName is
            // prefix+lnClass+inst. With physViLN, oriPath is "LDinst/LN" and oriName is the DOI
            // name.
            if (physViLN == null)
            {
                // The format will be LDinst/PrefixLNClassLNinst
                oriPath = physElem.Parent.Attribute("inst").Value;

                // A missing prefix or inst counts as empty, so "GGIO" with inst "1" gives "GGIO1".
                string prefix = physElem.Attribute("prefix") == null ? string.Empty : physElem.Attribute("prefix").Value;
                string inst = physElem.Attribute("inst") == null ? string.Empty : physElem.Attribute("inst").Value;
                oriName = string.Format("{0}{1}{2}", prefix, physElem.Attribute("lnClass").Value, inst);
            }
            else
            {
                string prefix = physViLN.Attribute("prefix") == null ? string.Empty : physViLN.Attribute("prefix").Value;
                string inst = physViLN.Attribute("inst") == null ? string.Empty : physViLN.Attribute("inst").Value;

                // The format will be LDinst/PrefixLNClassLNinst
                oriPath = string.Format("{0}/{1}{2}{3}",
                                        physViLN.Parent.Attribute("inst").Value,
                                        prefix,
                                        physViLN.Attribute("lnClass").Value,
                                        inst);

                oriName = physElem.Attribute("name").Value;
            }

            // Add the new name
            newChild.Add(new XAttribute("oriName", oriName));

            // Add the new path
            newChild.Add(new XAttribute("oriPath", oriPath));

            // Add to mapping info element
            newMapping.Add(newChild);

            // Add the new mapping info to the first position of the element
            outElem.AddFirst(newMapping);
        }

        /// <summary>
        /// Sets the attributes needed for LPVI LN element
        /// </summary>
        /// <param name="node"></param>
        private static void SetLPVIAttributes(System.Xml.Linq.XElement node)
        {
            var lnClass = node.Attribute("lnClass");
            // The LN is rewritten to LPVI1 only when it carries another class. An empty prefix is
            // written as an attribute with an empty value.
            if (lnClass != null && lnClass.Value != "LPVI")
            {
                node.SetAttributeValue("prefix", string.Empty);
                node.SetAttributeValue("lnClass", "LPVI");
                node.SetAttributeValue("inst", "1");
            }
        }

        /// <summary>
        /// Sets the virtual input LNType in <DataTypeTemplates/>
        /// </summary>
        /// <param name="viLN">Viirtual Input LN</param>
        /// <param name="doc">Output document.</param>
        /// <param name="physicalIED">The physical IED.</param>
        /// <param name="changeNameToLPVI">If set to <c>true</c> change name to LPVI.</param>
        private static void SetVILnTypeInDataTypeTemplates(XElement viLN, XDocument doc, XDocument physicalIED, bool changeNameToLPVI)
        {
            var lnType = viLN.Attribute("lnType");
            var ns = doc.Root.Name.Namespace;
            if (lnType != null)
            {
                var datatType = doc.Root.Descendants(ns + "DataTypeTemplates").FirstOrDefault();
                if (datatType != null)
                {
                    // Check for lnNodeType of my viLN in the output document
                    var ln = datatType.Elements(ns + "LNodeType")
                                     .Where(x => x.Attribute("id").Value == lnType.Value)
                                     .FirstOrDefault();
                    // The LNodeType is copied from the physical IED only when the template lacks
                    // one with this id.
                    if (ln == null)
                    {
                        var physNamespace = physicalIED.Root.Name.Namespace;
                        var physLNType = physicalIED.Root.Descendants(physNamespace + "DataTypeTemplates").FirstOrDefault();

                        // Get the physical lnNodeType
                        var newLN = physLNType.Descendants(physNamespace + "LNodeType")
                                              .Where(x => x.Attribute("id").Value == lnType.Value)
                                              .FirstOrDefault();
                        if (newLN != null)
                        {
                            // Add the new virtual LN in the template
                            var newLNClone = new XElement(newLN);
                            if (changeNameToLPVI)
                            {
                                // Change node lnClass name to LPVI
                                newLNClone.SetAttributeValue("lnClass", "LPVI");
                            }

                            // The copied LNodeType is placed first in DataTypeTemplates.
                            datatType.AddFirst(newLNClone);

                            // Each referenced DOType is handled once, even when several DOs share
                            // it.
                            var lstDO = newLNClone.Descendants(ns + "DO")
                                                  .Select(x => x.Attribute("type").Value)
                                                  .Distinct()
                                                  .ToList();

                            // For each DOType that is missing, the DOType is copied together with
                            // any Enum types it uses that are missing.
                            foreach (var type in lstDO)
                            {
                                // Add missing enumDO in the template
                                var enumDOExits = datatType.Descendants(ns + "DOType")
                                                           .Any(x => x.Attribute("id").Value == type);
                                if (!enumDOExits)
                                {
                                    var physDOType = physLNType.Descendants(ns + "DOType")
                                                               .Where(x => x.Attribute("id").Value == type).FirstOrDefault();
                                    var DOTypeClone = new XElement(physDOType);
                                    // Add missing enumType in the template
                                    var enumTypes = physDOType.Elements()
                                                              .Where(x => x.Attribute("bType") != null && x.Attribute("bType").Value == "Enum")
                                                              .Select(x => x.Attribute("type").Value)
                                                              .Distinct()
                                                              .ToList();

                                    foreach (var enumType in enumTypes)
                                    {
                                        var enumTypeExists = datatType.Descendants(ns + "EnumType")
                                                                      .Any(x => x.Attribute("id").Value == enumType);
                                        if (!enumTypeExists)
                                        {
                                            var newEnumType = new XElement(physLNType.Descendants(ns + "EnumType")
                                                                                     .Where(x => x.Attribute("id").Value == enumType)
                                                                                     .FirstOrDefault());

                                            // A new EnumType is placed after the template's last
                                            // EnumType.
                                            datatType.Descendants(ns + "EnumType").LastOrDefault().AddAfterSelf(newEnumType);

                                        }
                                    }

                                    // Add generated DO to the template
                                    datatType.Descendants(ns + "DOType").LastOrDefault()
                                             .AddAfterSelf(DOTypeClone);
                                }
                            }
                        }
                    }
                    else
                    {
                        // Change node lnClass name to LPVI
                        if (changeNameToLPVI)
                        {
                            ln.SetAttributeValue("lnClass", "LPVI");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Add default extrefs like GOOSE source subscription and MMS mapped DA
        /// </summary>
        /// <param name="viLN">Vi LN.</param>
        /// <param name="doc">Output document.</param>
        /// <param name="physicalIED">The physical IED.</param>
        private static void AddDefaultExtRefs(XElement viLN, XDocument doc, XDocument physicalIED, DeviceType deviceType)
        {
            var ns = doc.Root.Name.Namespace;
            var physNamespace = physicalIED.Root.Name.Namespace;

            if (deviceType == DeviceType.DeviceCLT103)
            {
                // Generate virtual inputs for CL from LN0 VI
                var ele_physSrcSvr = physicalIED.Root.Descendants(physNamespace + "LDevice")
                                                    .Where(x => x.Attribute("inst").Value == "Relay").FirstOrDefault();

                var ele_templateSvr = doc.Root.Descendants(ns + "LDevice")
                                              .Where(x => x.Attribute("inst").Value == "Relay").FirstOrDefault();

                if (ele_templateSvr == null) 
                {
                    ele_templateSvr = doc.Root.Descendants (ns + "LDevice").FirstOrDefault ();
                }

                if (ele_physSrcSvr != null && ele_templateSvr != null)
                {
                    // For CL, the Inputs of the physical "Relay" LN0 become the template's LN0
                    // Inputs.
                    var viInputs = ele_physSrcSvr.Descendants(physNamespace + "LN0").FirstOrDefault()
                                                 .Descendants(physNamespace + "Inputs").FirstOrDefault();
                    if (viInputs != null)
                    {
                        var outInputs = ele_templateSvr.Descendants(ns + "LN0").FirstOrDefault ()
                                       .Descendants(physNamespace + "Inputs").FirstOrDefault();

                        // Remove old VI element from template
                        if (outInputs != null) 
                        {
                            // An element that already has a parent is copied when it is added, so
                            // the physical Inputs stay in place.
                            outInputs.ReplaceWith (viInputs);
                        } else {
                            var lastDataObject = ele_templateSvr.Descendants (ns + "LN0").FirstOrDefault ()
                                                   .Elements (ns + "DOI").LastOrDefault ();
                            
                            // Without existing Inputs, the copy goes after the last DOI of LN0; if
                            // LN0 holds no DOI, nothing is added.
                            if (lastDataObject != null) {
                                lastDataObject.AddAfterSelf (new XElement (viInputs));
                            }
                        }
                    }
                }
            }
            else
            {
                // Generate virtual inputs for T103
                var ele_physSrcSvr = physicalIED.Root.Descendants(physNamespace + "Services")
                                                    .FirstOrDefault ();

                if (ele_physSrcSvr != null)
                {
                    var lstPhysExtRefs = ele_physSrcSvr.Elements(physNamespace + "ClientServices")
                                                        .FirstOrDefault ();

                    if (lstPhysExtRefs != null)
                    {
                        var maxGooseAttr = lstPhysExtRefs.Attribute("maxGOOSE");

                        int maxGOOSECount;

                        // Without a numeric maxGOOSE, no ExtRefs are generated.
                        if (maxGooseAttr != null && int.TryParse(maxGooseAttr.Value, out maxGOOSECount))
                        {
                            string intAddr;
                            var templateInputs = viLN.Descendants(viLN.Name.Namespace + "Inputs").FirstOrDefault();
                            var createdTempLNInputs = false;
                            if (templateInputs == null)
                            {
                                templateInputs = new XElement(viLN.Name.Namespace + "Inputs");
                                createdTempLNInputs = true;
                            }

                            // Every non-SMV ExtRef of the physical IED is copied; ExtRefs without
                            // serviceType are left out.
                            var physicalExtRefs = physicalIED.Root.Descendants(physNamespace + "ExtRef").Where(x => x.Attribute("serviceType") != null &&
                                                                                                                     x.Attribute("serviceType").Value != "SMV").ToList();
                            if (physicalExtRefs.Count > 0)
                            {
                                foreach (var ext in physicalExtRefs)
                                {
                                    templateInputs.Add(new XElement(ext));
                                }
                            }

                            // Placeholder ExtRefs Ind1.stVal to IndN.stVal (N = maxGOOSE) are
                            // added for addresses no physical ExtRef uses, matched ignoring case.
                            // For example, with maxGOOSE 4 and an existing Ind2.stVal, Ind1, Ind3
                            // and Ind4 are added.
                            if (physicalExtRefs.Count < maxGOOSECount)
                            {
                                for (int i = 0; i < maxGOOSECount; i++)
                                {
                                    intAddr = string.Format("{0}{1}.{2}", "Ind", (i + 1), "stVal");

                                    bool newIntAddr = !(physicalExtRefs.Any(x => x.Attribute("intAddr") != null &&
                                                                                 x.Attribute("intAddr").Value.Equals(intAddr, StringComparison.InvariantCultureIgnoreCase)));

                                    if (newIntAddr)
                                    {
                                        var ele_extRef = new XElement(viLN.Name.Namespace + "ExtRef");
                                        ele_extRef.SetAttributeValue("intAddr", intAddr);
                                        templateInputs.Add(ele_extRef);
                                    }
                                }
                            }

                            // A newly created Inputs is attached only after it has been filled.
                            if (createdTempLNInputs)
                            {
                                viLN.Add(templateInputs);
                            }
                        }
                    }
                }
            }
        }

        private static void RestoreDefaultDataFlow(XDocument doc, XDocument physicalIED, DeviceType deviceType)
        {
            var ns = doc.Root.Name.Namespace;
            var physNamespace = physicalIED.Root.Name.Namespace;
            // Remove DataSet Elements
            doc.Root.Descendants(ns + "DataSet").Remove();

            // Remove ExtRef Elements
            var lstExtRefs = doc.Root.Descendants(ns + "ExtRef")
                                     .Where(x => x.Attribute("serviceType") != null && x.Attribute("serviceType").Value != "SMV").ToList();
            // SMV ExtRefs and those without serviceType are kept.
            if (lstExtRefs.Count > 0)
            {
                lstExtRefs.Remove();
            }

            // Restore RCBs
            RestoreDefaultRCBs(doc, physicalIED, deviceType);

            // Restore GCBs
            RestoreDefaultGCBs(doc, physicalIED, deviceType);

            // Restore GSEs
            RestoreDefaultGSEs(doc, physicalIED, deviceType);
        }

        /// <summary>
        /// Restore the default ReportControl Blocks from the template
        /// </summary>
        /// <param name="doc">The Ssource Document</param>
        /// <param name="physicalIED">The Physical IED Document</param>
        private static void RestoreDefaultRCBs(XDocument doc, XDocument physicalIED, DeviceType deviceType)
        {
            var ns = doc.Root.Name.Namespace;
            var physNamespace = physicalIED.Root.Name.Namespace;

            // Removing all ReportControl Elements in the document
            doc.Root.Descendants(ns + "ReportControl").Remove();

            // Adding them back to the Relay or System LDevice
            XElement serverElement;
            if(deviceType == DeviceType.DeviceCLT103)
            {
                serverElement = doc.Root.Descendants(ns + "LDevice")
                                        .Where(x => x.Attribute("inst") != null &&
                                                    x.Attribute("inst").Value == "Relay")
                                        .FirstOrDefault();
            }
            else
            {
                serverElement = doc.Root.Descendants(ns + "LDevice")
                                        .Where(x => x.Attribute("inst") != null &&
                                                    x.Attribute("inst").Value == "System")
                                        .FirstOrDefault();
            }

            var lstUnTrigRCBToInsert = physicalIED.Root.Descendants(physNamespace + "ReportControl")
                                                       .Where(x => x.Attribute("buffered") != null &&
                                                                   x.Attribute("buffered").Value == "false")
                                                       .ToList();
            var lstTrigRCBToInsert = physicalIED.Root.Descendants(physNamespace + "ReportControl")
                                                     .Where(x => x.Attribute("buffered") != null &&
                                                                 x.Attribute("buffered").Value == "true")
                                                      .ToList();

            // If neither "Relay" nor "System" exists, the first LDevice is used.
            if (serverElement == null)
            {
                serverElement = doc.Root.Descendants(ns + "LDevice").FirstOrDefault();
            }

            var ln0Element = serverElement.Elements(ns + "LN0").FirstOrDefault();
            if (ln0Element != null)
            {
                var privateElement = ln0Element.Elements(ns + "Private").LastOrDefault();
                if (privateElement != null)
                {
                    // Both lists are inserted directly after the same anchor, so the second call
                    // lands in front of the first. The result is Private, then the unbuffered
                    // RCBs, then the buffered RCBs.
                    privateElement.AddAfterSelf(lstTrigRCBToInsert);
                    privateElement.AddAfterSelf(lstUnTrigRCBToInsert);
                }
                else
                {
                    // AddFirst also puts the later call in front, so the unbuffered RCBs again
                    // come before the buffered ones.
                    ln0Element.AddFirst(lstTrigRCBToInsert);
                    ln0Element.AddFirst(lstUnTrigRCBToInsert);
                }
            }
        }

        /// <summary>
        /// Restore the default GSEControl Blocks from the template
        /// </summary>
        /// <param name="doc">The Ssource Document</param>
        /// <param name="physicalIED">The Physical IED Document</param>
        private static void RestoreDefaultGCBs(XDocument doc, XDocument physicalIED, DeviceType deviceType)
        {
            var ns = doc.Root.Name.Namespace;
            var physNamespace = physicalIED.Root.Name.Namespace;

            // Removing all GSEControl Elements in the document
            doc.Root.Descendants(ns + "GSEControl").Remove();

            // Adding them back to the Relay or System LDevice
            XElement serverElement;
            if (deviceType == DeviceType.DeviceCLT103)
            {
                serverElement = doc.Root.Descendants(ns + "LDevice")
                                        .Where(x => x.Attribute("inst") != null && x.Attribute("inst").Value == "Relay").FirstOrDefault();
            }
            else
            {
                serverElement = doc.Root.Descendants(ns + "LDevice")
                                        .Where(x => x.Attribute("inst") != null && x.Attribute("inst").Value == "System").FirstOrDefault();
            }

            var lstGSEToInsert = physicalIED.Root.Descendants(physNamespace + "GSEControl").ToList();
            // This clears datSet on the physical IED's own elements, so the physical document is
            // changed as well.
            lstGSEToInsert.ForEach (x => 
                {
                    // clear/remove datSet attribute because this will be filled by the subs engine
                    if (x.Attribute ("datSet") != null)
                        x.SetAttributeValue ("datSet", null);
                });

            if (serverElement == null)
            {
                serverElement = doc.Root.Descendants(ns + "LDevice").FirstOrDefault();
            }

            var ln0Element = serverElement.Elements(ns + "LN0").FirstOrDefault();
            if (ln0Element != null)
            {
                var settingControl = ln0Element.Elements(ns + "SettingControl").LastOrDefault();

                if (settingControl != null)
                {
                    // GSEControls go before the last SettingControl; without one, they go at the
                    // end of LN0.
                    settingControl.AddBeforeSelf(lstGSEToInsert);
                }
                else
                {
                    ln0Element.Add(lstGSEToInsert);
                }
            }
        }

        /// <summary>
        /// Restore the default GSE Blocks from the template inside the ConnectedAP
        /// </summary>
        /// <param name="doc">The Ssource Document</param>
        /// <param name="physicalIED">The Physical IED Document</param>
        private static void RestoreDefaultGSEs(XDocument doc, XDocument physicalIED, DeviceType deviceType)
        {
            // GSEs are not restored for CL
            if (deviceType == DeviceType.DeviceCLT103)
            {
                return;
            }

            var ns = doc.Root.Name.Namespace;
            var physNamespace = physicalIED.Root.Name.Namespace;

            // Removing all GSE Elements in the template
            doc.Root.Descendants(ns + "GSE").Remove();

            // Adding back the related element, in this case it is ConnectedAP
            var connectedAPElement = doc.Root.Descendants(ns + "ConnectedAP").FirstOrDefault();

            var lstGSEToInsert = physicalIED.Root.Descendants(physNamespace + "GSE").ToList();
            if (connectedAPElement != null)
            {
                // Without a ConnectedAP, the GSEs are removed and none are added back.
                connectedAPElement.Add(lstGSEToInsert);
            }
        }

        /// <summary>
        /// Restore the default communication settings from the physical IED to the send template
        /// </summary>
        /// <param name="doc">The Source Document</param>
        /// <param name="physicalIED">The Physical IED Document</param>
        /// <param name="deviceType">The Device type</param>
        private static void RestoreDefaultCommunication(XDocument doc, XDocument physicalIED, DeviceType deviceType)
        {
            var ns = doc.Root.Name.Namespace;
            var physNamespace = physicalIED.Root.Name.Namespace;

            var lstConnectedAP = doc.Root.Descendants(ns + "ConnectedAP").ToList();
            var lstAccessPoints = doc.Root.Descendants(ns + "AccessPoint").ToList();
            var lstPhysConnectedAP = physicalIED.Root.Descendants(physNamespace + "ConnectedAP").ToList();
            // This is counted after RestoreDefaultDataFlow has run, so it reflects the GSEControls
            // restored from the physical IED.
            var gsControlBlkCnt = doc.Root.Descendants(ns + "GSEControl").Count();

            // Replacement happens only when the physical IED has at least as many ConnectedAPs as
            // the template, because index i is used on both lists.
            if (lstPhysConnectedAP.Count >= lstConnectedAP.Count)
            {
                for (int i = 0; i < lstConnectedAP.Count; i++)
                {
                    // The old apName is read before the ConnectedAP is replaced, so the matching
                    // AccessPoint can still be found by its old name.
                    var originalAPName = lstConnectedAP[i].Attribute("apName").Value;
                    var newConnectedAP = new XElement(lstPhysConnectedAP[i]);

                    // Remove extra GooseControlBlocks, the number should tally with source, since
                    // we cannot assume that there is a GSE element representing each subscription
                    newConnectedAP.Descendants(ns + "GSE").Skip(gsControlBlkCnt).Remove();

                    lstConnectedAP[i].ReplaceWith(newConnectedAP);
                    var matchingAP = lstAccessPoints.Where(x => x.Attribute("name").Value == originalAPName).FirstOrDefault();

                    if (matchingAP != null)
                    {
                        // The AccessPoint is renamed to the physical apName so that it stays
                        // paired with the replacing ConnectedAP.
                        matchingAP.SetAttributeValue("name", newConnectedAP.Attribute("apName").Value);

                        // Set serverAT
                        var serverAT = matchingAP.Elements(ns + "ServerAt").FirstOrDefault();
                        if (serverAT != null)
                        {
                            // Use AP0 since this is the default AP
                            serverAT.SetAttributeValue("apName", lstPhysConnectedAP[0].Attribute("apName").Value);
                        }

                        // Set the description using physical apname as key
                        var physAccessPoint = physicalIED.Root.Descendants(physNamespace + "AccessPoint"). Where(x => x.Attribute("name").Value == newConnectedAP.Attribute("apName").Value).FirstOrDefault();
                        // The description is copied only when the physical AccessPoint has one;
                        // otherwise the template's value stays.
                        if(physAccessPoint != null && physAccessPoint.Attribute("desc") != null)
                        {
                            // Set the description if it exists
                            matchingAP.SetAttributeValue("desc", physAccessPoint.Attribute("desc").Value);
                        }
                    }
                }
            }

            // Set the name of the subnetwork based on the number of subnetworks
            var lstSubNetwork = doc.Root.Descendants(ns + "SubNetwork").ToList();
            for (int i = 0; i < lstSubNetwork.Count; i++)
            {
                // CL gets "NONE" for every SubNetwork. Other devices get NONE1, NONE2 and so on,
                // in document order.
                string subnetworkName = "NONE";
                if (deviceType != DeviceType.DeviceCLT103)
                {
                    subnetworkName = string.Format("{0}{1}", subnetworkName, (i + 1));
                }

                lstSubNetwork[i].SetAttributeValue("name", subnetworkName);

                // Set the description using physical subnetwork name as key
                var physSubNetwork = physicalIED.Root.Descendants(physNamespace + "SubNetwork")
                                                 .Where(x => x.Attribute("name").Value == subnetworkName).FirstOrDefault();
                if (physSubNetwork != null && physSubNetwork.Attribute("desc") != null)
                {
                    // Set the description if it exists
                    lstSubNetwork[i].SetAttributeValue("desc", physSubNetwork.Attribute("desc").Value);
                }
            }

            // Set default iedName to Template
            var ele_server = doc.Root.Descendants(ns + "IED").FirstOrDefault();
            // The IED name is always reset to "TEMPLATE" here.
            ele_server.SetAttributeValue("name", "TEMPLATE");
        }

        /// <summary>
        /// Sets the required attributes like optFields, intgPd, bufTime and trgOps in the ReportControl element
        /// </summary>
        /// <param name="doc">The Source Document</param>
        private static void AddReportControlParameters(XDocument doc)
        {
            var ns = doc.Root.Name.Namespace;
            var lstReportControl = doc.Root.Descendants(ns + "ReportControl").ToList();
            if (lstReportControl.Count > 0)
            {
                foreach (var rpCtrlElement in lstReportControl)
                {
                    // Set intgPeriod and bufferTime for the backlog mechanism
                    rpCtrlElement.SetAttributeValue("bufTime", "1000");
                    rpCtrlElement.SetAttributeValue("intgPd", "5000");

                    // Set TrgOps elements
                    var trgOp = rpCtrlElement.Elements(ns + "TrgOps").FirstOrDefault();
                    bool trgOpNew = false;
                    if (trgOp == null)
                    {
                        trgOpNew = true;
                        trgOp = new XElement(ns + "TrgOps");
                    }

                    // All five trigger options are set to true, overwriting any existing values.
                    trgOp.SetAttributeValue("dchg", "true");
                    trgOp.SetAttributeValue("qchg", "true");
                    trgOp.SetAttributeValue("dupd", "true");
                    trgOp.SetAttributeValue("period", "true");
                    trgOp.SetAttributeValue("gi", "true");

                    // A new TrgOps goes after the last Private, or first when there is none.
                    if (trgOpNew)
                    {
                        var privateElement = rpCtrlElement.Elements(ns + "Private").LastOrDefault();
                        if (privateElement == null)
                        {
                            rpCtrlElement.AddFirst(trgOp);
                        }
                        else
                        {
                            privateElement.AddAfterSelf(trgOp);
                        }
                    }

                    // Set optFields elements
                    var optFields = rpCtrlElement.Elements(ns + "OptFields").FirstOrDefault();
                    bool optFieldNew = false;
                    if (optFields == null)
                    {
                        optFieldNew = true;
                        optFields = new XElement(ns + "OptFields");
                    }

                    optFields.SetAttributeValue("seqNum", "true");
                    optFields.SetAttributeValue("timeStamp", "true");
                    optFields.SetAttributeValue("dataSet", "true");
                    optFields.SetAttributeValue("reasonCode", "true");
                    optFields.SetAttributeValue("dataRef", "true");
                    optFields.SetAttributeValue("entryID", "true");
                    optFields.SetAttributeValue("configRef", "true");
                    optFields.SetAttributeValue("bufOvfl", "true");

                    // A new OptFields is also placed after the last Private, or first. When both
                    // elements are new, this puts OptFields ahead of TrgOps.
                    if (optFieldNew)
                    {
                        var privateElement = rpCtrlElement.Elements(ns + "Private").LastOrDefault();
                        if (privateElement == null)
                        {
                            rpCtrlElement.AddFirst(optFields);
                        }
                        else
                        {
                            privateElement.AddAfterSelf(optFields);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Merge Goose Configuration into SCL
        /// </summary>
        /// <param name="src">The SCL as an xml document</param>
        /// <param name="gooseCfg">Goose configuration</param>
        public static void MergeGooseConfiguration(XDocument src, GooseConfig gooseCfg)
        {
            if (gooseCfg.ApplyGooseDefaults == false)
                return;
            
            var ns = src.Root.Name.Namespace;
            // This query is lazy and is evaluated again at each use below.
            var lst_LPVI = src.Root.Descendants(ns + "LN")
                                   .Where(x => x.Descendants(ns + "Private")
                                                 .Any(y => y.Attribute("type").Value == "FennoZa-BindableType"));

            // Return if list is empty
            if (lst_LPVI == null || lst_LPVI.Count() < 1)
                return;
            
            // Create a list of text and VIP that will need to be replaced.
            List<Tuple<string, string>> KeyValuePairs = new List<Tuple<string, string>>();
            GooseDestinationConfig dest_cfg = gooseCfg.DestinationCfg;
            KeyValuePairs.Add(Tuple.Create("VIP-QtyBit", dest_cfg.txtExtRefQual_BitString));
            KeyValuePairs.Add(Tuple.Create("VIP-Exp", dest_cfg.cmbExtRefExpression));
            KeyValuePairs.Add(Tuple.Create("VIP-TargetVal", dest_cfg.numExtRefTargetValue));
            KeyValuePairs.Add(Tuple.Create("VIP-DefVal", dest_cfg.cmbExtRefDefault));
            GooseNetworkConfig net_cfg = gooseCfg.NetworkCfg;
            KeyValuePairs.Add(Tuple.Create("VIP-MAC", net_cfg.macExtRefMACAddress));
            KeyValuePairs.Add(Tuple.Create("VIP-AppID", net_cfg.numExtRefAppID));
            GooseSourceConfig src_cfg = gooseCfg.SourceCfg;
            KeyValuePairs.Add(Tuple.Create("VIP-QtyIdxEnabled", src_cfg.chkExtRef_AssignQuality));
            KeyValuePairs.Add(Tuple.Create("VIP-DataTyp", src_cfg.cmbExtRefDataType));
            KeyValuePairs.Add(Tuple.Create("VIP-ConfRev", src_cfg.numExtRefConfigRev));
            KeyValuePairs.Add(Tuple.Create("VIP-ElmntIdx", src_cfg.numExtRefElmIndex));
            KeyValuePairs.Add(Tuple.Create("VIP-QElmntIdx", src_cfg.numExtRefQualElmIdx));
            KeyValuePairs.Add(Tuple.Create("VIP-DataIdx", src_cfg.numExtRefDataIndex));
            KeyValuePairs.Add(Tuple.Create("VIP-QtyIdx", src_cfg.numExtRefQualObjIdx));

            // Define Prefix and Postfix
            string _prefix = System.Environment.NewLine + "\t\t\t\t\t\t\t\t\t";
            string _postfix = System.Environment.NewLine + "\t\t\t\t\t\t";
            
            // Replace the gooses config for each ConnectionIndication
            foreach (Tuple<string, string> par in KeyValuePairs)
            {
                // Find LPVI Goose setting Privates
                var lst_vipElm = lst_LPVI.Descendants(ns + "Private").Where(y => y.Attribute("type").Value == par.Item1);
                if (lst_vipElm != null)
                {
                    // Loop through the list
                    foreach (XElement vipElm in lst_vipElm.ToList())
                    {
                        // Split the list count base on comma. Will be used to determine how many time we need to add the prefix.
                        int count = vipElm.Value.Split(',').Count() - 1;

                        // Define a StringBuilder to do the insert.
                        StringBuilder sb = new StringBuilder();
                        // StringBuilder.Insert with a count repeats the inserted text that many
                        // times, and the element's old text is replaced entirely. For example, the
                        // value "a,b,c," splits into 4 parts, so count is 3 and the result is
                        // prefix+value+"," written three times, then the postfix. A value with no
                        // comma gives count 0, which leaves only the postfix.
                        vipElm.Value = sb.Insert(0, _prefix + par.Item2 + ",", count) + _postfix;
                    }
                }
            }

            // Add or Merge InRef with provided values.
            var inRef_all = lst_LPVI.Descendants(ns + "DOI").Where(y => y.Attribute("name").Value.StartsWith("InRef"));

            if (inRef_all == null)
                return;

            foreach (XElement inRef in inRef_all.ToList())
            {
                var elem_setSrcRef = inRef.Elements().Where(y => y.Attribute("name") != null && y.Attribute("name").Value == "setSrcRef");
                if (elem_setSrcRef != null) 
                {
                    foreach (var val in elem_setSrcRef.Elements (ns + "Val")) 
                    {
                        // Every Val under setSrcRef gets the dataset reference, and every Val
                        // under setSrcCB gets the GoID.
                        val.Value = src_cfg.txtExtRefDataset;
                    }
                }

                elem_setSrcRef = inRef.Elements().Where(y => y.Attribute("name") != null && y.Attribute("name").Value == "setSrcCB");
                if (elem_setSrcRef != null) 
                {
                    foreach (var val in elem_setSrcRef.Elements (ns + "Val")) 
                    {
                        val.Value = src_cfg.txtExtRefGoID;
                    }
                }
            }
            
            var ele_privates = lst_LPVI.Descendants(ns + "Private")
                                 .Where(p => p.Attribute("type").Value == "VIP-Name");
            
            if (ele_privates.Count() < 1)
                return;
            
            // Only the first VIP-Name Private supplies the input names.
            string[] arr_inName = ele_privates.ToList()[0].Value.Split(',');
            XElement ele_inputs = new XElement(ns + "Inputs", "");
            // The loop stops one short of the split count, so only names followed by a comma
            // become ExtRefs. For example, "In1,In2," splits into 3 parts and yields 2 ExtRefs; a
            // name after the last comma is not used.
            for (int i = 0; i < arr_inName.Count() - 1; i++)
            {
                string strName = arr_inName[i].Trim();
                XElement ExtRef = new XElement(ns + "ExtRef", "");
                // The source path is expected as four backslash-separated parts: IED name, LD
                // inst, LN reference, then DO (and DA) path. Any other part count adds no ExtRef
                // for this name, and the Inputs stay empty.
                string[] arr_src = src_cfg.txtExtRefSrcPath.Split('\\');
                
                // Add each value if source path has 4 elements
                if (arr_src.Count() == 4)
                {
                    string iedName = arr_src[0];
                    string ldInst = arr_src[1];
                    string strLN = arr_src[2];
                    // These patterns split an LN reference such as "ABCGGIO12" into prefix "ABC",
                    // lnClass "GGIO" and inst "12". With no prefix, as in "GGIO1", the prefix
                    // pattern does not match and the prefix stays empty.
                    Regex reg_PrefixInLN = new Regex(@"\w+(?=[A-Z]{4}[0-9])");
                    Regex reg_LnClassInLN = new Regex(@"[A-Z]{4}(?=[0-9])");
                    Regex reg_LnInstInLN = new Regex(@"(?<=[A-Z]{4})[0-9]+");
                    string prefix = reg_PrefixInLN.Match(strLN).Success ? reg_PrefixInLN.Match(strLN).Value : string.Empty;
                    string lnClass = reg_LnClassInLN.Match(strLN).Success ? reg_LnClassInLN.Match(strLN).Value : string.Empty;
                    string lnInst = reg_LnInstInLN.Match(strLN).Success ? reg_LnInstInLN.Match(strLN).Value : string.Empty;
                    string doName = "";
                    string daName = "";

                    if (gooseCfg.SourceCfg.isComplexDataType)
                    {
                        // For a complex type, the whole fourth part is used as doName and no
                        // daName is set.
                        doName = arr_src[3];
                    }
                    else
                    {
                        // For a simple type, the last dotted segment is the DA and the rest is the
                        // DO path. For example, "Ind1.stVal" gives doName "Ind1" and daName
                        // "stVal", and "A.B.c" gives doName "A.B" and daName "c".
                        string[] arrDoName = arr_src[3].Split('.');
                        for (int d = 0; d <= arrDoName.Length - 2; d++)
                        {
                            doName += (string.IsNullOrEmpty(doName) ? "" : ".") + arrDoName[d];
                        }
                        daName = arrDoName[arrDoName.Length - 1];
                    }

                    // This function tidies up adding new attributes to the node. 
                    // It checks to confirm the name/value pair are not null or empty first.
                    Action<string,string> SetNameValuePair = (name, value) =>
                    {
                        // Empty or null values are skipped, so the attribute is left out rather
                        // than written as an empty string.
                        if (!string.IsNullOrEmpty(value))
                            ExtRef.SetAttributeValue(name, value);
                    };
                    
                    SetNameValuePair("iedName", iedName);
                    SetNameValuePair("ldInst", ldInst);
                    SetNameValuePair("prefix", prefix);
                    SetNameValuePair("lnClass", lnClass);
                    SetNameValuePair("lnInst", lnInst);
                    SetNameValuePair("doName", doName);
                    SetNameValuePair("daName", daName);
                    SetNameValuePair("intAddr", strName);
                    SetNameValuePair("serviceType", "GOOSE");
                    SetNameValuePair("srcLDInst", "System");
                    SetNameValuePair("srcLNClass", "LLN0");
                    SetNameValuePair("srcCBName", src_cfg.txtExtRefSrcCbName);

                    ele_inputs.Add(ExtRef);
                }
            }

            // Insert the list of extref into the templates
            if (lst_LPVI.Count() > 0 && ele_inputs.Nodes().Count() > 0)
            {
                List<XElement> lst_LPVIList = lst_LPVI.ToList();
                var old_Inputs = lst_LPVIList.Descendants(ns + "Inputs");

                // Only the first Inputs found under the LPVI LNs is replaced; without one, the
                // Inputs go into the first LPVI LN.
                if (old_Inputs != null && old_Inputs.ToList().Count() > 0)
                {
                    (old_Inputs.ToList())[0].ReplaceWith(ele_inputs);
                }
                else
                {
                    lst_LPVIList[0].Add(ele_inputs);
                }
            }
        }

        /// <summary>
        /// Remove JaldeMex-SET privates
        /// </summary>
        /// <param name="doc">The SCL as an xml document</param>
        private static void RemoveSETPrivates(XDocument doc)
        {
            // List of removed Private elements
            var lstPrivateToBeRemoved = doc.Root.Descendants(doc.Root.Name.Namespace + "Private")
                                                .Where(x => x.Attribute("type") != null && x.Attribute("type").Value.StartsWith("JaldeMex-SET-"));

            // Remove JaldeMex-SET Privates
            lstPrivateToBeRemoved.Remove();
        }

        /// <summary>
        /// Remove iedType attribute in the DataTypeTemplates
        /// </summary>
        /// <param name="doc">The SCL as an xml document</param>
        private static void RemoveIedTypeAttributeFromDTT(XDocument doc)
        {
            var ns = doc.Root.Name.Namespace;
            var ele_dtt = doc.Root.Descendants(ns + "DataTypeTemplates").FirstOrDefault();
            if (ele_dtt != null)
            {
                // Get all elements with iedType attribute in them
                var lst_eleType = ele_dtt.Descendants().Where(x => x.Attribute("iedType") != null).ToList();
                if (lst_eleType != null)
                {
                    // Remove iedType attribute from elements
                    lst_eleType.ForEach(x => x.Attribute("iedType").Remove());    
                }
            }
        }

        private static void AddMissingDataTypeTemplates(XDocument doc)
        {
            // Provided the app is run from it's location or a suitable working directory
            // it will load the DataTypeTemplates.xml and inject the missing elements.
            XDocument dtt = null;
            try
            {
                // The file is read relative to the working directory. IO errors leave the template
                // unchanged, and other load errors propagate.
                dtt = XDocument.Load ("DataTypeTemplates.xml");
            } 
            catch (IOException)
            {
            }

            var ns = doc.Root.Name.Namespace;
            var ele_dtt = doc.Root.Descendants (ns + "DataTypeTemplates").FirstOrDefault ();

            // Compare Missing and Add
            if (dtt != null && ele_dtt != null) 
            {
                var lst_missing = dtt.Descendants (dtt.Root.Name.Namespace + "DataTypeTemplates").FirstOrDefault ().Elements ().ToList ();

                foreach (var type in lst_missing) 
                {
                    // A type counts as present when an element of the same local name and id
                    // exists; elements without an id are always added.
                    var match_exist = ele_dtt.Elements ().Where (x => x.Name.LocalName == type.Name.LocalName && 
                                            x.Attribute ("id") != null && type.Attribute ("id") != null &&
                                            x.Attribute ("id").Value == type.Attribute ("id").Value).FirstOrDefault ();
                    if (match_exist == null) 
                    {
                        // The missing type goes after the last template element with the same
                        // local name.
                        ele_dtt.Elements ().Where (x => x.Name.LocalName == type.Name.LocalName).LastOrDefault ().AddAfterSelf (type);
                    }
                }
            }
        }

        private static void ChangeXCBRDoType (XDocument doc)
        {
            var ns = doc.Root.Name.Namespace;
            var ele_dtt = doc.Root.Descendants (ns + "DataTypeTemplates").FirstOrDefault ();

            if (ele_dtt != null) 
            {
                // Every DO in DataTypeTemplates is checked, not only those of one LN class.
                var lst_XCBR_DOs = ele_dtt.Descendants(ns + "DO").ToList();

                if (lst_XCBR_DOs.Count > 0)
                {
                    foreach (var dataObj in lst_XCBR_DOs)
                    {
                        var doType = ele_dtt.Elements (ns + "DOType")
                                            .Where (x => x.Attribute ("id").Value == dataObj.Attribute ("type").Value)
                                            .FirstOrDefault ();

                        if (doType != null) 
                        {
                            // DPC becomes DPC_CONTROL and SPC becomes SPC_CONTROL_NS; DOs of any
                            // other CDC keep their type.
                            if (doType.Attribute ("cdc").Value == "DPC") 
                            {
                                dataObj.SetAttributeValue ("type", "DPC_CONTROL");
                                continue;
                            }

                            if (doType.Attribute ("cdc").Value == "SPC") 
                            {
                                dataObj.SetAttributeValue ("type", "SPC_CONTROL_NS");
                                continue;
                            }
                        }
                    }
                }
            }
        }
    }
}
