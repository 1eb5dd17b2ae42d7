/*
 * Maps parts of a physical IED's SCL-style XML (logical nodes, DOI/SDI/DAI instances and their
 * data type templates) into an output IED document, so that a virtual node ends up carrying copies
 * of the physical node's content. Every public mapping call reads `PhysXMLObj` and edits
 * `OutXMLObj`, which both live in the shared `cFPNData`. Each call creates fresh `cIedHelper`
 * wrappers to resolve element paths. Mapped output elements get an original-name Private and
 * `isMapped`/`mappedElementPath`/`currentElementPath` attributes, and their ancestors up to the LD
 * are marked `isChildrenMapped`. Later steps, such as rewriting a virtual-input list, find their
 * targets again through those same markers.
 */
using FPNDataTypes;
using FPNLib.Exceptions;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using FPNLib.Extensions;
using FPNLib.Helpers;

namespace FPNLib
{
	class cFPNMapper
	{
		/// <summary>
		/// Shared document holder: the physical source, the output target, an optional virtual
		/// document and the two namespaces. The output namespace is filled in lazily by several
		/// methods here the first time it is null.
		/// </summary>
		private cFPNData fpnData;
		/// <summary>
		/// Used only to reach its `cDTTMerger`, for importing measurement DOs and for the
		/// add-physical-DAs flag.
		/// </summary>
		private cFPNOutputIED outIED;
		/// <summary>
		/// Private, so code outside the class cannot build a mapper without data.
		/// </summary>
		private cFPNMapper()
		{

		}

		/// <summary>
		/// The `ref` parameter is only read here: the field keeps the object the caller passed, and
		/// reassigning the caller's variable afterwards does not reach this mapper.
		/// </summary>
		public cFPNMapper(cFPNData data, ref cFPNOutputIED oIED)
		{
			this.fpnData = data;
			this.outIED = oIED;
		}

		/// <summary>
		/// Maps a single DO: `nodeV` gives the output path and `nodeP` the physical one. An empty
		/// path throws `cFPNElementPathException`, and missing documents throw `cFPNDataException`.
		/// After the DO is copied, a physical LN marked as a virtual-input, ordered-run or
		/// analogue-input kind also gets its goose list Private rewritten.
		/// </summary>
		public void MapNode(cFPNMapNode nodeV, cFPNMapNode nodeP)
		{
			string virtElemPath = nodeV.ElementPath;
			string physElemPath = nodeP.ElementPath;

			if(!string.IsNullOrEmpty(virtElemPath) && !string.IsNullOrEmpty(physElemPath))
			{
				if(fpnData != null && fpnData.PhysXMLObj != null && fpnData.OutXMLObj != null)
				{
					// Get XLinq objects
					cIedHelper physIEDHelper = new cIedHelper(fpnData.PhysXMLObj);
					cIedHelper outIEDHelper = new cIedHelper(fpnData.OutXMLObj);

					XElement physLNElem = physIEDHelper.GetLNFromPath(physElemPath);
					XElement outLNElem = outIEDHelper.GetLNFromPath(virtElemPath);

					// `Single` throws unless the physical node has exactly one `cdc` attribute
					// entry, so a node without a CDC cannot be mapped here.
					var val = nodeP.Attributes.Where(x => x.Key == "cdc").Single();
					string strCdc = val.Value;

					SetMap(virtElemPath, physElemPath, strCdc);

					// The flag checks below build names from `OutIEDNameSpace`, so it has to be
					// resolved before they run.
					if(fpnData.OutIEDNameSpace == null)
					{
						fpnData.OutIEDNameSpace = cIedHelper.GetNameSpace(fpnData.OutXMLObj);
					}

					// All three flag methods read the same first bindable Private, so at most one
					// of them can be true. The order only fixes which list name is used.
					string goosePrivateElemName = string.Empty;
					if(GetVIPNameFlag(physLNElem))
					{
						goosePrivateElemName = "VIP-Name";
					}
					else if(GetOrdRunNameFlag(physLNElem))
					{
						goosePrivateElemName = "OrdRun-Name";
					}
					else if (GetAnInNameFlag(physLNElem))
                    {
						goosePrivateElemName = "AnIn-Name";
					}

					if(!string.IsNullOrEmpty(goosePrivateElemName))
					{
						// Counts output LNs that have a bindable Private and also a Private of the
						// chosen list type. Zero means the output document has no such list yet.
						int cnt = fpnData.OutXMLObj.Descendants(fpnData.OutIEDNameSpace + "LN").
							Where(x => x.Descendants(fpnData.OutIEDNameSpace + "Private").
							Where(y => y.Attribute("type").Value == "FennoZa-BindableType").Any()).
							Where(x => x.Descendants(fpnData.OutIEDNameSpace + "Private").
							Where(p => p.Attribute("type").Value == goosePrivateElemName).Count() > 0).Count();

						// The goose Private types are copied from the physical LN only when no
						// output LN holds the list yet, so a second DO mapped into the same kind
						// of LN reuses the existing list.
						if(cnt == 0)
						{
							cIedHelper.CopyGoosePrivateTypes(physLNElem, outLNElem);
						}

						// Must run after `SetMap`, because `MappingVirtualInputsDOs` finds the DOI
						// through the `mappedElementPath` attribute that `SetMap` writes.
						MappingVirtualInputsDOs(outLNElem, virtElemPath, fpnData.OutXMLObj, goosePrivateElemName, physElemPath);
					}
				}
				else
				{
					throw new cFPNDataException("FPN data is not initialized correctly.");
				}
			}
			else
			{
				throw new cFPNElementPathException("Invalid element path.");
			}
		}

		/// <summary>
		/// Copies or creates the output DO, then stamps it with the mapping attributes and marks
		/// its ancestors.
		/// </summary>
		private void SetMap(string virtElemPath, string physElemPath, string cdc)
		{
			XElement retElem = MapDOs(virtElemPath, physElemPath, cdc);

			// SetMappingInformation
			SetMappingInformation(physElemPath, virtElemPath, retElem);
		}

		/// <summary>
		/// True only when the first "FennoZa-BindableType" Private under the LN has the value
		/// "OrdRun". Any later Privates of that type are ignored.
		/// </summary>
		private bool GetOrdRunNameFlag(XElement physLNElem)
		{
			bool flag = false;
			XElement privateElem = physLNElem.Descendants(fpnData.OutIEDNameSpace + "Private").Where(x => x.Attribute("type").Value == "FennoZa-BindableType").FirstOrDefault();

			if(privateElem != null && privateElem.Value == "OrdRun")
			{
				flag = true;
			}

			return flag;
		}

		/// <summary>
		/// Same test as `GetOrdRunNameFlag`, but for the value "VI"; a physical LN without a
		/// bindable Private gives false.
		/// </summary>
		private bool GetVIPNameFlag(XElement physLNElem)
		{
			bool flag = false;
			XElement privateElem = physLNElem.Descendants(fpnData.OutIEDNameSpace + "Private").Where(x => x.Attribute("type").Value == "FennoZa-BindableType").FirstOrDefault();

			if (privateElem != null && privateElem.Value == "VI")
			{
				flag = true;
			}

			return flag;
		}

		/// <summary>
		/// Same test for the value "ANI", which selects the analogue-input list and the "AnIn"
		/// prefix further down.
		/// </summary>
		private bool GetAnInNameFlag(XElement physLNElem)
        {
			bool flag = false;
			XElement privateElem = physLNElem.Descendants(fpnData.OutIEDNameSpace + "Private").Where(x => x.Attribute("type").Value == "FennoZa-BindableType").FirstOrDefault();

			if (privateElem != null && privateElem.Value == "ANI")
            {
				flag = true;
            }

			return flag;
		}

		/// <summary>
		/// Makes sure an element exists at `virtElemPath` in the output document and returns it. If
		/// the physical element exists, it is cloned (creating an SDI wrapper if needed) and its
		/// DAIs and configurable attributes are merged in. If it does not exist, an empty DOI is
		/// created. Either way an original-name Private is added.
		/// </summary>
		private XElement MapDOs(string virtElemPath, string physElemPath, string cdc)
		{
			cIedHelper physIEDHelper = new cIedHelper(fpnData.PhysXMLObj);
			cIedHelper outIEDHelper = new cIedHelper(fpnData.OutXMLObj);

			XElement outElem = outIEDHelper.GetElementFromPath(virtElemPath);
			XElement physElem = physIEDHelper.GetElementFromPath(physElemPath);
			// Paths are split on '/'. For "A/B/C/D", index 2 gives the instance "C" and the last
			// segment gives "D". A path with fewer than three segments throws here.
			string[] physPathSeparated = physElemPath.Split("/".ToCharArray());
			string[] virtPathSeparated = virtElemPath.Split("/".ToCharArray());

			
			XElement outLNElem = outIEDHelper.GetLNFromPath(virtElemPath);
			XElement physLNElem = physIEDHelper.GetLNFromPath(physElemPath);
			string physInst = physPathSeparated[2];
			string virtInst = virtPathSeparated[2];
			// <DOI name="SPCSO1">
			string targetStructObjName = physPathSeparated[physPathSeparated.Length - 1];


			// Only DOIs, not SDIs, trigger the measurement import, and only when a merger exists
			// and the CDC counts as a measurement one.
			if (physElem != null && physElem.Name.LocalName == "DOI")
			{
				cDTTMerger dttMerger = outIED.GetDttMerger();

				if(dttMerger != null)
				{
					if (dttMerger.IsMeasurementDO(cdc))
					{
						dttMerger.ImportMeasurementDO((string)physLNElem.Attribute("lnType"), physInst, (string)outLNElem.Attribute("lnType"), virtInst);
					}
				}
			}

			// The original path has the form "ldInst/LNname" and is recorded on the output element
			// below.
			string doOriPath;
			doOriPath = GetOriPathDO(physLNElem);
			
			
			if (physElem != null)
			{
				XElement mappedElem;
				// When the output element is missing, it is built from a copy of the physical one
				// and renamed to the last segment of the virtual path.
				if (outElem == null) // no instance in the logical device
				{
					XElement isrElem = null;
					if (physElem.Name.LocalName == "SDI")
					{
						// For an SDI, the wrapper is the parent path on the output side. "A/B/C/D"
						// yields "A/B/C".
						string flagMapAlrSDIPath = virtElemPath.Substring(0, virtElemPath.LastIndexOf("/"));
						isrElem = outIEDHelper.GetElementFromPath(flagMapAlrSDIPath);

						// There is no wrapper on the output side yet, so a detached copy of the
						// physical parent is used. Its children are stripped and it is renamed to
						// the virtual instance.
						if (isrElem == null)
						{
							isrElem = new XElement(physElem.Parent);
							isrElem.Elements().Remove();
							isrElem.Attribute("name").Value = virtInst;
						}
					}
					mappedElem = new XElement(physElem);
					mappedElem.Attribute("name").Value = virtPathSeparated[virtPathSeparated.Length - 1];
					
					XElement targerLN;

					// A full copy, children included, goes into the wrapper or straight into the
					// LN. If the wrapper is new, this happens before the wrapper itself is
					// attached at the next step, so the wrapper's copy already contains the new
					// element.
					AddNewElemInstance(new XElement(mappedElem), isrElem ?? outLNElem);
					
					// With no wrapper, the local copy's children are dropped because it is only
					// used from here on for its element name and `name` attribute.
					if (isrElem == null)
					{
						mappedElem.Elements().Remove();
						targerLN = outLNElem;
					}
					else
					{
						// A parent-less wrapper is still the detached copy from above. It is
						// copied into the LN, and the attached copy is looked up by local name and
						// `name`, because the detached one is no longer the one in the tree.
						if (isrElem.Parent == null)
						{
							AddNewElemInstance(new XElement(isrElem), outLNElem);
						}
						targerLN = outLNElem.Descendants(outLNElem.Name.Namespace + isrElem.Name.LocalName).FirstOrDefault(x => x.Attribute("name").Value.Equals(isrElem.Attribute("name").Value));
					}

					// Finds the newly inserted element inside the target (the LN or the SDI
					// wrapper) so that the rest of the method works on the attached node.
					outElem = targerLN.Descendants(targerLN.Name.Namespace + mappedElem.Name.LocalName).
						Where(x => x.Attribute("name").Value.Equals(mappedElem.Attribute("name").Value)).FirstOrDefault();
				}
				// For an SDI, the recorded name is qualified with the instance. With physInst "C"
				// and last segment "D", it becomes "C.D".
				if (physElem.Name.LocalName == "SDI")
				{
					targetStructObjName = $"{physInst}.{targetStructObjName}";
				}
				AddOriginalPN(outElem, targetStructObjName, doOriPath);
				// Copy DAI & attributes
				MapDAI(physElem, outElem, outLNElem);
				cIedHelper.CopyFennozaConfigurableAttributes(physElem, outElem, physIEDHelper, outIEDHelper);
			}
			else
			{
				// With no physical element, an empty DOI named after the virtual instance segment
				// is inserted so that the original-name Private still has an owner.
				if (outElem == null) // no instance in the logical device
				{
					XElement mappedElem = new XElement(outLNElem.Name.Namespace + "DOI");
					mappedElem.SetAttributeValue("name", virtInst);

					AddNewElemInstance(new XElement(mappedElem), outLNElem);
					outElem = outLNElem.Descendants(outLNElem.Name.Namespace + "DOI").Where(x => x.Attribute("name").Value.Equals(mappedElem.Attribute("name").Value)).FirstOrDefault();
				}
				// This branch can return an existing SDI, and its recorded name gets the same
				// instance prefix.
				if (outElem.Name.LocalName == "SDI")
				{
					targetStructObjName = $"{physInst}.{targetStructObjName}";
				}
				AddOriginalPN(outElem, targetStructObjName, doOriPath);
			}

			return outElem;
		}

		/// <summary>
		/// Only checks, and changes nothing. It throws `cFPNDataException` when the physical LN is
		/// of the virtual-input kind and the output LN already holds exactly one ordered-run list
		/// Private, or the reverse. Empty paths or missing documents make it return without any
		/// check.
		/// </summary>
		public void LNMapNode(cFPNMapNode nodeV, cFPNMapNode nodeP)
		{
			string virtElemPath = nodeV.ElementPath;
			string physElemPath = nodeP.ElementPath;

			if (!string.IsNullOrEmpty(virtElemPath) && !string.IsNullOrEmpty(physElemPath) &&
				fpnData != null && fpnData.PhysXMLObj != null && fpnData.OutXMLObj != null)
			{
				// Get XLinq objects
				cIedHelper physIEDHelper = new cIedHelper(fpnData.PhysXMLObj);
				cIedHelper outIEDHelper = new cIedHelper(fpnData.OutXMLObj);

				XElement physLNElem = physIEDHelper.GetLNFromPath(physElemPath);
				XElement outLNElem = outIEDHelper.GetLNFromPath(virtElemPath);

				if (outLNElem != null && physLNElem != null)
				{
					// A count of two or more, or of zero, does not throw; only exactly one
					// conflicting Private does.
					if (GetVIPNameFlag(physLNElem)) 
					{ 
						int cnt = outLNElem.Descendants(fpnData.OutIEDNameSpace + "Private").
							Where(x => x.Attribute("type").Value == "OrdRun-Name").Count();
						
						if (cnt == 1)
						{
							throw new cFPNDataException("FPN data is not initialized correctly.");
						}
					}
					else if (GetOrdRunNameFlag(physLNElem)) 
					{ 
						int cnt = outLNElem.Descendants(fpnData.OutIEDNameSpace + "Private").
							Where(x => x.Attribute("type").Value == "VIP-Name").Count();

						if (cnt == 1)
						{
							throw new cFPNDataException("FPN data is not initialized correctly.");
						}
					}
				}
				else
				{
					throw new cFPNElementPathException("Invalid element path.");
				}
			}
		}

		/// <summary>
		/// Maps a whole LN: first it copies missing LLN0 type definitions, then the LN's attributes
		/// and Privates, then each DO pair in `doiMapList`. Each key is a DO name under the virtual
		/// path and each value a DO name under the physical path.
		/// </summary>
		public void MapNode(cFPNMapNode nodeV, cFPNMapNode nodeP, List<KeyValuePair<string, string>> doiMapList)
		{
			string virtElemPath = nodeV.ElementPath;
			string physElemPath = nodeP.ElementPath;

			if (!string.IsNullOrEmpty(virtElemPath) && !string.IsNullOrEmpty(physElemPath))
			{
				if (fpnData != null && fpnData.PhysXMLObj != null && fpnData.OutXMLObj != null)
				{
					// Get XLinq objects
					cIedHelper physIEDHelper = new cIedHelper(fpnData.PhysXMLObj);
					cIedHelper outIEDHelper = new cIedHelper(fpnData.OutXMLObj);

					XElement physLNElem = physIEDHelper.GetLNFromPath(physElemPath);
					XElement outLNElem = outIEDHelper.GetLNFromPath(virtElemPath);

					// This Private is looked up in the physical namespace. Its absence skips the
					// template merge entirely, but LN mapping continues.
					XElement privateConfigurableAttrTag = physLNElem.Descendants(fpnData.PhysIEDNameSpace + "Private").
						Where(p => p.Attribute("type").Value == "FennoZa-ConfigurableAttributes").
						FirstOrDefault();

					if (privateConfigurableAttrTag != null)
					{
						var configurableAttributeValue = privateConfigurableAttrTag.Value;
						// Entries are comma-separated and only the part before the first dot is
						// kept. "Mod.ctlModel,Beh.stVal" yields the DO names "Mod" and "Beh".
						var FCDOListString = configurableAttributeValue.Split(',');

						var FCList = new List<String>();

						foreach(var doi in FCDOListString)
						{
							var splitDOI = doi.Split('.');
							FCList.Add(splitDOI.First());
						}

						var physical_DataTypeTemplates = physIEDHelper.GetDataTypeTemplates();

						var Output_DataTypeTemplates = outIEDHelper.GetDataTypeTemplates();

						XElement PhysicalLNdoTypeAdd = null;

						XElement OutputDataTypes = null;

						var Physical_DataTypeTemplates = physical_DataTypeTemplates.Nodes();
						var Output_DataTypeTemplates_Nodes = Output_DataTypeTemplates.Nodes();

						// The template merge only happens for LLN0. Each document's LNodeType is
						// the LLN0 template whose id equals the LN's `lnType`.
						if (physLNElem.Attribute("lnClass").Value == "LLN0")
						{
							foreach (XElement PhysicalLNdoType in Physical_DataTypeTemplates)
							{
								if (PhysicalLNdoType.Attribute("lnClass").Value == "LLN0" && PhysicalLNdoType.Attribute("id").Value == physLNElem.Attribute("lnType").Value)
								{
									PhysicalLNdoTypeAdd = PhysicalLNdoType;
									break;
								}
							}

							foreach (XElement LNOut in Output_DataTypeTemplates_Nodes)
							{
								if (LNOut.Attribute("lnClass").Value == "LLN0" && LNOut.Attribute("id").Value == outLNElem.Attribute("lnType").Value)
								{
									OutputDataTypes = LNOut;
									break;
								}
							}

							bool flag = false;
							XElement physicalDOType = null;

							// For each named child (DO) of the physical LLN0 type, `flag` records
							// whether the output type has a child with the same name, and
							// `physicalDOType` holds that output child.
							if (PhysicalLNdoTypeAdd != null && OutputDataTypes != null)
							{
								foreach (XElement PhysicalDataTypeNodes in PhysicalLNdoTypeAdd.Nodes().Where((x) => ((x as XElement).Attribute("name") != null)))
								{
									foreach (XElement OutputDataTypeNodes in OutputDataTypes.Nodes().Where((x) => ((x as XElement).Attribute("name") != null)))
									{
										if (PhysicalDataTypeNodes.Attribute("name").Value == OutputDataTypeNodes.Attribute("name").Value)
										{
											physicalDOType = OutputDataTypeNodes;
											flag = true;
											break;
										}
									}
									// A DO that the output lacks is added only if the configurable
									// list names it, along with every type it references that the
									// output does not have yet.
									if (!flag)
									{
										if (FCList.Contains(PhysicalDataTypeNodes.Attribute("name").Value))
										{
											// Adding an element that already has a parent stores a
											// copy in LINQ to XML, so the physical template stays
											// unchanged.
											OutputDataTypes.Add(PhysicalDataTypeNodes);
											AddAllType(PhysicalDataTypeNodes, Physical_DataTypeTemplates, Output_DataTypeTemplates_Nodes, Output_DataTypeTemplates);
										}
									}
									else
									{
										// When the DO exists on both sides, its physical DOType
										// and its output DOType are looked up by id, and any child
										// missing by name in the output DOType is copied in.
										XElement PhysicalDataTypeTag = null;
										XElement OutputDataTypeTag = null;

										if (FCList.Contains(PhysicalDataTypeNodes.Attribute("name").Value))
										{
											bool flagChildren = false;
											foreach (XElement PhysicalNode in Physical_DataTypeTemplates)
											{
												if (PhysicalNode.Attribute("id").Value == PhysicalDataTypeNodes.Attribute("type").Value)
												{
													PhysicalDataTypeTag = PhysicalNode;
												}
											}
											foreach (XElement OutputNode in Output_DataTypeTemplates_Nodes)
											{
												if (OutputNode.Attribute("id").Value == physicalDOType.Attribute("type").Value)
												{
													OutputDataTypeTag = OutputNode;
												}
											}

											{
												// `flagChildren` is reset after each physical child
												// that matched. A child without a match is appended
												// along with the types it references.
												foreach (XElement PhysicalChild in PhysicalDataTypeTag.Nodes())
												{
													foreach (var OutputChild in OutputDataTypeTag.Nodes())
													{
														if (((XElement)OutputChild).Attribute("name").Value == PhysicalChild.Attribute("name").Value)
														{
															flagChildren = true;
															break;
														}
													}
													if (!flagChildren)
													{
														OutputDataTypeTag.Add(PhysicalChild);
														AddAllType(PhysicalChild, Physical_DataTypeTemplates, Output_DataTypeTemplates_Nodes, Output_DataTypeTemplates);
													}
													else
													{
														flagChildren = false;
													}
												}
											}
										}
									}
									// Reset so the next physical DO starts unmatched.
									flag = false;
								}
							}
						}
					}

					
					if (fpnData.OutIEDNameSpace == null)
					{
						fpnData.OutIEDNameSpace = cIedHelper.GetNameSpace(fpnData.OutXMLObj);
					}

					if (physLNElem != null && outLNElem != null)
					{
						MapLN(physLNElem, outLNElem, virtElemPath, physElemPath, fpnData.OutIEDNameSpace);
					}
					else
					{
						throw new cFPNElementPathException("Invalid element path.");
					}

					// A null or empty list maps only the LN itself.
					if (doiMapList != null && doiMapList.Count > 0)
					{
						foreach (KeyValuePair<string, string> kvp in doiMapList)
						{
							// The CDC comes from the physical child node named by the pair's
							// value. `Single` throws if that child or its `cdc` entry is missing
							// or appears more than once.
							string cdc = nodeP.ChildNodes.Where(x => x.Name == kvp.Value).Single().Attributes.
								Where(x => x.Key == "cdc").Single().Value;

							// With the virtual path "V/L" and the pair ("Ind1", "SPCSO1"), the
							// paths become "V/L/Ind1" and "V/L/SPCSO1" on the physical side with
							// its own prefix.
							string vPath = virtElemPath + "/" + kvp.Key;
							string pPath = physElemPath + "/" + kvp.Value;

							XElement retElem = MapDOs(vPath, pPath, cdc); 
							
							// SetMappingInformation
							SetMappingInformation(pPath, vPath, retElem);

							// Runs after `MapDOs`, so the output DO exists before its Private
							// types are copied onto it.
							cIedHelper.CopyAllPrivateTypes_doi(physLNElem, outLNElem, vPath, pPath);
						}
					}
					
				}
				else
				{
					throw new cFPNDataException("FPN data is not initialized correctly.");
				}
			}
			else
			{
				throw new cFPNElementPathException("Invalid element path.");
			}
		}

		/// <summary>
		/// Copies into the output templates the type that `PhysicalDataType_Add` references through
		/// its `type` attribute, unless an output template already has that id. It then recurses
		/// into the copied type's children so that nested types follow. Elements without `type` add
		/// nothing.
		/// </summary>
		private void AddAllType(XElement PhysicalDataType_Add, IEnumerable<XNode> Physical_DataTypeTemplates, IEnumerable<XNode> Output_DataTypeTemplates, XElement OutputDataTypes)
        {
			bool flag = false;
			if (PhysicalDataType_Add.Attribute("type") != null)
			{
				foreach (XElement x in Physical_DataTypeTemplates)
				{
					if (x.Attribute("id").Value == PhysicalDataType_Add.Attribute("type").Value)
					{
						foreach (var outValue in Output_DataTypeTemplates)
						{
							if (((XElement)outValue).Attribute("id").Value == x.Attribute("id").Value)
							{
								flag = true;
							}
						}
						
						// The new type is inserted right after the first output template that has
						// the same element name (for example the first existing DAType), which
						// keeps templates of one kind together.
						if (!flag)
						{
							var lNodeTypeIndex = OutputDataTypes.FirstNode;
							for (; XElement.Parse(lNodeTypeIndex.ToString()).Name != x.Name; lNodeTypeIndex = lNodeTypeIndex.NextNode)
							{
								
							}
							lNodeTypeIndex.AddAfterSelf(x);
							foreach (XElement y in x.Nodes())
							{
								AddAllType(y, Physical_DataTypeTemplates, Output_DataTypeTemplates, OutputDataTypes);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Returns null for a null LN. Otherwise it returns a lazily evaluated sequence of every
		/// DOI under the LN, nested ones included.
		/// </summary>
		private IEnumerable<XElement> GetDOIList(XElement outLNElem)
		{
			if(fpnData.OutIEDNameSpace == null)
			{
				fpnData.OutIEDNameSpace = cIedHelper.GetNameSpace(fpnData.OutXMLObj);
			}

			IEnumerable<XElement> retList = null;

			if(outLNElem != null)
			{
				retList = outLNElem.Descendants(fpnData.OutIEDNameSpace + "DOI");
			}

			return retList;
		}

		private void MappingVirtualInputsLNs(XElement x, string virtElemPath, XDocument OutXMLObjTmp, string strVIPValue, string mappedElementPath)
		{
			if(fpnData.OutIEDNameSpace == null)
			{
				fpnData.OutIEDNameSpace = cIedHelper.GetNameSpace(fpnData.OutXMLObj);
			}

			XElement Private = null;
			Private = OutXMLObjTmp.Descendants(fpnData.OutIEDNameSpace + "Private").
					Where(p => p.Attribute("type").Value == strVIPValue).FirstOrDefault();
			string[] arrValue = Private.Value.Split(',');

			string[] virtPathSeparated = virtElemPath.Split(new char[] { '/' });
			string myIedName = virtPathSeparated[1].Replace(":", "");

			XElement originalPNValues = x.Descendants(fpnData.OutIEDNameSpace + "Private").FirstOrDefault();

			if(originalPNValues != null)
            {
				XNamespace customNameSpace = "http://www.zallanex-electric.com/FennoZa/XMLSchema";
				XElement oriPN = originalPNValues.Elements(customNameSpace + "OriginalPN").FirstOrDefault();

				if (oriPN.Attribute("oriName").Value.StartsWith("Ind")) // "IndX" or "IndXSXS"
				{
					int lotoal = arrValue.Length;
					for (int i = 0; i < lotoal - 1; i++)
					{
						if (arrValue[i].Trim().Split('.')[0] == oriPN.Attribute("oriName").Value)
						{
							string fullPath = MyExtensions.FullyQualifiedName(arrValue[i], myIedName, x.Attribute("name").Value, virtPathSeparated[0]);
							arrValue[i] = fullPath;
						}
					}
				}
			}

			Private.SetValue(ConvertStringArrayToStringJoin(arrValue));
		}

		/// <summary>
		/// Rewrites a comma-separated list kept in the first output Private whose type is
		/// `strVIPValue`. Each entry whose first dot-separated token equals a mapped DOI's original
		/// name is replaced by the result of `FullyQualifiedName`. The list is written back even if
		/// no entry matched.
		/// </summary>
		private void MappingVirtualInputsDOs(XElement outLNElem, string virtElemPath, XDocument OutXMLObjTmp, string strVIPValue, string mappedElementPath)
		{
			if(fpnData.OutIEDNameSpace == null)
			{
				fpnData.OutIEDNameSpace = cIedHelper.GetNameSpace(fpnData.OutXMLObj);
			}

			XElement Private = null;
			Private = OutXMLObjTmp.Descendants(fpnData.OutIEDNameSpace + "Private").
					Where(p => p.Attribute("type").Value == strVIPValue).FirstOrDefault();
			string[] arrValue = Private.Value.Split(',');

			// The IED name is the second path segment with colons removed, so "P/IED1:/LD/LN"
			// gives "IED1" and the parent path "P/IED1".
			string[] virtPathSeparated = virtElemPath.Split(new char[] { '/' });
			string myIedName = virtPathSeparated[1].Replace(":", "");

			string myDOIPathToParent = string.Format("{0}/{1}", virtPathSeparated[0], myIedName);

			IEnumerable<XElement> doList = GetDOIList(outLNElem);
			string mapType;
            // The analogue-input list matches original names beginning with "AnIn". The
            // virtual-input and ordered-run lists both match names beginning with "Ind".
            if(strVIPValue == "AnIn-Name")
            {
				mapType = "AnIn";
            }
            else
            {
				mapType = "Ind";
			}

			if(doList != null)
			{
				foreach(XElement doElem in doList)
				{
					// Only DOIs stamped by `SetMappingInformation` with this physical path count,
					// so this must run after the DO has been mapped.
					if(doElem.Attribute("mappedElementPath") != null && doElem.Attribute("mappedElementPath").Value == mappedElementPath)
					{
						// Taking the first Private works because `AddOriginalPN` inserts the
						// original-name Private as the first child.
						XElement originalPNValues = doElem.Descendants(fpnData.OutIEDNameSpace + "Private").FirstOrDefault();

						if (originalPNValues != null)
						{
							XNamespace customNameSpace = "http://www.zallanex-electric.com/FennoZa/XMLSchema";
							XElement oriPN = originalPNValues.Elements(customNameSpace + "OriginalPN").FirstOrDefault();

							if (oriPN.Attribute("oriName").Value.StartsWith(mapType)) // "IndX" or "IndXSXS"
							{
								int lotoal = arrValue.Length;
								for (int i = 0; i < lotoal - 1; i++)
								{
									if (arrValue[i].Trim().Split('.')[0] == oriPN.Attribute("oriName").Value)
									{
										string fullPath;
										// When the recorded original path equals "first
										// segment/IED name", the entry is qualified with empty IED
										// and prefix arguments; otherwise both are passed.
										if (oriPN.Attribute("oriPath").Value == myDOIPathToParent)
                                        {
											fullPath = MyExtensions.FullyQualifiedName(arrValue[i], String.Empty, doElem.Attribute("name").Value, String.Empty);
										}
										else
                                        {
											fullPath = MyExtensions.FullyQualifiedName(arrValue[i], myIedName, doElem.Attribute("name").Value, virtPathSeparated[0]);
										}
										
										arrValue[i] = fullPath;
									}
								}
							}
						}
					}
				}
				// Commas are put back between entries, so an unchanged list round-trips to the
				// same text.
				Private.SetValue(ConvertStringArrayToStringJoin(arrValue));
			}	
		}

		private static string ConvertStringArrayToStringJoin(string[] array)
		{
			return string.Join(",",array);
		}

		/// <summary>
		/// Copies the physical LN's non-identity attributes and its Privates onto the output LN,
		/// then records the original name and path and marks the LN as mapped.
		/// </summary>
		private static void MapLN(XElement physLNElem, XElement outLNElem, string virtElemPath, string physElemPath, XNamespace outNamespase)
		{
			string targetStructObjName = cIedHelper.GetLNodeName(physLNElem);
			string oriPath = GetOriPathLN(physLNElem);
			// Copy attributes
			CopyLNAttributes(physLNElem, outLNElem);
			List<XElement> privateElem = cIedHelper.GetAllPrivateElements(physLNElem);
			bool gOOSEMeasureDaiFlag = false;
			
			// A Private whose text contains ".units.multiplier" or ".db" marks the LN as a
			// measurement one, which switches to the measurement-aware Private copy. The first hit
			// is enough.
			if (privateElem != null && privateElem.Count() > 0)
			{
				// Get all the Private(s) & Check Goose Measurement
				foreach(var pE in privateElem)
				{
					if (pE.Value.Contains(".units.multiplier") || pE.Value.Contains(".db"))
					{
						gOOSEMeasureDaiFlag = true;
						break;
					}
				}
			}
			// If gOOSEMeasureDaiFlag is true
			if (gOOSEMeasureDaiFlag)
			{
				cIedHelper.CopyAllPrivateTypes_Meas(physLNElem, outLNElem, virtElemPath, physElemPath);
			}
			else
			{
				cIedHelper.CopyAllPrivateTypes(physLNElem, outLNElem, null);
			}
			
			AddOriginalPN(outLNElem, targetStructObjName, oriPath);
			SetMappingInformation(physElemPath, virtElemPath, outLNElem);
		}

		private static void CopyLNAttributes(XElement physElem, XElement outElem)
		{
			// `prefix`, `inst`, `lnClass` and `lnType` are never copied, so the output LN keeps
			// its own identity and type. Every other attribute overwrites or adds.
			IEnumerable<XAttribute> physAttribs = physElem.Attributes().Where(x => x.Name.LocalName != "prefix" && x.Name.LocalName != "inst" && x.Name.LocalName != "lnClass" && x.Name.LocalName != "lnType");

			if(physAttribs != null && physAttribs.Count() > 0)
			{
				IEnumerable<XAttribute> outputAttribs = outElem.Attributes();

				foreach (XAttribute attrib in physAttribs)
				{
					if (!outputAttribs.Any(x => x.Name.LocalName == attrib.Name.LocalName))
					{
						outElem.Add(new XAttribute(attrib));
					}
					else
					{
						outElem.Attribute(attrib.Name.LocalName).Value = attrib.Value;
					}
				}
			}
		}

		/// <summary>
		/// Each call inserts one more Private holding an `OriginalPN` element, which has `oriName`
		/// and `oriPath` attributes in the custom namespace. Mapping the same element twice
		/// therefore leaves two such Privates, and the newest is first.
		/// </summary>
		private static void AddOriginalPN(XElement Elem, string oriNameSrc, string oriPathSrc)
		{
			XNamespace customNameSpace = "http://www.zallanex-electric.com/FennoZa/XMLSchema";

			XElement priavtelem = new XElement(Elem.Name.Namespace + "Private");
			priavtelem.Add(new XAttribute("type", "JaldeMex-FennoZa-OriginalPN")); ;

			XElement oriNamePNElem = new XElement(customNameSpace + "OriginalPN");
			oriNamePNElem.Add(new XAttribute(XNamespace.Xmlns + "FennoZa", customNameSpace));
			oriNamePNElem.Add(new XAttribute("oriName", oriNameSrc));
			oriNamePNElem.Add(new XAttribute("oriPath", oriPathSrc));

			priavtelem.Add(oriNamePNElem);

			// `AddFirst` places it ahead of existing children, and later lookups that read the
			// first Private rely on that.
			Elem.AddFirst(priavtelem);
		}

		/// <summary>
		/// Inserts a non-DOI element at the end of the parent. A DOI whose name already exists has
		/// its children merged into the existing DOI.
		/// </summary>
		private static void AddNewElemInstance(XElement mappedElem, XElement parentElem)
		{
			if (mappedElem.Name.LocalName == "DOI")
			{
				if (mappedElem.Attribute("name") != null)
				{
					var name = mappedElem.Attribute("name").Value;
					var allDOI = parentElem.Elements(parentElem.Name.Namespace + "DOI").
						Where(x => x.Attribute("name") != null && x.Attribute("name").Value == name).ToArray();

					if (allDOI != null)
					{
						var targetDOI = allDOI.FirstOrDefault();

						if(targetDOI != null)
                        {
							targetDOI.Add(mappedElem.Elements());
							return;
                        }
					}
				}
				// A new DOI goes after the last existing DOI.
				var lastDOI = parentElem.Elements(parentElem.Name.Namespace + "DOI").LastOrDefault();

				if (lastDOI != null)
				{
					lastDOI.AddAfterSelf(mappedElem);
					return;
				}

				// With no DOI present, the list is searched from the end: after the last
				// LogControl, else the last ReportControl, else the last DataSet, else appended.
				var secOrder = new List<string>() { "DataSet", "ReportControl", "LogControl" };
				XElement tmp = null;

				for (int i = secOrder.Count() - 1; i >= 0; --i)
				{
					tmp = parentElem.Elements(parentElem.Name.Namespace + secOrder[i]).LastOrDefault();

					if (tmp != null)
					{
						break;
					}
				}

				if (tmp != null)
				{
					tmp.AddAfterSelf(mappedElem);
					return;
				}

				parentElem.Add(mappedElem);
				return;
			}

			parentElem.Add(mappedElem);
		}

		/// <summary>
		/// Concatenates the LD's `inst` and the LN name, for example "LD0/XCBR1". A missing `inst`
		/// gives "/XCBR1".
		/// </summary>
		private static string GetOriPathDO(XElement lnElem)
		{
			XElement logicalDeviceElem = lnElem.Parent;
			return string.Concat(logicalDeviceElem.Attribute("inst")?.Value ?? string.Empty, '/', cIedHelper.GetLNodeName(lnElem));
		}

		/// <summary>
		/// Gives the LD's `inst`, or an empty string when there is none.
		/// </summary>
		private static string GetOriPathLN(XElement lnElem)
        {
			XElement logicalDeviceElem = lnElem.Parent;
			if (logicalDeviceElem.Attribute("inst") == null) { return string.Empty; }
			return logicalDeviceElem.Attribute("inst").Value;
		}

		/// <summary>
		/// Stamps the output element with the three mapping attributes and then walks up its
		/// ancestors, setting `isChildrenMapped` on each. The LD element itself is marked before
		/// the walk stops.
		/// </summary>
		private static void SetMappingInformation(string physNodePath, string outNodePath, XElement outputElem)
		{
			// isMapped
			if (outputElem.Attribute("isMapped") == null)
			{
				outputElem.Add(new XAttribute("isMapped", "true"));
			}
			else
			{
				outputElem.Attribute("isMapped").Value = "true";
			}

			// mappedElementPath
			if (outputElem.Attribute("mappedElementPath") == null)
			{
				outputElem.Add(new XAttribute("mappedElementPath", physNodePath));
			}
			else
			{
				outputElem.Attribute("mappedElementPath").Value = physNodePath;
			}

			// currentElementPath
			if (outputElem.Attribute("currentElementPath") == null)
			{
				outputElem.Add(new XAttribute("currentElementPath", outNodePath));
			}
			else
			{
				outputElem.Attribute("currentElementPath").Value = outNodePath;
			}

			// isChildrenMapped
			bool flag = true;
			XElement parentElem = outputElem.Parent;

			while(flag)
			{
				if(parentElem.Name.LocalName.Equals(FPNDataTypes.FPNNodeType.LD.GetDescription()))
				{
					flag = false;
				}

				if (parentElem.Attribute("isChildrenMapped") == null)
				{
					parentElem.Add(new XAttribute("isChildrenMapped", "true"));
				}
				else
				{
					parentElem.Attribute("isChildrenMapped").Value = "true";
				}

				parentElem = parentElem.Parent;
			}
		}

		/// <summary>
		/// Copies each direct DAI/SDI child of the physical DOI that fits the output DO type into
		/// the output element, merging it with an existing one of the same name. Children whose
		/// names are not found in the output type tree are skipped without an error.
		/// </summary>
		private void MapDAI(XElement physDOIElem, XElement outDOIElem, XElement outLNElem)
		{
			// Load output LNOdeType DA's.
			List<cDATreeNode> outDADataTypeList = GetAllOutputDA(outLNElem.Attribute("lnType").Value);

			if (outDADataTypeList != null)
			{
				// Get all the DAI & SDI
				IEnumerable<XElement> daiElemList = physDOIElem.Elements().Where(x => x.Name.LocalName == "DAI" || x.Name.LocalName == "SDI");
				string doDaName = string.Empty;
				string doiName = outDOIElem.Attribute("name").Value;

				// For an output SDI, the DO is the parent and the SDI name is passed on as the DA
				// part when resolving the DO type.
				if (outDOIElem.Name.LocalName == "SDI")
				{
					doDaName = outDOIElem.Attribute("name").Value;
					doiName = outDOIElem.Parent.Attribute("name").Value;
				}
				
				cIedHelper iedHelper = new cIedHelper(fpnData.OutXMLObj);
				string doTypeName = iedHelper.GetDOTypeNameFromDOI(outLNElem.Attribute("lnType").Value, doiName, doDaName);

				// Each child starts its own one-entry work list, paired with the DO type id as the
				// expected parent type.
				foreach (XElement daiElem in daiElemList)
				{
					// 1.
					Dictionary<XElement, string> daiList = new Dictionary<XElement, string>();
					daiList.Add(daiElem, doTypeName);

					// 2.
					if (ValidateDAIInOutput(daiList, outDADataTypeList))
					{
						// If we are here, the DAI matches the DOType, if we have it, it will be because it is the same DA, so, we can merge them if we need
						XElement oldDAIElem = outDOIElem.Elements().Where(x => x.Name.LocalName == daiElem.Name.LocalName &&
										x.Attribute("name").Value == daiElem.Attribute("name").Value).FirstOrDefault();

						// If we dont have it yet, just add it
						if (oldDAIElem == null)
						{
							// 3.
							outDOIElem.Add(daiElem);
						}
						else
						{
							// An existing DAI of the same name is merged rather than replaced, so
							// values that are already in the output are kept.
							MergeElements(oldDAIElem, daiElem);
						}
					}

				}
			}
			else
			{
				throw new cFPNMapException("Error loading the DA list for the DAI mapping operation.");
			}
		}

		/// <summary>
		/// Matches children by their `name` attribute and recurses into matches. New children are
		/// appended, except Privates, which are put first. Unnamed children such as `Val` all match
		/// each other as "", so an existing value is kept: an output Val "3" merged with a physical
		/// Val "5" stays "3".
		/// </summary>
		private void MergeElements(XElement outDAIElem, XElement daiElem)
		{
			foreach (XElement x in daiElem.Elements())
			{
				string daiName = GetAttributeValue(x);
				XElement sameChild = outDAIElem.Elements().
						FirstOrDefault(child => GetAttributeValue(child) == daiName);

				if (sameChild != null)
				{
					MergeElements(sameChild, x);
				}
				else
				{
					if (x.Name.LocalName == "Private")
					{
						outDAIElem.AddFirst(x);
					}
					else
					{
						outDAIElem.Add(x);
					}
				}
			}
		}

		/// <summary>
		/// Gives an empty string for a null element or a missing `name`.
		/// </summary>
		private string GetAttributeValue(XElement elem)
		{
			if (elem != null)
			{
				XAttribute mergingAttr = elem.Attributes().
					FirstOrDefault(attr => attr.Name == "name");

				if (mergingAttr != null)
				{
					return mergingAttr.Value;
				}
			}

			return string.Empty;
		}

		/// <summary>
		/// Builds a flat list of every DA, SDO and BDA reachable from the LNodeType with this id.
		/// Each entry records its name, its owning type id and the type it points to. An unknown id
		/// gives an empty list.
		/// </summary>
		private List<cDATreeNode> GetAllOutputDA(string lnodeTypeName)
		{
			List<cDATreeNode> daDataTypeList = new List<cDATreeNode>();
			XElement lnodeType = fpnData.OutXMLObj.Descendants(fpnData.OutXMLObj.Root.Name.Namespace + "LNodeType").
								Where(x => x.Attribute("id").Value == lnodeTypeName).FirstOrDefault();

			if (lnodeType != null)
			{
				IEnumerable<XElement> doList = lnodeType.Elements(lnodeType.Name.Namespace + "DO");

				if (doList != null && doList.Count() > 0)
				{
					foreach (var doElem in doList)
					{
						string doTypeName = doElem.Attribute("type").Value;
						XElement doTypeElem = fpnData.OutXMLObj.Descendants(fpnData.OutXMLObj.Root.Name.Namespace + "DOType").Where(x => x.Attribute("id").Value == doTypeName).FirstOrDefault();

						if (doTypeElem != null)
						{
							GetOutputDAByDOType(new List<XElement> { doTypeElem }, daDataTypeList);
						}
					}
				}
			}

			return daDataTypeList;
		}

		// SDO, DA
		private void GetOutputDAByDOType(List<XElement> doTypeList, List<cDATreeNode> daList)
		{
			// Adds the DAs and SDOs of every DOType in the list, following each DA into its
			// DAType. The SDO types found are then handled together as the next level of
			// recursion.
			if (doTypeList != null && doTypeList.Count() > 0)
			{
				List<XElement> sdoList = new List<XElement>();

				foreach (XElement t in doTypeList)
				{
					foreach (var elem in t.Elements())
					{
						if (elem.Name.LocalName == "DA")
						{
							// DAs elements
							string attType = elem.Attribute("type") != null ? elem.Attribute("type").Value : null;
							cDATreeNode newNode = new cDATreeNode()
							{
								ID = elem.Attribute("name").Value,
								ChildrenType = attType,
								ParentType = t.Attribute("id").Value
							};
							daList.Add(newNode);

							if (!string.IsNullOrEmpty(attType))
							{
								//datype
								GetOutputBDAByDAType(new List<string>() { attType }, daList);
							}
						}
						else if (elem.Name.LocalName == "SDO")
						{
							// SDOs elements
							string typeAttValue = elem.Attribute("type") != null ? elem.Attribute("type").Value : null;
							cDATreeNode newNode = new cDATreeNode()
							{
								ID = elem.Attribute("name").Value,
								ChildrenType = typeAttValue,
								ParentType = t.Attribute("id").Value
							};
							daList.Add(newNode);

							if (!string.IsNullOrEmpty(typeAttValue))
							{
								XElement sdoType = fpnData.OutXMLObj.Descendants(fpnData.OutXMLObj.Root.Name.Namespace + "DOType").Where(x => x.Attribute("id").Value == elem.Attribute("type").Value).FirstOrDefault();
								if (sdoType != null)
								{
									sdoList.Add(sdoType);
								}
							}
						}
					}
				}

				if (sdoList.Count() > 0)
				{
					GetOutputDAByDOType(sdoList, daList);
				}
			}
		}

		// BDA
		private void GetOutputBDAByDAType(List<string> daTypeNameList, List<cDATreeNode> daList, List<string> doneTypeList = null)
		{
			List<string> bdaTypeList = new List<string>();
			// `doneTypeList` holds every DAType already visited, so a type referenced again,
			// including one that refers back to itself, is not walked twice and the recursion
			// ends.
			doneTypeList = doneTypeList ?? new List<string>();
			doneTypeList.AddRange(daTypeNameList);

			foreach (string daTypeName in daTypeNameList)
			{
				XElement daType = fpnData.OutXMLObj.Descendants(fpnData.OutXMLObj.Root.Name.Namespace + "DAType").
							Where(x => x.Attribute("id").Value == daTypeName).FirstOrDefault();

				if (daType != null)
				{
					IEnumerable<XElement> bdaList = daType.Elements(daType.Name.Namespace + "BDA");

					if (bdaList != null && bdaList.Count() > 0)
					{
						foreach (XElement elem in bdaList)
						{
							string typeAttValue = elem.Attribute("type") == null ? null : elem.Attribute("type").Value;
							daList.Add(new cDATreeNode { ID = elem.Attribute("name").Value, ParentType = daTypeName, ChildrenType = typeAttValue });

							if (!string.IsNullOrEmpty(typeAttValue))
							{
								if (typeAttValue != null && !bdaTypeList.Contains(elem.Attribute("type").Value) && !doneTypeList.Contains(typeAttValue))
								{
									bdaTypeList.Add(typeAttValue);
								}
							}
						}
					}
				}
			}

			if (bdaTypeList.Count() > 0)
			{
				GetOutputBDAByDAType(bdaTypeList, daList, doneTypeList);
			}
		}

		/// <summary>
		/// Checks the first entry's name under its expected parent type, then queues its children
		/// with the matched child type. A mismatch at any level of the recursion yields false.
		/// </summary>
		private bool ValidateDAIInOutput(Dictionary<XElement, string> daiElemList, List<cDATreeNode> outDADataTypeList)
		{
			if (daiElemList.Count() > 0)
			{
				XElement daiElem = daiElemList.ElementAt(0).Key;
				string dataTypeIdentifier = daiElemList.ElementAt(0).Value;
				string daiName = daiElem.Attribute("name").Value;

				// For the DAI "stVal" expected under the DOType "SPS_1", a tree entry with ID
				// "stVal" and ParentType "SPS_1" is needed. Its ChildrenType then becomes the
				// expected parent of the DAI's own children.
				cDATreeNode match = outDADataTypeList.Where(x => x.ID == daiName && x.ParentType == dataTypeIdentifier).FirstOrDefault();

				if (match != null)
				{
					// The dictionary serves as a work list: the checked entry is removed and its
					// DAI/SDI children are added before the recursive call. The check ends with
					// true once the list is empty.
					daiElemList.Remove(daiElem);
					IEnumerable<XElement> subDAIList = daiElem.Elements().Where(x => x.Name.LocalName == "DAI" || x.Name.LocalName == "SDI");

					if (subDAIList.Count() > 0)
					{
						foreach (XElement elem in subDAIList)
						{
							daiElemList.Add(elem, match.ChildrenType);
						}
					}

					return ValidateDAIInOutput(daiElemList, outDADataTypeList);
				}
				else
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Delegates the removal to `cFPNUnMapper`. For a DOI, it then also drops the Private tags
		/// when the output LN carries measurement markers. An empty path throws
		/// `cFPNElementPathException`.
		/// </summary>
		public void UnMap(string nodePath, FPNDataTypes.FPNNodeType nodeType)
		{
			if(!string.IsNullOrEmpty(nodePath))
			{
				cFPNUnMapper unMapper = new cFPNUnMapper(fpnData);
				unMapper.UnMap(nodePath, nodeType);

				cIedHelper outIEDHelper = new cIedHelper(fpnData.OutXMLObj);
				XElement outLNElem = outIEDHelper.GetLNFromPath(nodePath);

				var privateElem = cIedHelper.GetAllPrivateElements(outLNElem);
				bool gooseFlag = false;

				foreach (var r in privateElem)
                {
                    if (r.Value.Contains("units.multiplier") || r.Value.Contains(".db"))
                    {
						gooseFlag = true;
						break;
                    }
                }

				// The extra Private cleanup only happens for DOI unmapping; other node types stop
				// after the unmapper.
				if(gooseFlag && (nodeType == FPNDataTypes.FPNNodeType.DOI))
				{
					cIedHelper.RemovePrivateTags(nodePath, nodeType, outLNElem);
				}
			}
			else
			{
				throw new cFPNElementPathException("Incorrect path for unmapping.");
			}
		}

		/// <summary>
		/// Without an output IED or a merger, the call changes nothing.
		/// </summary>
		public void SetFlagAddPhysicalDAs(bool newValue)
		{
			if(outIED != null && outIED.GetDttMerger() != null)
			{
				outIED.GetDttMerger().AddPhysicalDAs = newValue;
			}
		}

		/// <summary>
		/// Looks in the virtual document, not the output one. It is false when the data or the
		/// virtual document is missing, or when the helper finds no type element.
		/// </summary>
		public bool IsNodeTypePresentInVirtualIED(cFPNMapNode node)
		{
			return (GetDataTypeElementForNode(node) != null);
		}

		private XElement GetDataTypeElementForNode(cFPNMapNode node)
		{
			XElement dataType = null;
			if (fpnData != null && fpnData.VirtXMLObj != null)
			{
				cIedHelper iedHelper = new cIedHelper(fpnData.VirtXMLObj);
				dataType = iedHelper.GetDataTypeElementForNode(node);
			}
			return dataType;
		}
	}
}
