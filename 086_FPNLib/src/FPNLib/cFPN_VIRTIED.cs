using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;
using System.Xml;
using System.Linq;
using System.Windows;
using System.Collections.Concurrent;

using FPNDataTypes;
using FPNLib;

namespace FPNLib
{
    /// <summary>
    /// This class build the tree structure for the Virtual functional naming IED
    /// </summary>
    /// 
    class cFPNVirtIED : cFPNIED
    {
        #region MEMBERS
        /// <summary>
        /// Shared state with the caller; Initialize overwrites its parsed document and namespace on
        /// every call and appends to its IED list.
        /// </summary>
        cFPNData fpnData;
        /// <summary>
        /// Set only while ChangeIED is restoring the previous IED name, so the nested call can tell
        /// a rollback from a user request and report the failure.
        /// </summary>
        bool isRollBackChange = false;
        #endregion
        
        #region CONSTRUCTOR

        /// <summary>
        /// to initialize the virtual functional naming IED
        /// </summary>
        /// <param name="fpnDataObj"></param>
        public cFPNVirtIED(cFPNData fpnDataObj)
        {
            fpnData = fpnDataObj;
            // Loads and trims the file at construction, so the object is never used with an
            // unloaded document; a missing path throws here.
            Initialize();
        }

        #endregion

        #region METHODS
        protected override void Initialize()
        {
            // A null or empty path and a path that does not exist both end in the same
            // FileNotFoundException.
            if (!string.IsNullOrEmpty(fpnData.VirtXMLPath) && File.Exists(fpnData.VirtXMLPath))
            {
                try
                {
                    // Read the SCD File
                    fpnData.VirtXMLObj = XDocument.Load(fpnData.VirtXMLPath);
                    
                    /// Get the Name space of the given SCD File
                    fpnData.VirtSCDNameSpace = fpnData.VirtXMLObj.Root.Name.Namespace;

                    // The IED list is read before anything is removed, so it still holds every
                    // single-access-point IED of the file, not just the selected one.
                    GetIEDsFromXML();

                    // Must run after the namespace is set, since every removal query builds
                    // element names from it.
                    GenerateVirtualSCDXML();
                }
                catch (System.Security.SecurityException ex)
                {
                    throw new System.ArgumentNullException("Not enough permissions to read the SCD file", ex.InnerException);
                }
                catch (XmlException ex)
                {
                    throw new XmlException("Invalid XML in SCD file", ex.InnerException);
                }
            }
            else
            {
                throw new FileNotFoundException("SCD file not present");
            }
        }

        /// <summary>
        /// Create the virtual ied logical node tree
        /// </summary>
        /// <returns></returns>
        public override cFPNMapNode CreateLNTree()
        {
            var tree = new cFPNInputLNTreeCreator()
            {
                TreeName = "Virtual"
            }.CreateTree(fpnData.VirtXMLObj);
            return tree;
        }

        /// <summary>
        /// to change the virtual IED
        /// </summary>
        /// <param name="ied"></param>
        /// <param name="error"></param>
        /// <returns></returns>
        public override bool ChangeIED(string ied, ref string error)
        {
            // Only a real change is processed; asking for the current name returns false with the
            // "same" message.
            if (null != fpnData && !fpnData.VirtualIEDName.Equals(ied))
            {
                // The old name is kept so a failed load can be undone by calling ChangeIED again
                // with it.
                var iedName = fpnData.VirtualIEDName;
                fpnData.VirtualIEDName = ied;
                try
                {
                    Initialize();
                    // Reached in the outer call after the nested rollback call has returned; the
                    // flag is still set, so it is cleared and the switch is reported as failed.
                    if (isRollBackChange)
                    {
                        isRollBackChange = false;
                        error = "Error Changing the IED.";
                        return false;
                    }
                }
                catch (Exception ex)
                {
                    // First failure: switch back to the old IED with the flag set. A second
                    // failure inside that rollback clears the flag and returns its own message.
                    if (!isRollBackChange)
                    {
                        isRollBackChange = true;
                        return ChangeIED(iedName, ref error);
                    }
                    else
                    {
                        isRollBackChange = false;
                        error = "Error rolling back on change IED exception.";
                        return false;
                    }
                }
                return true;
            }
            error = "IED is same as the old one.";
            return false;
        }

        #endregion

        #region PRIVATE METHODS
        /// <summary>
        /// to generate the virtual XML
        /// </summary>
        private void GenerateVirtualSCDXML()
        {
            // remove the unwanted IED elements
            RemoveIEDsFromXML();

            // remove the unwanted ConnectedAP elements
            RemoveUnusedConnectedAPElems();

            // remove the unused DataTypeTemplates
            cIedHelper.RemoveUnusedDataTypes(fpnData.VirtXMLObj);
        }

        /// <summary>
        /// to remove the unused IED elements
        /// </summary>
        private void RemoveIEDsFromXML()
        {
            // IEDs without a name attribute cast to null and are removed as well, unless the
            // selected name is itself null.
            fpnData.VirtXMLObj.Descendants(fpnData.VirtSCDNameSpace + "IED").Where(x => (string)x.Attribute("name") != fpnData.VirtualIEDName).Remove();
        }

        /// <summary>
        /// to get the list of single AP IEDs from the SCD
        /// </summary>
        private void GetIEDsFromXML()
        {
            // IEDs with zero or several AccessPoint elements are skipped, so Single below always
            // finds exactly one.
            var lstIeds = fpnData.VirtXMLObj.Descendants(fpnData.VirtSCDNameSpace + "IED")
                .Where(x => x.Elements(fpnData.VirtSCDNameSpace + "AccessPoint").Count() == 1)
                .Select(y =>
                    {
                        var iedName = y.Attribute("name").Value.ToString();
                        var typeAttr = y.Attribute("type");
                        var configVersion = y.Attribute("configVersion");
                        var apName = y.Elements(fpnData.VirtSCDNameSpace + "AccessPoint").Single().Attribute("name").Value;
                        return new cFPNEngine.cIEDData()
                        {
                            Name = iedName,
                            Type = (typeAttr == null) ? string.Empty: typeAttr.Value,
                            ConfigRev = (configVersion == null) ? string.Empty : configVersion.Value,

                            IsSEIED = y.Elements(fpnData.VirtSCDNameSpace + "Private")
                                .Where(x => x.Attribute("type").Value.Equals("FennoZa-UniqueID")).Any(),
                            APName = apName,

                            SubnetworkName = fpnData.VirtXMLObj.Descendants(fpnData.VirtSCDNameSpace + "SubNetwork")
                                .Where(x => x.Elements(fpnData.VirtSCDNameSpace + "ConnectedAP")
                                    .Where(z => z.Attribute("iedName").Value.Equals(iedName) &&
                                        z.Attribute("apName").Value.Equals(apName)).Any())
                                        .Select(x => x.Attribute("name").Value).FirstOrDefault()?.ToString() ?? string.Empty,
                        };
                    }).ToList();
            // Clears before adding, so each Initialize leaves only the file's IEDs in the list.
            fpnData.virtualIEDList.Clear();
            fpnData.virtualIEDList.AddRange(lstIeds);
        }

        /// <summary>
        /// to remove the unused ConnectedAP elements
        /// </summary>
        private void RemoveUnusedConnectedAPElems()
        {
            // Check if the subnetwork element is empty
            fpnData.VirtXMLObj.Descendants(fpnData.VirtSCDNameSpace + "SubNetwork")
                .Where(x => x.Descendants(fpnData.VirtSCDNameSpace + "ConnectedAP")
                .Where(y => (string)y.Attribute("iedName") == fpnData.VirtualIEDName).Count() == 0).Remove();

            // remove addtitional AP if any are mapped with LSVsCB, SMVsCB & MSVCB
            cIedHelper iedHelperObj = new cIedHelper(fpnData.VirtXMLObj);

            // handling the PIGO and ClientLN rcbs
            var rcbElements = iedHelperObj.GetAllRCBs();
            // Keeps ConnectedAPs of IEDs named as report clients, so the retained report control
            // blocks still point at a connected device.
            var usedIEDs = rcbElements.Descendants()
                .Where(y => y.Name == fpnData.VirtSCDNameSpace + "ClientLN")
                .Select(y => (string)y.Attribute("iedName")).Distinct();

            // Must run after the SubNetwork pass; a ConnectedAP survives if it belongs to the
            // selected IED or to a client IED found above.
            fpnData.VirtXMLObj.Descendants(fpnData.VirtSCDNameSpace + "ConnectedAP")
                .Where(y => (string)y.Attribute("iedName") != fpnData.VirtualIEDName && !usedIEDs.Contains((string)y.Attribute("iedName"))
                ).Remove();
        }
        #endregion
    }

    /// <summary>
    /// The data structure to hold the value pairs
    /// </summary>
    class PairedValues
    {
        public string value1 { get; set; }
        public string value2 { get; set; }

        public PairedValues(string Value1, string Value2)
        {
            value1 = Value1;
            value2 = Value2;
        }
    }
}
