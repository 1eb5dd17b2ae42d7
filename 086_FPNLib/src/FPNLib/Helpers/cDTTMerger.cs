/*
 * Copies the units, db and rangeC data attributes of measurement data objects from a source SCL
 * document into the matching data object types of a destination document, bringing along the
 * DAType and EnumType definitions they reference. The public ImportMeasurementDO resolves both
 * type ids, and the private overload handles MV or CMV types directly or through their sub data
 * objects. ImportDA, AddDA, AddDAType and MergeDATypes then copy or merge attributes and their
 * types recursively. The importedDOTypes and importedDATypes lists record destination ids already
 * handled so later calls skip them. Nothing is copied unless AddPhysicalDAs is set to true first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace FPNLib.Helpers
{
    class cDTTMerger
    {

        /// <summary>
        /// Source elements are matched with srcNameSpace and destination elements with
        /// destNameSpace, since the two documents may use different namespaces.
        /// </summary>
        private XNamespace srcNameSpace;
        private XNamespace destNameSpace;
        
        SCLDataTypeTemplate srcDTT;
        SCLDataTypeTemplate destDTT;

        /// <summary>
        /// Filled in the constructor with eight CDC names and read only by IsMeasurementDO; the
        /// import path itself tests for MV and CMV alone.
        /// </summary>
        List<string> measCDCList;

        /// <summary>
        /// Destination DOType ids whose measurement DAs were already imported; the public
        /// ImportMeasurementDO checks this list before reading the source.
        /// </summary>
        List<string> importedDOTypes;
        /// <summary>
        /// Destination DAType ids already copied or merged, so repeated references to one type are
        /// processed once.
        /// </summary>
        List<string> importedDATypes;

        /// <summary>
        /// Defaults to false, in which case ImportMeasurementDO looks up the types but adds nothing
        /// and marks nothing as imported.
        /// </summary>
        private bool addPhysicalDAs = false;

        public bool AddPhysicalDAs
        {
            get 
            {
                return addPhysicalDAs;
            }

            set
            {
                addPhysicalDAs = value;
            }
        }

        public cDTTMerger(XDocument srcXDoc, XDocument destXDoc)
	    {
            srcDTT = new SCLDataTypeTemplate(srcXDoc);
            destDTT = new SCLDataTypeTemplate(destXDoc);

            srcNameSpace = srcXDoc.Root.Name.Namespace;
            destNameSpace = destXDoc.Root.Name.Namespace;

            measCDCList = new List<string>();
            
            importedDOTypes = new List<string>();
            importedDATypes = new List<string>();

            PopulateMeasCDCList();
        }

        private void PopulateMeasCDCList()
        {
            measCDCList.Add("MV");
            measCDCList.Add("CMV");
            measCDCList.Add("WYE");
            measCDCList.Add("DEL");
            measCDCList.Add("SEQ");
            measCDCList.Add("HMV");
            measCDCList.Add("HWYE");
            measCDCList.Add("HDEL");
        }

        /// <summary>
        /// True for the eight measurement CDC names, e.g. "WYE"; the match is case-sensitive, so
        /// "wye" gives false.
        /// </summary>
        public bool IsMeasurementDO(string cdc)
        {
            return measCDCList.Contains(cdc);
        }

        /// <summary>
        /// This function merges the DA types and recurses to merge the subnodes of DA type and recreates
        /// it in the destination SCDFile DTT
        /// This can handle only BDA sub nodes, but not DA subnodes. If we require to merge
        /// DA subnodes, we will have to change the way we merge the DA types. If we are adding
        /// a new child node, we can directly add it instead of recreating the DA type in the 
        /// destination each time
        /// </summary>
        /// 
        /// 

        private void MergeDATypes(string daTypePhys, string daTypeVirt)
        {
            // A virtual id already in importedDATypes is skipped; the id is recorded only when
            // both DATypes exist, so a missing one leaves it open for a later call.
            if (!importedDATypes.Contains(daTypeVirt))
            {
                XElement srcDatypeElement = (this.srcDTT.GetDaTypeElement(daTypePhys));
                XElement destDatypeElement = (this.destDTT.GetDaTypeElement(daTypeVirt));

                if (srcDatypeElement != null && destDatypeElement != null)
                {
                    // This query is lazy and re-runs on each Contains, so BDAs appended by AddDA
                    // during the loop are seen by later iterations.
                    IEnumerable<String> destDatypeElements = destDatypeElement.Elements(destNameSpace + "BDA").Select(x => (string)x.Attribute("name"));

                    // Example: if source DAType P has BDAs a and b and destination DAType V has
                    // only a, then b is appended to V with its referenced types, and a is merged
                    // recursively only when it is a Struct.
                    foreach (XElement daElem in srcDatypeElement.Elements(srcNameSpace + "BDA"))
                    {
                        if (destDatypeElements.Contains((string)daElem.Attribute("name")))
                        {
                            if ((daElem.Attribute("bType") != null) && ((string)daElem.Attribute("bType") == "Struct"))
                            {
                                XElement destBdaElem = destDatypeElement.Elements(destNameSpace + "BDA").Where(x => (string)x.Attribute("name") == (string)daElem.Attribute("name")).SingleOrDefault();
                                MergeDATypes((string)daElem.Attribute("type"), (string)destBdaElem.Attribute("type"));
                            }
                        }
                        else
                        {
                            AddDA(destDatypeElement, daElem);
                        }
                    }

                    importedDATypes.Add(daTypeVirt);
                }
            }
        }

        private void AddEnumType(string type)
        {
            if (destDTT.GetEnumTypeElement(type) == null)
            {
                // Only a destination lacking the id gets a copy; if the source lacks it too, the
                // XElement copy constructor throws ArgumentNullException.
                XElement enumElement = new XElement(srcDTT.GetEnumTypeElement(type));
                destDTT.AddEnumTypeElement(enumElement);
            }
        }

        private void AddDAType(string type)
        {
            if (!importedDATypes.Contains(type))
            {
                XElement destDatypeElement = destDTT.GetDaTypeElement(type);
                if (destDatypeElement == null)
                {
                    destDatypeElement = new XElement(srcDTT.GetDaTypeElement(type));

                    // Types referenced by the copied BDAs are added first, so AddDaTypeElement
                    // places them before this DAType in the destination.
                    foreach (XElement daElem in destDatypeElement.Elements(destNameSpace + "BDA"))
                    {
                        if (daElem.Attribute("bType") != null)
                        {
                            // Add struct elements only if all subnodes are also added
                            if ((string)daElem.Attribute("bType") == "Struct")
                            {
                                AddDAType((string)daElem.Attribute("type"));
                            }
                            else if ((string)daElem.Attribute("bType") == "Enum")
                            {
                                AddEnumType((string)daElem.Attribute("type"));
                            }
                        }
                    }
                    
                    destDTT.AddDaTypeElement(destDatypeElement);
                    importedDATypes.Add(type);
                }
                else
                {
                    MergeDATypes(type, type);
                }
            }
        }

        private void AddDA(XElement parentElem, XElement daElem)
        {
            // The referenced DAType or EnumType is brought over before the copy of the attribute
            // is appended; attributes without bType are copied alone.
            if (daElem.Attribute("bType") != null)
            {
                if ((string)daElem.Attribute("bType") == "Struct")
                {
                    AddDAType((string)daElem.Attribute("type"));
                }
                else if ((string)daElem.Attribute("bType") == "Enum")
                {
                    AddEnumType((string)daElem.Attribute("type"));
                }
            }            

            parentElem.Add(new XElement(daElem));
        }

        /// <summary>
        /// Imports the named DA of the physical DOType into the virtual DOType,
        /// merging its DA type if the DA already exists there
        /// 
        /// IMPORTANT: If the DOType is already imported, we assume that its sub DAs are already taken care of
        /// </summary>
        /// 
        private void ImportDA(XElement dotypeElemPhys, XElement dotypeElemVirt, string daName)
        {
            // A DA absent from the physical DOType is skipped; when both sides have it, only their
            // DATypes are merged, which has an effect only when both type ids resolve to DATypes.
            XElement daElemPhys = dotypeElemPhys.Elements(srcNameSpace + "DA").Where(x => (string)x.Attribute("name") == daName).SingleOrDefault();
            if (daElemPhys != null)
            {
                XElement daElemVirt = dotypeElemVirt.Elements(destNameSpace + "DA").Where(x => (string)x.Attribute("name") == daName).SingleOrDefault();
                if (daElemVirt != null)
                {
                    // Update the sub nodes, iff DA of the type bType = Struct is not in the same name
                    MergeDATypes((string)daElemPhys.Attribute("type"), (string)daElemVirt.Attribute("type"));
                }
                else
                {
                    //Add the DA element
                    AddDA(dotypeElemVirt, daElemPhys);
                }
            }
        }

        private void ImportMeasurementDAs(XElement dotypeElemPhys, XElement dotypeElemVirt)
        {
            if (dotypeElemPhys != null && dotypeElemVirt != null)
            {
                // Imported in the order units, db, rangeC; each is looked up by name and skipped
                // when the physical DOType lacks it.
                ImportDA(dotypeElemPhys, dotypeElemVirt, "units");
                ImportDA(dotypeElemPhys, dotypeElemVirt, "db");
                ImportDA(dotypeElemPhys, dotypeElemVirt, "rangeC");

                // Marking the virtual DOType id here lets the public ImportMeasurementDO skip it
                // on later calls, even if some of the three DAs were absent from the source.
                importedDOTypes.Add((string)dotypeElemVirt.Attribute("id"));
            }
        }

        private void ImportMeasurementDO(string doTypeSrc, string doTypeDest)
        {
            XElement doElePhys = this.srcDTT.GetDoTypeElement(doTypeSrc);
            XElement doElemVirt = this.destDTT.GetDoTypeElement(doTypeDest);

            if (doElePhys != null && doElemVirt != null)
            {
                // MV and CMV types get their DAs directly; any other CDC is searched one level
                // down through its SDOs, and deeper SDO nesting is not visited.
                string cdc = (string)doElePhys.Attribute("cdc");

                // Import the DAs if the CDC is a Measurement DO
                if (cdc.Equals("MV") || cdc.Equals("CMV"))
                {
                    if (addPhysicalDAs)
                    {
                        ImportMeasurementDAs(doElePhys, doElemVirt);
                    }
                    return;
                }
                else // else if the CDC is a Structure type check for the SDO if they correspond to MV or CMV update the DAs
                {
                    IEnumerable<XElement> sdoSelemsPhys = doElePhys.Elements(srcNameSpace + "SDO");

                    // Walks the virtual SDOs and pairs each with the physical SDO of the same
                    // name; the CDC tested is that of the virtual SDO's DOType, not the physical
                    // one.
                    foreach (XElement sdoElementVirt in doElemVirt.Elements(destNameSpace + "SDO"))
                    {
                        string typeAttr = (string)sdoElementVirt.Attribute("type");

                        // Virtual SDO types already imported are skipped, so a DOType shared by
                        // several SDOs is filled once.
                        if (!importedDOTypes.Contains(typeAttr))
                        {
                            string sdoName = (string)sdoElementVirt.Attribute("name");
                            XElement sdoElementPhys = sdoSelemsPhys.Where(x => (string)x.Attribute("name") == sdoName).SingleOrDefault();
                            if (sdoElementPhys != null)
                            {
                                XElement doTypeElement = this.destDTT.GetDoTypeElement(typeAttr);

                                string cdcAttr = (string)doTypeElement.Attribute("cdc");
                                if (cdcAttr.Equals("MV") || cdcAttr.Equals("CMV"))
                                {
                                    if (addPhysicalDAs)
                                    {
                                        ImportMeasurementDAs(this.srcDTT.GetDoTypeElement((string)sdoElementPhys.Attribute("type")), doTypeElement);
                                    }
                                }
                            }
                        }
                    }                    
                }
            }
        }

        public void ImportMeasurementDO(string lnTypeSrc, string doNameSrc, string lnTypeDest, string doNameDest)
        {
            // Example: with the destination DO typed T and T already in importedDOTypes, the
            // source LNodeType is never read; otherwise both type ids are resolved and passed on.
            // GetTypeAttrOfDO throws when an LNodeType or DO is missing.
            string destTypeAttr = this.destDTT.GetTypeAttrOfDO(lnTypeDest, doNameDest);

            if(!importedDOTypes.Contains(destTypeAttr))
            { 
                string srcTypeAttr = this.srcDTT.GetTypeAttrOfDO(lnTypeSrc, doNameSrc);

                ImportMeasurementDO(srcTypeAttr, destTypeAttr);
            }
        }
    }
}
