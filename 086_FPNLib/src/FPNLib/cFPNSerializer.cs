/*
 * Saves the project as a zip archive and opens it again, and builds exported SCL documents from
 * the project data. SaveProject writes the output, physical, virtual and optional
 * GOOSE-subscription data to a random temporary folder, zips them, and moves the archive over the
 * project file. OpenProject extracts every archive entry into a new temporary folder. ExportToCID
 * and ExportToIID first call GenerateSCL, which copies the output document, strips working
 * attributes, removes unmapped content and maps control blocks positionally from the physical
 * document. They then merge enums, version, transformations and GOOSE settings, and SaveSCLFile
 * validates against the schema before writing. Every method reads the shared cFPNData, and several
 * fill in its cached output namespace on first use.
 */
using System;
using SCLLib;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using System.IO;
using System.Xml;
using System.Xml.Schema;
using System.Security;
using ICSharpCode.SharpZipLib.Zip;
using System.Diagnostics;
using CommonsLib;
using FPNLib.Extensions;
using CommonsLib.Common;

namespace FPNLib
{
    /// <summary>
    /// helper class to save and open the project file
    /// </summary>
    class cFPNSerializer
    {
        /// <summary>
        /// local reference of the data
        /// </summary>
        private cFPNData fpnData;

        /// <summary>
        /// Initializes a new instance of the <see cref="cFPNSerializer"/> class.
        /// </summary>
        /// <param name="fpnData">The fpn data.</param>
        public cFPNSerializer(cFPNData fpnData)
        {
            // Only the reference is kept, so every method sees the current state of the shared
            // project data, including the output namespace that several methods cache on it.
            this.fpnData = fpnData;
        }

        /// <summary>
        /// Saves the project.
        /// </summary>
        public void SaveProject()
        {
            //  get the input path
            var outputFile = fpnData.ProjectFilePath;
            //  get the parent directory
            var directoryName = Path.GetDirectoryName(outputFile);
            //  get the file name with extension
            var fileName = Path.GetFileName(outputFile);
            //  validate if the folder exists or not
            if (Directory.Exists(directoryName))
            {
                //  get the physical and virtual SCD file names
                string physSCDFileName = Path.GetFileName(fpnData.PhysXMLPath);
                // Archive entries take these bare file names, so the physical and virtual files
                // are staged under their own names and restored under them by OpenProject.
                string virtSCDFileName = Path.GetFileName(fpnData.VirtXMLPath);

                // Each save gets its own randomly named subfolder, so the staged files cannot
                // clash with an earlier save; the whole folder is deleted once the archive has
                // been moved into place.
                string appTempFolderName = Path.Combine(PathUtils.GetAppTempFolder(), Path.GetRandomFileName());

                //  create the folder
                Directory.CreateDirectory(appTempFolderName);
                //  temporary zipped file
                var zipFileName = Path.Combine(appTempFolderName, "tempzipfile" + Guid.NewGuid().ToString() + ".fpn");
                //  temporary xml file
                var tempXMLFileName = Path.Combine(appTempFolderName, "Output.xml");
                //  temporary physical file
                var tempPhysFileName = Path.Combine(appTempFolderName, physSCDFileName);
                //  temporary virtual file
                var tempVirtFileName = Path.Combine(appTempFolderName, virtSCDFileName);
                //  temporary goose subscription file
                var tempGooseSubscribeFileName = Path.Combine(appTempFolderName, "GooseSubscribe.conf");
                // The outer try turns an UnauthorizedAccessException from any step (staging,
                // zipping, deleting or moving) into one with a fixed message and the original as
                // inner exception; other exception types pass through unchanged and leave the
                // temporary folder behind.
                try
                {
                    //  save the temp xml
                    try
                    {
                        // The output document is serialised from memory as Output.xml, which
                        // becomes one of the archive entries.
                        fpnData.OutXMLObj.Save(tempXMLFileName);
                    }
                    catch (XmlException xmlEx)
                    {
                        // The full exception is traced first, because the rethrown exception
                        // carries only a fixed message with the original nested inside it.
                        Trace.WriteLine(xmlEx.ToString(), "cFPNSerializer SaveProject() XmlException");
                        // Callers see the entry name in the message, which tells them which staged
                        // file failed.
                        throw new XmlException("Output.xml - Error creating the temporary XML.", xmlEx);
                    }
                    //  copy the physical file to the temporary directory
                    try
                    {
                        // The physical file is copied byte for byte from disk rather than
                        // re-serialised from PhysXMLObj, so the archive holds the file as it is on
                        // disk. File.Copy without an overwrite flag would throw if the target
                        // existed, but the folder was just created.
                        File.Copy(fpnData.PhysXMLPath, tempPhysFileName);
                    }
                    catch (FileNotFoundException fileEx)
                    {
                        // Only a missing source file is translated here; any other IO failure of
                        // the copy propagates as is.
                        Trace.WriteLine(fileEx.ToString(), "cFPNSerializer SaveProject() Copy PhysXML FileNotFoundException");
                        // The message names the physical file so the caller can tell this failure
                        // apart from the temporary-XML errors above.
                        throw new FileNotFoundException("Physical SCD file not found.", fileEx);
                    }
                    //  save the temp virtual file
                    try
                    {
                        // Unlike the physical file, the virtual document is written from memory,
                        // so edits made to VirtXMLObj in this session are included.
                        fpnData.VirtXMLObj.Save(tempVirtFileName);
                    }
                    catch (XmlException xmlEx)
                    {
                        // As with Output.xml, the detail goes to the trace and the caller gets a
                        // fixed message naming the virtual file.
                        Trace.WriteLine(xmlEx.ToString(), "cFPNSerializer SaveProject() XmlException");
                        // The original XmlException stays reachable as the inner exception.
                        throw new XmlException("Virtual SCD - Error creating the temporary XML.", xmlEx);
                    }
                    //  save the goose subscription file if there is one
                    try
                    {
                        // The GOOSE-subscription data is optional; the same null test guards the
                        // zip entry below, so the file is added only when it was written here.
                        if (fpnData.GooseSubscribeObj != null)
                            fpnData.GooseSubscribeObj.Save(tempGooseSubscribeFileName);
                    }
                    catch (FileNotFoundException fileEx)
                    {
                        // Only a FileNotFoundException from this save is caught and rewrapped;
                        // other failures propagate unchanged.
                        Trace.WriteLine(fileEx.ToString(), "cFPNSerializer SaveProject() gooseSubscribe failed");
                        // The original exception is kept as the inner exception.
                        throw new FileNotFoundException("Virtual SCD file not found.", fileEx);
                    }
                    //  create the output zip
                    using (var zipFile = ZipFile.Create(zipFileName))
                    {
                        // The name transform uses the temporary folder as its base, so entries are
                        // stored under bare file names such as Output.xml instead of full
                        // temporary paths.
                        zipFile.NameTransform = new ZipNameTransform(Path.GetDirectoryName(zipFileName));
                        // Adds between BeginUpdate and CommitUpdate are batched, and the files are
                        // read into the archive at commit. The using block closes the archive
                        // before it is moved.
                        zipFile.BeginUpdate();
                        //  add the physical 
                        zipFile.Add(tempPhysFileName);
                        //  add the virtual file
                        zipFile.Add(tempVirtFileName);
                        //  add the xml 
                        zipFile.Add(tempXMLFileName);
                        //  add the goose subscription file
                        if (fpnData.GooseSubscribeObj != null)
                            zipFile.Add(tempGooseSubscribeFileName);
                        //  commit the output
                        zipFile.CommitUpdate();
                    }
                    //  delete the output file if it exists
                    try
                    {
                        // The old project file is deleted only after the new archive is complete.
                        // A failure while staging or zipping therefore leaves the existing project
                        // file as it was.
                        if (File.Exists(outputFile))
                            File.Delete(outputFile);
                    }
                    catch (IOException ioEx)
                    {
                        // An IOException on delete is reported as the file being in use, for
                        // example when another program holds it open.
                        Trace.WriteLine(ioEx.ToString(), "cFPNSerializer SaveProject() IOException");
                        // The original IOException is kept as the inner exception.
                        throw new IOException("Save file is in use.", ioEx);
                    }
                    //  move the file to the destination
                    File.Move(zipFileName, outputFile);
                    //  clean up the temp directory
                    try
                    {
                        // Cleanup runs only after the move has succeeded, and it deletes the
                        // temporary folder recursively.
                        Directory.Delete(appTempFolderName, true);
                        // The change file sits next to the project and is named after the virtual
                        // file plus ".chg". For example, a virtual file "Bay.scd" gives
                        // "Bay.scd.chg" in the project folder.
                        string changedVirtFileName = Path.Combine(directoryName, virtSCDFileName + ".chg");
                        // Once the project is saved, a change file is no longer needed, so it is
                        // removed if present.
                        if (File.Exists(changedVirtFileName))
                        {
                            // This delete belongs to the same try as the folder cleanup, so a
                            // failure here is only traced.
                            File.Delete(changedVirtFileName);
                        }
                    }
                    //  do not handle the exceptions
                    catch (Exception exTmp)
                    {
                        // Cleanup errors are traced and swallowed because the project file is
                        // already in place; they must not make a successful save look failed.
                        Trace.WriteLine(exTmp.ToString(), "cFPNSerializer SaveProject() cleanup Exception");
                    }
                }
                catch (UnauthorizedAccessException ex)
                {
                    // The trace keeps the original stack trace, which the rethrown exception
                    // replaces.
                    Trace.WriteLine(ex.ToString(), "cFPNSerializer SaveProject() UnauthorizedAccessException");
                    // The caller gets one message for any access failure during saving, with the
                    // original nested inside.
                    throw new UnauthorizedAccessException("Not enough access to the directory.", ex);
                }
            }
            else
            {
                // Without an existing project folder, nothing is staged or written.
                throw new DirectoryNotFoundException("Project folder not found.");
            }
        }

        /// <summary>
        /// Exports to cid.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="version">The SCL version.</param>
        /// <param name="gooseConfig">The goose configuration.</param>
        /// <param name="deviceType">Type of device.</param>
        public void ExportToCID(string path,
            string version,
            GooseConfig gooseConfig,
            DeviceType deviceType)
        {
            // The CID export uses the cleaned and auto-mapped copy from GenerateSCL. Unlike the
            // IID export, it does not copy private elements from the virtual IED, and it always
            // passes false for isICD to the transformations.
            var sclDoc = GenerateSCL(path);
            if (sclDoc != null)
            {
                // The enum merge runs before the version and transformation steps, so those steps
                // see the added EnumType definitions.
                MergeDataTypeTemplateEnums(sclDoc);                
                // The remaining steps run in a fixed order on the same document, and SaveSCLFile
                // validates the result against the schema before anything is written.
                cFPNUtils.MergeMappedSCLVersion(sclDoc, version);
                // The physical document is passed alongside so the transformations can consult the
                // source device.
                cFPNUtils.ApplyFpnTransformations(sclDoc, fpnData.PhysXMLObj, false, deviceType);
                // GOOSE settings are merged last, after the other transformations have shaped the
                // document.
                cFPNUtils.MergeGooseConfiguration(sclDoc, gooseConfig);
                // Writing happens only after the schema validation inside SaveSCLFile succeeds, so
                // an invalid document produces an exception and no file.
                SaveSCLFile(sclDoc, path);
            }
        }

        /// <summary>
        /// Merges the data type template enums.
        /// </summary>
        /// <param name="src">The source.</param>
        private void MergeDataTypeTemplateEnums(XDocument src)
        {
            // The namespace comes from the physical root and is also used to find
            // DataTypeTemplates in the exported document, so both documents must use the same SCL
            // namespace for the lookup to succeed.
            XNamespace ns = fpnData.PhysXMLObj.Root.Name.Namespace;
            // DataTypeTemplates is looked up as a direct child of each root.
            var dttElem = ns + "DataTypeTemplates";
            // When either document lacks a direct DataTypeTemplates child of the root, the method
            // does nothing.
            var dttPhys = fpnData.PhysXMLObj.Root.Element(dttElem);
            // This is the exported copy, so the physical document is only read here.
            var dttSrc = src.Root.Element(dttElem);
            // Both template sections must exist before any enum can be copied.
            if (dttPhys != null && dttSrc != null)
            {
                // Only two EnumType ids are copied from the physical templates. The list is
                // materialised before the loop, so adding elements to the target does not affect
                // this enumeration.
                var enumElemsList = dttPhys.Descendants(ns + "EnumType").Where(x => x.Attribute("id").Value == "MultiplierKind" || x.Attribute("id").Value == "CtlModelKind").ToList();
                // Each selected enum is checked against the exported templates on its own.
                foreach (var enumElem in enumElemsList)
                {
                    // Any child of the exported DataTypeTemplates with the same id counts as
                    // already present, whatever its element name, so an existing id is never
                    // duplicated.
                    int count = dttSrc.Elements().Where(x =>
                        x.Attribute("id").Value == enumElem.Attribute("id").Value).Count();
                    // The physical enum still has a parent, so LINQ to XML adds a copy, and the
                    // physical document keeps its own element.
                    if (count == 0)
                        dttSrc.Add(enumElem);
                }
            }

        }

        /// <summary>
        /// Finds the private element of the specified type in the SCL document.
        /// </summary>
        /// <param name="sclDoc">The SCL document.</param>
        /// <param name="str">The string.</param>
        /// <returns></returns>
        private XElement fillterVIP(XDocument sclDoc, string str)
        {
            // The output namespace is resolved once from OutXMLObj and cached on the shared data,
            // and other methods here reuse the same cached value.
            if (fpnData.OutIEDNameSpace == null)
                fpnData.OutIEDNameSpace = cIedHelper.GetNameSpace(fpnData.OutXMLObj);
            // This returns the first Private of the given type in the whole document, or null when
            // none matches. Callers that read .Value on the result assume it exists.
            return sclDoc.Descendants(fpnData.OutIEDNameSpace + "Private").Where(p => p.Attribute("type").Value == str).FirstOrDefault();
        }

        /// <summary>
        /// pair the specified value
        /// </summary>
        /// <param name="pvtvalue">The pvtvalue.</param>
        /// <returns></returns>
        private List<PairedValues> GetPairMark(List<string> pvtvalue)
        {
            // Each entry starts with the keep marker "N". DeleteUnMapGoose overwrites it with "D"
            // for entries to drop, for example ["a","b"] becomes (a,N),(b,N).
            var pVlist = new List<PairedValues>();
            // The input order is kept, because the lists are matched by index later.
            foreach (var item in pvtvalue)
            {
                // value1 holds the original entry and value2 holds the keep-or-delete marker.
                pVlist.Add(new PairedValues(item, "N"));
            }
            // The returned list is new, so marking and removing entries does not change the input
            // list.
            return pVlist;
        }

        /// <summary>
        /// deletes the unmapped goose.
        /// </summary>
        /// <param name="sclDoc">The SCL document.</param>
        /// <param name="str">The string.</param>
        private void DeleteUnMapGoose(XDocument sclDoc, string str)
        {
            // The same lazy namespace cache as in fillterVIP is filled here before any lookup.
            if (fpnData.OutIEDNameSpace == null)
                fpnData.OutIEDNameSpace = cIedHelper.GetNameSpace(fpnData.OutXMLObj);
            // Fifteen Private elements whose types share the prefix str hold comma-separated lists
            // that act as parallel columns: position i in each list describes the same GOOSE
            // entry. Every one of them must exist, because .Value is read without a null check.
            var Name = fillterVIP(sclDoc, str + "-Name").Value.Split(',').ToList<string>();
            // Each column is wrapped so that a delete marker can be set per position and applied
            // to all columns alike.
            var pVName = GetPairMark(Name);
            var Configured = fillterVIP(sclDoc, str + "-Configured").Value.Split(',').ToList<string>();
            var pVConfigured = GetPairMark(Configured);
            var MAC = fillterVIP(sclDoc, str + "-MAC").Value.Split(',').ToList<string>();
            var pVMAC = GetPairMark(MAC);
            var AppID = fillterVIP(sclDoc, str + "-AppID").Value.Split(',').ToList<string>();
            var pVAppID = GetPairMark(AppID);
            var ConfRev = fillterVIP(sclDoc, str + "-ConfRev").Value.Split(',').ToList<string>();
            var pVConfRev = GetPairMark(ConfRev);
            var DataIdx = fillterVIP(sclDoc, str + "-DataIdx").Value.Split(',').ToList<string>();
            var pVDataIdx = GetPairMark(DataIdx);
            var ElmntIdx = fillterVIP(sclDoc, str + "-ElmntIdx").Value.Split(',').ToList<string>();
            var pVElmntIdx = GetPairMark(ElmntIdx);
            var DataTyp = fillterVIP(sclDoc, str + "-DataTyp").Value.Split(',').ToList<string>();
            var pVDataTyp = GetPairMark(DataTyp);
            var QtyIdxEnabled = fillterVIP(sclDoc, str + "-QtyIdxEnabled").Value.Split(',').ToList<string>();
            var pVQtyIdxEnabled = GetPairMark(QtyIdxEnabled);
            var QtyIdx = fillterVIP(sclDoc, str + "-QtyIdx").Value.Split(',').ToList<string>();
            var pVQtyIdx = GetPairMark(QtyIdx);
            var QElmntIdx = fillterVIP(sclDoc, str + "-QElmntIdx").Value.Split(',').ToList<string>();
            var pVQElmntIdx = GetPairMark(QElmntIdx);
            var Exp = fillterVIP(sclDoc, str + "-Exp").Value.Split(',').ToList<string>();
            var pVExp = GetPairMark(Exp);
            var TargetVal = fillterVIP(sclDoc, str + "-TargetVal").Value.Split(',').ToList<string>();
            var pVTargetVal = GetPairMark(TargetVal);
            var QtyBit = fillterVIP(sclDoc, str + "-QtyBit").Value.Split(',').ToList<string>();
            var pVQtyBit = GetPairMark(QtyBit);
            var Defval = fillterVIP(sclDoc, str + "-DefVal").Value.Split(',').ToList<string>();
            var pVDefval = GetPairMark(Defval);
            // The loop runs over the Name column, so every other column must have at least as many
            // entries, or the indexing below throws.
            int cnt = pVName.Count;
            // Marking happens before any removal, so all columns keep their original positions
            // during the loop.
            for (int i = 0; i < cnt; i++)
            {
                // An entry whose name has exactly two dot-separated parts is marked for deletion
                // in every column. For example, "IED1.GCB1" gives two parts and is deleted, while
                // "IED1.LD1.GCB1" gives three parts and is kept.
                if (pVName[i].value1.Split('.').Length == 2)
                {
                    // The chained assignment sets "D" at index i in all fifteen lists at once,
                    // which keeps the columns aligned.
                    pVName[i].value2 = pVConfigured[i].value2 = pVMAC[i].value2 = pVAppID[i].value2 = pVConfRev[i].value2 = pVDataIdx[i].value2 = pVElmntIdx[i].value2 =
                    pVDataTyp[i].value2 = pVQtyIdxEnabled[i].value2 = pVQtyIdx[i].value2 = pVQElmntIdx[i].value2 = pVExp[i].value2 = pVTargetVal[i].value2 = pVQtyBit[i].value2 = pVDefval[i].value2 = "D";
                }
            }

            // Each column is filtered and written back to its Private element. For example, the
            // names "a,b.c,d" become "a,d," after "b.c" is dropped and GetValue1 adds the trailing
            // comma.
            pVName.RemoveAll(x => x.value2 == "D");
            // The element is looked up again by type before its value is replaced.
            fillterVIP(sclDoc, str + "-Name").SetValue(GetValue1(pVName));

            // The same filter-and-write step is applied to each remaining column in turn.
            pVConfigured.RemoveAll(x => x.value2 == "D");
            fillterVIP(sclDoc, str + "-Configured").SetValue(GetValue1(pVConfigured));

            pVMAC.RemoveAll(x => x.value2 == "D");
            fillterVIP(sclDoc, str + "-MAC").SetValue(GetValue1(pVMAC));

            pVAppID.RemoveAll(x => x.value2 == "D");
            fillterVIP(sclDoc, str + "-AppID").SetValue(GetValue1(pVAppID));

            pVConfRev.RemoveAll(x => x.value2 == "D");
            fillterVIP(sclDoc, str + "-ConfRev").SetValue(GetValue1(pVConfRev));

            pVDataIdx.RemoveAll(x => x.value2 == "D");
            fillterVIP(sclDoc, str + "-DataIdx").SetValue(GetValue1(pVDataIdx));

            pVElmntIdx.RemoveAll(x => x.value2 == "D");
            fillterVIP(sclDoc, str + "-ElmntIdx").SetValue(GetValue1(pVElmntIdx));

            pVDataTyp.RemoveAll(x => x.value2 == "D");
            fillterVIP(sclDoc, str + "-DataTyp").SetValue(GetValue1(pVDataTyp));

            pVQtyIdxEnabled.RemoveAll(x => x.value2 == "D");
            fillterVIP(sclDoc, str + "-QtyIdxEnabled").SetValue(GetValue1(pVQtyIdxEnabled));

            pVQtyIdx.RemoveAll(x => x.value2 == "D");
            fillterVIP(sclDoc, str + "-QtyIdx").SetValue(GetValue1(pVQtyIdx));

            pVQElmntIdx.RemoveAll(x => x.value2 == "D");
            fillterVIP(sclDoc, str + "-QElmntIdx").SetValue(GetValue1(pVQElmntIdx));

            pVExp.RemoveAll(x => x.value2 == "D");
            fillterVIP(sclDoc, str + "-Exp").SetValue(GetValue1(pVExp));

            pVTargetVal.RemoveAll(x => x.value2 == "D");
            fillterVIP(sclDoc, str + "-TargetVal").SetValue(GetValue1(pVTargetVal));

            pVQtyBit.RemoveAll(x => x.value2 == "D");
            fillterVIP(sclDoc, str + "-QtyBit").SetValue(GetValue1(pVQtyBit));

            pVDefval.RemoveAll(x => x.value2 == "D");
            // Because every column dropped the same positions, the written lists stay aligned with
            // the Name list.
            fillterVIP(sclDoc, str + "-DefVal").SetValue(GetValue1(pVDefval));

        }

        /// <summary>
        /// get the string value1
        /// </summary>
        /// <param name="tmpList">The temporary list.</param>
        /// <returns></returns>
        private string GetValue1(List<PairedValues> tmpList)
        {
            // The result has a trailing comma, and blank or whitespace-only entries are skipped.
            // For example, ["x"," ","y"] gives "x,y,", and an empty list gives "".
            string value = "";
            foreach (var item in tmpList)
            {
                // Dropping blank entries also removes the empty field that a trailing comma leaves
                // after Split, so rewriting a list does not grow it by one empty item each time.
                if (item.value1.Trim() != "")
                {
                    // The comma is appended after every kept entry, including the last.
                    value += item.value1 + ",";
                }
            }
            // The string is built by repeated concatenation.
            return value;
        }

        /// <summary>
        /// convert the string array to string join
        /// </summary>
        /// <param name="array">The array.</param>
        /// <returns></returns>
        private static string ConvertStringArrayToStringJoin(string[] array)
        {
            // Unlike GetValue1, this adds no trailing separator and keeps empty entries. For
            // example, ["a","","b"] gives "a,,b".
            return string.Join(",", array);
        }

        /// <summary>
        /// Exports to iid.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="version">The SCL version.</param>
        /// <param name="gooseConfig">The goose configuration.</param>
        /// <param name="isICD">if set to <c>true</c> [is icd].</param>
        /// <param name="deviceType">Type of device.</param>
        /// <exception cref="Exception"></exception>
        public void ExportToIID(string path,
            string version,
            GooseConfig gooseConfig,
            bool isICD,
            DeviceType deviceType)
        {
            // The IID export follows the CID steps but also copies private elements from the
            // virtual IED, and it passes isICD through to the transformations.
            try
            {
                // GenerateSCL throws on an empty path and otherwise returns a fresh copy of the
                // output document.
                var sclDoc = GenerateSCL(path);
                if (sclDoc != null)
                {
                    // Copy Virtual IED's Private Elements to sclDoc
                    AddVirtualIedPvtElems(sclDoc);
                    // The enum merge runs after the virtual private elements have been copied.
                    MergeDataTypeTemplateEnums(sclDoc);
                    //update the mapped version
                    cFPNUtils.MergeMappedSCLVersion(sclDoc, version);
                    // isICD is passed through to the transformations.
                    cFPNUtils.ApplyFpnTransformations(sclDoc, fpnData.PhysXMLObj, isICD, deviceType);
                    // GOOSE settings are merged last, as in the CID export.
                    cFPNUtils.MergeGooseConfiguration(sclDoc, gooseConfig);
                    
                    // Schema validation and writing happen together, so nothing is written when
                    // validation fails.
                    SaveSCLFile(sclDoc, path);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Adds the virtual ied PVT elems.
        /// </summary>
        /// <param name="sclDoc">The SCL document.</param>
        private void AddVirtualIedPvtElems(XDocument sclDoc)
        {
            // Private elements from the virtual IED are copied onto the matching elements of the
            // exported document. Elements are matched as follows: ConnectedAP by iedName, IED by
            // name, the first AccessPoint of each, LDevice by inst, the first LN0 of each, and LN
            // by lnType, lnClass and inst together.
            try
            {
                //  get the namespace of the output SCD if it hasn't been set            
                if (fpnData.OutIEDNameSpace == null)
                    fpnData.OutIEDNameSpace = cIedHelper.GetNameSpace(fpnData.OutXMLObj);
                // The output namespace is cached on the shared data before use, while the virtual
                // namespace must already be set on it.
                XNamespace iedNSOutputSCD = (XNamespace)fpnData.OutIEDNameSpace.NamespaceName;
                XNamespace iedNSVirtSCD = (XNamespace)fpnData.VirtSCDNameSpace.NamespaceName;
                #region Add Access Point Private Elements
                //  update the AccessPoint Elems
                var accesspointElemOut = sclDoc.Descendants(iedNSOutputSCD + "ConnectedAP").FirstOrDefault();
                // The exported document must contain a ConnectedAP with an iedName, otherwise this
                // line throws.
                string strIEDNameValue = accesspointElemOut.Attribute("iedName").Value;
                // The virtual ConnectedAP with the same iedName is used. If there is none,
                // CopyPvtElements receives null and copies nothing.
                var accesspointElemVir = fpnData.VirtXMLObj.Descendants(iedNSVirtSCD + "ConnectedAP").Where((x) => x.Attribute("iedName").Value == strIEDNameValue).FirstOrDefault();

                // Private elements are copied from the virtual ConnectedAP onto the exported one.
                CopyPvtElements(accesspointElemVir, accesspointElemOut);
                #endregion

                #region Add IED Private Elements
                // Only the first IED of the exported document is processed.
                var iedElemOut = sclDoc.Descendants(iedNSOutputSCD + "IED").FirstOrDefault();
                // The IED name is the key for finding the same IED in the virtual document.
                string strIEDName = iedElemOut.Attribute("name").Value;
                // The virtual document must contain an IED with the same name, because the
                // AccessPoint and LDevice lookups below call methods on this element directly.
                var iedElemVir = fpnData.VirtXMLObj.Descendants(iedNSVirtSCD + "IED").Where((x) => x.Attribute("name").Value == strIEDName).FirstOrDefault();
                // Private elements are copied from the virtual IED onto the exported IED.
                CopyPvtElements(iedElemVir, iedElemOut);
                #endregion

                #region Add Server Private Elements
                // AccessPoints are paired as the first one in each IED, not by name.
                XElement serverElemOut = iedElemOut.Descendants(iedNSOutputSCD + "AccessPoint").FirstOrDefault();
                // This line depends on the virtual IED found above.
                XElement serverElemVir = iedElemVir.Descendants(iedNSVirtSCD + "AccessPoint").FirstOrDefault();
                // The copy does nothing if either AccessPoint is missing.
                CopyPvtElements(serverElemVir, serverElemOut);
                #endregion

                #region Add LDevice Private Elements
                //  update the LDevices Elems
                foreach (var ldeviceElemOut in iedElemOut.Descendants(iedNSOutputSCD + "LDevice"))
                {
                    // Each exported LDevice is matched to the virtual LDevice with the same inst,
                    // and an unmatched one is skipped by the null check in CopyPvtElements.
                    string strLDInst = ldeviceElemOut.Attribute("inst").Value;
                    // Matching is done by inst within the virtual IED.
                    var ldeviceElemVir = iedElemVir.Descendants(iedNSVirtSCD + "LDevice").Where((x) => x.Attribute("inst").Value == strLDInst).FirstOrDefault();
                    // Private elements are copied onto the exported LDevice.
                    CopyPvtElements(ldeviceElemVir, ldeviceElemOut);
                }
                #endregion

                #region Update LN0s and their child elements
                // LN0 and LN are handled separately because LN0 is matched by position while LN is
                // matched by its three identifying attributes.
                CopyPvtElemLN0(iedElemOut, iedElemVir, iedNSOutputSCD, iedNSVirtSCD);
                #endregion

                #region Update LNs and their child elements
                // LNs come last, after the IED-level and LDevice-level copies.
                CopyPvtElemLNs(iedElemOut, iedElemVir, iedNSOutputSCD, iedNSVirtSCD);
                #endregion
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// copy the pvt elements
        /// </summary>
        /// <param name="OutIedElem">Out ied element</param>
        /// <param name="VirtIedElem">Virt Ied element</param>
        /// <param name="fpnOutputNS">output namespace</param>
        /// <param name="fpnVirtNS">virt namespace</param>
        private void CopyPvtElemLNs(XElement OutIedElem, XElement VirtIedElem, XNamespace fpnOutputNS, XNamespace fpnVirtNS)
        {
            // The exported LNs are collected into a list before the loop, so copying elements into
            // them cannot disturb the enumeration.
            List<XElement> outLNs = new List<XElement>();
            // The list holds every LN descendant of the exported IED.
            outLNs.AddRange(OutIedElem.Descendants(fpnOutputNS + "LN").ToList<XElement>());

            // Each exported LN is handled on its own.
            foreach (var lnElemOut in outLNs)
            {
                // Every exported LN must carry lnType, lnClass and inst, because .Value is read
                // directly.
                string strLNType = lnElemOut.Attribute("lnType").Value;
                // lnClass is part of the three-attribute key.
                string strLnClass = lnElemOut.Attribute("lnClass").Value;
                // inst completes the key.
                string strInst = lnElemOut.Attribute("inst").Value;
                // An LN matches only when all three attributes are equal, for example lnType "T1",
                // lnClass "PTOC", inst "1". Without a match the result is null and CopyPvtElements
                // does nothing.
                XElement lnElemVir = VirtIedElem.Descendants(fpnVirtNS + "LN").Where((x) => (x.Attribute("lnType").Value == strLNType) && (x.Attribute("lnClass").Value == strLnClass) && (x.Attribute("inst").Value == strInst)).FirstOrDefault();

                // The LN's own private elements are copied first.
                CopyPvtElements(lnElemVir, lnElemOut);

                // ReportControls are matched by name within the matched virtual LN.
                var reportCBElemsList = lnElemOut.Descendants(fpnOutputNS + "ReportControl");
                // Each exported report control block is handled in turn.
                foreach (var rcb in reportCBElemsList)
                {
                    // The virtual ReportControl is looked up with the output namespace, so it is
                    // found only when both documents share that namespace.
                    var rcbVir = lnElemVir.Descendants(fpnOutputNS + "ReportControl").Where(x => x.Attribute("name").Value == rcb.Attribute("name").Value).FirstOrDefault();
                    // The report control block's own private elements are copied.
                    CopyPvtElements(rcbVir, rcb);

                    // The private elements of RptEnabled are copied as well.
                    CopyRptEnablePrivateElem(rcbVir, rcb);
                }

                // DOIs are matched by name in CopyDOI.
                var doiList = lnElemOut.Descendants(fpnOutputNS + "DOI");
                // CopyDOI returns at once when no virtual LN was matched.
                CopyDOI(doiList, lnElemVir);

                // GSEControls are matched by name in CopyGCB.
                var gcbElemList = lnElemOut.Descendants(fpnOutputNS + "GSEControl");
                // GSE control blocks are paired by name.
                CopyGCB(gcbElemList, lnElemVir);
            }
        }

        /// <summary>
        /// copy the LN0
        /// </summary>
        /// <param name="OutIedElem">The ied element</param>
        /// <param name="VirtIedElem">virt ied element</param>
        /// <param name="fpnOutputNS">output namespace</param>
        /// <param name="fpnVirtNS">virt namespace</param>
        private void CopyPvtElemLN0(XElement OutIedElem, XElement VirtIedElem, XNamespace fpnOutputNS, XNamespace fpnVirtNS)
        {
            // Only the first LN0 in the exported IED is handled.
            var lnElem = OutIedElem.Descendants(fpnOutputNS + "LN0").FirstOrDefault();
            // Without an LN0 in the exported IED, nothing happens here.
            if (lnElem != null)
            {
                // The first LN0 of the virtual IED is taken as its counterpart, without checking
                // the LDevice.
                var virtualElemLN = VirtIedElem.Descendants(fpnVirtNS + "LN0").FirstOrDefault();

                // Private elements of LN0 itself are copied first.
                CopyPvtElements(virtualElemLN, lnElem);

                //  update the RCB Elems
                var reportCBElemsList = lnElem.Descendants(fpnOutputNS + "ReportControl");
                // Each report control block under LN0 is paired with the virtual one of the same
                // name.
                foreach (var rcb in reportCBElemsList)
                {
                    // A virtual LN0 must exist when the exported LN0 has ReportControls, because
                    // this line calls Descendants on it directly.
                    var rcbVid = virtualElemLN.Descendants(fpnVirtNS + "ReportControl").Where(x => x.Attribute("name").Value == rcb.Attribute("name").Value).FirstOrDefault();
                    // The report control block's private elements are copied.
                    CopyPvtElements(rcbVid, rcb);

                    // RptEnabled private elements are copied next.
                    CopyRptEnablePrivateElem(rcbVid, rcb);
                }

                //  update the DOIS
                var doiList = lnElem.Descendants(fpnOutputNS + "DOI");
                // DOIs under LN0 are copied by name.
                CopyDOI(doiList, virtualElemLN);

                // GSE control blocks under LN0 follow.
                var gseList = lnElem.Descendants(fpnOutputNS + "GSEControl");
                // CopyGCB calls Descendants on virtualElemLN without a null check, so a virtual
                // LN0 must exist when GSEControls are present.
                CopyGCB(gseList, virtualElemLN);
            }
        }

        /// <summary>
        /// copy to GCB
        /// </summary>
        /// <param name="gcbList">The gcb list</param>
        /// <param name="virtualElemLN">virt LN element</param>
        private void CopyGCB(IEnumerable<XElement> gcbList, XElement virtualElemLN)
        {
            // Each exported GSEControl is paired by name with one under the given virtual LN.
            foreach (var gcb in gcbList)
            {
                // The lookup uses the physical document's namespace, so a GSEControl is found only
                // if the virtual document uses that same namespace.
                var gcbElemVir = virtualElemLN.Descendants(fpnData.PhysIEDNameSpace + "GSEControl").Where(x => x.Attribute("name").Value == gcb.Attribute("name").Value).FirstOrDefault();
                // An unmatched control block is skipped by the null check in CopyPvtElements.
                CopyPvtElements(gcbElemVir, gcb);
            }
        }

        /// <summary>
        /// copy to the DOIs
        /// </summary>
        /// <param name="doiList">The doi list</param>
        /// <param name="virtualElemLN">The virt LN element</param>
        private void CopyDOI(IEnumerable<XElement> doiList, XElement virtualElemLN)
        {
            // A missing virtual LN skips all DOIs, which is what lets callers pass an unmatched
            // LN.
            if (virtualElemLN == null)
                return;
            // Each exported DOI is paired by name.
            foreach (var doi in doiList)
            {
                // The virtual DOI is matched by name within the given LN, using the physical
                // namespace.
                var doiElemVir = virtualElemLN.Descendants(fpnData.PhysIEDNameSpace + "DOI").Where(x => x.Attribute("name").Value == doi.Attribute("name").Value).FirstOrDefault();
                // The DOI's own private elements are copied before those of its DAIs.
                CopyPvtElements(doiElemVir, doi);

                // DAIs of the exported DOI are found with the physical namespace as well.
                var daiList = doi.Descendants(fpnData.PhysIEDNameSpace + "DAI");
                // Each exported DAI is paired by name with one in the virtual DOI.
                foreach (var dai in daiList)
                {
                    // Without a virtual DOI, no DAI can be matched, so the DAIs are skipped.
                    if (doiElemVir != null)
                    {
                        // The DAI is matched by name within the matched virtual DOI.
                        var daiVir = doiElemVir.Descendants(fpnData.PhysIEDNameSpace + "DAI").Where(x => x.Attribute("name").Value == dai.Attribute("name").Value).FirstOrDefault();
                        // The DAI's private elements are copied.
                        CopyPvtElements(daiVir, dai);
                    }
                }
            }
        }

        /// <summary>
        /// copy rpt enable pvt element
        /// </summary>
        /// <param name="virtualElem">The virt element</param>
        /// <param name="rcb">The rcb</param>
        private void CopyRptEnablePrivateElem(XElement virtualElem, XElement rcb)
        {
            // Either control block may be null when no match was found, and then nothing is
            // copied.
            if (virtualElem != null && rcb != null)
            {
                // The first RptEnabled below each control block is used, looked up with the
                // physical namespace.
                var rptEnabledElemVir = virtualElem.Descendants(fpnData.PhysIEDNameSpace + "RptEnabled").FirstOrDefault();
                // This is the exported control block's RptEnabled.
                var rptEnabledElemOut = rcb.Descendants(fpnData.PhysIEDNameSpace + "RptEnabled").FirstOrDefault();
                // A missing RptEnabled on either side makes the copy do nothing.
                CopyPvtElements(rptEnabledElemVir, rptEnabledElemOut);
            }
        }

        /// <summary>
        /// copy the private elements
        /// </summary>
        /// <param name="srcElement">source element</param>
        /// <param name="outElement">sclDoc element</param>
        private void CopyPvtElements(XElement srcElement, XElement outElement)
        {
            // A null on either side turns the copy into a no-op, which is why callers can pass
            // unchecked FirstOrDefault results.
            if (outElement != null && srcElement != null)
                cIedHelper.CopyAllPrivateTypesIID(srcElement, outElement);
        }
        /// <summary>
        /// Generates the SCL.
        /// </summary>
        /// <param name="path">The path.</param>
        private XDocument GenerateSCL(string path)
        {
            //  will always be copied from the original sclDoc
            XDocument sclDoc = null;
            // The path is only checked here and is not used to build the document; it is written
            // later by SaveSCLFile.
            if (!string.IsNullOrEmpty(path))
            {

                // Constructing an XDocument from another makes a deep copy, so all the removals
                // and mappings below leave OutXMLObj untouched.
                sclDoc = new XDocument(fpnData.OutXMLObj);

                #region clean up the temporary attributes
                // Working attributes used while mapping are removed from every element, so they do
                // not reach the exported file or the schema check.
                sclDoc.Descendants().Attributes("isMapped").Remove();
                // This is another working attribute used only during mapping.
                sclDoc.Descendants().Attributes("isChildrenMapped").Remove();
                // The mapped-path attribute is removed as well.
                sclDoc.Descendants().Attributes("mappedElementPath").Remove();
                // The current-path attribute is removed as well.
                sclDoc.Descendants().Attributes("currentElementPath").Remove();
                // Project-only FpnProjectData elements are dropped from the whole document.
                sclDoc.Descendants(sclDoc.Root.Name.Namespace + "FpnProjectData").Remove();

                // Removal runs before the automapping, so control blocks are paired by position
                // only among those that survive the cleanup.
                RemoveUnMappedElements(sclDoc);
                // Report control blocks are mapped before GSE control blocks.
                AutoMapRCBs(sclDoc);
                // GSE control blocks are paired positionally with the physical ones.
                AutoMapGCBs(sclDoc);
                // The physical SettingControl is added after the control blocks have been mapped.
                AddSettingControl(sclDoc);
                // Sampled-value inputs are added last, and they rely on the OriginalPN markers
                // that the earlier steps may have added.
                AddSMVInputs(sclDoc);

                #endregion
            }
            else
            {
                // This ArgumentNullException constructor takes its single string as the parameter
                // name.
                throw new ArgumentNullException("File path not provided");
            }
            // The caller receives the cleaned and mapped copy.
            return sclDoc;
        }

        /// <summary>
        /// Removes the un mapped elements.
        /// </summary>
        /// <param name="sclDoc">The SCL document.</param>
        private static void RemoveUnMappedElements(XDocument sclDoc)
        {
            // Order matters: LNs and LDevices go first, then DOIs, and the FCDA check below looks
            // at the LDevices, LNs and DOIs that remain.
            RemoveUnMappedLNs(sclDoc);
            // DOIs are pruned before FCDAs so the FCDA check sees only kept DOIs.
            RemoveUnMappedDOIs(sclDoc);
            // FCDAs and empty DataSets are removed before the data types are pruned.
            RemoveUnusedFCDAs(sclDoc);
            // Unused data types are removed before the configurable-attribute lists are rebuilt.
            cIedHelper.RemoveUnusedDataTypes(sclDoc);
            // That rebuild checks entries against the DataTypeTemplates that survived the pruning.
            UpdateConfigAttrsElements(sclDoc);
        }

        /// <summary>
        /// Updates the configuration attributes elements.
        /// </summary>
        /// <param name="sclDoc">The SCL document.</param>
        private static void UpdateConfigAttrsElements(XDocument sclDoc)
        {
            // Each configurable-attributes Private holds entries of the form "DO.DA", separated by
            // commas. An entry is kept only while the parent's LNodeType still has that DO, and
            // that DO's DOType still has that DA.
            var ns = sclDoc.Root.Name.Namespace;
            // Elements to drop are collected first and removed after the loop.
            List<XElement> tobeRemoved = new List<XElement>();
            // The document must contain DataTypeTemplates, because it is used without a null
            // check.
            var dttElem = sclDoc.Descendants(ns + "DataTypeTemplates").FirstOrDefault();
            // This query is lazy and is evaluated again at the removal step after the loop.
            var configAttrsElems = sclDoc.Descendants(ns + "LN").Concat(sclDoc.Descendants(ns + "LN0")).Descendants(ns + "Private").Where(x => (string)x.Attribute("type") == "FennoZa-ConfigurableAttributes");
            // Each configurable-attributes Private is handled on its own.
            foreach (var configAttrsElem in configAttrsElems)
            {
                // The type is looked up through the lnType of the Private's parent.
                var lnElem = configAttrsElem.Parent;
                // SingleOrDefault throws if two LNodeTypes share an id.
                var lnTypeElem = dttElem.Elements(ns + "LNodeType").Where(x => (string)x.Attribute("id") == (string)lnElem.Attribute("lnType")).SingleOrDefault();
                // The value is a comma-separated list of DO.DA entries.
                var valStr = configAttrsElem.Value;
                // For example, "Pos.ctlModel,Beh.stVal," splits into three items, and the last one
                // is empty and skipped.
                var valArray = valStr.Split(",".ToCharArray());
                // The rebuilt list starts empty.
                var newValStr = string.Empty;
                // The entries are checked one at a time.
                foreach (var item in valArray)
                {
                    // Empty items are skipped.
                    if (!string.IsNullOrEmpty(item))
                    {
                        // valParts[0] is the DO name and valParts[1] is the DA name, so each entry
                        // must contain a dot.
                        var valParts = item.Split(".".ToCharArray());
                        // The DO is matched by name among the LNodeType's children.
                        var doElem = lnTypeElem.Elements().Where(x => (string)x.Attribute("name") == valParts[0]).SingleOrDefault();
                        // Entries naming a DO that no longer exists are dropped.
                        if (doElem != null)
                        {
                            // The DO's type id leads to its DOType.
                            var doTypeElem = dttElem.Elements(ns + "DOType").Where(x => (string)x.Attribute("id") == (string)doElem.Attribute("type")).SingleOrDefault();
                            // The DA is matched by name among the DOType's children.
                            var daElem = doTypeElem.Elements().Where(x => (string)x.Attribute("name") == valParts[1]).SingleOrDefault();
                            // Entries naming a DA that no longer exists are dropped.
                            if (daElem != null)
                            {
                                // Kept entries are rebuilt with a trailing comma. For example,
                                // "Pos.ctlModel,Xyz.q" becomes "Pos.ctlModel," when Xyz is not in
                                // the LNodeType.
                                newValStr += item;
                                // Every kept entry is followed by a comma.
                                newValStr += ",";

                            }
                        }
                    }
                }
                // If no entry survives, the whole Private is removed instead of being left empty.
                if (string.IsNullOrEmpty(newValStr))
                    tobeRemoved.Add(configAttrsElem);
                else
                    configAttrsElem.Value = newValStr;
            }
            // Removal is deferred until after the loop, so the lazy query is not changed while it
            // is being enumerated. Here it is evaluated again and filtered by the collected list.
            configAttrsElems.Where(x => tobeRemoved.Contains(x)).Remove();
        }

        /// <summary>
        /// Removes the un mapped ln0.
        /// </summary>
        /// <param name="sclDoc">The SCL document.</param>
        private static void RemoveUnMappedLNs(XDocument sclDoc)
        {
            //  get the namespace
            XNamespace nameSpace = sclDoc.Root.Name.Namespace;

            //  remove all LN that do not have pvt elements
            sclDoc.Descendants(nameSpace + "LN").Where(x => x.Descendants(nameSpace + "Private").Count() == 0).Remove();

            //  remove all LN that have pvt element but do not contain the FennoZa extension
            sclDoc.Descendants(nameSpace + "LN").Where(x => x.Descendants(nameSpace + "Private").Where(y => (string)y.Attribute("type") == "JaldeMex-FennoZa-OriginalPN").Count() == 0).Remove();

            //  remove all LDevs that have pvt element but do not contain the FennoZa extension
            sclDoc.Descendants(nameSpace + "LDevice").Where(x => x.Descendants(nameSpace + "Private").Where(y => (string)y.Attribute("type") == "JaldeMex-FennoZa-OriginalPN").Count() == 0).Remove();

            // GSEControl names are collected after the LN and LDevice removals, so control blocks
            // inside removed nodes no longer count.
            List<string> gcbNamesList = sclDoc.Descendants(nameSpace + "GSEControl").Select(x => (string)x.Attribute("name")).ToList();

            // A communication GSE survives only if some remaining GSEControl has the same name as
            // its cbName, matched by name alone. For example, a GSE with cbName "GCB02" is removed
            // when no GSEControl named GCB02 is left.
            sclDoc.Descendants(nameSpace + "GSE").Where(x => !(gcbNamesList.Contains((string)x.Attribute("cbName")))).Remove();
        }

        /// <summary>
        /// Removes the un mapped dois.
        /// </summary>
        /// <param name="sclDoc">The SCL document.</param>
        private static void RemoveUnMappedDOIs(XDocument sclDoc)
        {
            //  get the name space
            XNamespace nameSpace = sclDoc.Root.Name.Namespace;

            //  remove all the DOI that are not mapped           
            sclDoc.Descendants(nameSpace + "DOI").Where(x => (string)x.Attribute("name") != "Mod" && !x.IsMapped()).Remove();
        }

        /// <summary>
        /// Removes the unused fcdas.
        /// </summary>
        /// <param name="sclDoc">The SCL document.</param>
        private static void RemoveUnusedFCDAs(XDocument sclDoc)
        {
            //  get the name space
            XNamespace nameSpace = sclDoc.Root.Name.Namespace;
            //  remove the FCDA elements that are not part of the output
            sclDoc.Descendants(nameSpace + "FCDA").Where(x => !isFCDAPresent(x, sclDoc)).Remove();
            //  remove the Data Set elements that do not have FCDAs
            sclDoc.Descendants(nameSpace + "DataSet").Where(x => x.Elements(nameSpace + "FCDA").Count() == 0).Remove();

            // DataSet names are collected after the empty DataSets have been removed.
            List<string> dsNamesList = sclDoc.Descendants(nameSpace + "DataSet").Select((x) => (string)x.Attribute("name")).ToList();
            // Remove the data set reference of control blocks whose data set is gone
            foreach (var element in sclDoc.Descendants(nameSpace + "GSEControl").Concat(sclDoc.Descendants(nameSpace + "ReportControl")).Where((x) => !dsNamesList.Contains((string)x.Attribute("datSet"))))
            {
                // A control block whose datSet no longer names a DataSet loses the attribute.
                // Blocks without datSet also pass the filter, which is why the null-conditional is
                // needed.
                element.Attribute("datSet")?.Remove();
            }
        }

        /// <summary>
        /// determines whether [is FCDA present] [the specified fcda elem].
        /// </summary>
        /// <param name="fcdaElem">The fcda elem.</param>
        /// <param name="sclDoc">The SCL document.</param>
        /// <returns>
        ///   <c>true</c> if [is FCDA present] [the specified fcda elem]; otherwise, <c>false</c>.
        /// </returns>
        private static bool isFCDAPresent(XElement fcdaElem, XDocument sclDoc)
        {
            // An FCDA is kept only if its LDevice exists, an LN or LN0 with the composed name
            // exists in it, and either no doName is given or the DOI for the first doName segment
            // carries the OriginalPN marker.
            bool ret = false;
            //  get the namespace
            XNamespace nameSpace = sclDoc.Root.Name.Namespace;
            // The LDevice is matched by inst across the whole document, and SingleOrDefault throws
            // if two LDevices share an inst.
            var ldElem = sclDoc.Descendants(nameSpace + "LDevice").Where(x => (string)x.Attribute("inst") == (string)fcdaElem.Attribute("ldInst")).SingleOrDefault();
            // An FCDA whose LDevice is gone is dropped.
            if (ldElem != null)
            {
                // Missing prefix, lnClass or lnInst attributes count as empty strings.
                string prefix = fcdaElem.Attribute("prefix") != null ? fcdaElem.Attribute("prefix").Value : string.Empty;
                // lnClass defaults to an empty string as well.
                string lnClass = fcdaElem.Attribute("lnClass") != null ? fcdaElem.Attribute("lnClass").Value : string.Empty;
                // lnInst defaults to an empty string as well.
                string lninst = fcdaElem.Attribute("lnInst") != null ? fcdaElem.Attribute("lnInst").Value : string.Empty;
                // The FCDA's name is composed as prefix + lnClass + lnInst, for example "" +
                // "XCBR" + "1" gives "XCBR1", and compared with the name GetLNodeName gives for
                // each LN0 and LN.
                var lnElem = ldElem.Descendants(nameSpace + "LN0").Concat(ldElem.Descendants(nameSpace + "LN")).Where(x => cIedHelper.GetLNodeName(x) == prefix + lnClass + lninst).SingleOrDefault();

                // An FCDA whose node is gone is dropped.
                if (lnElem != null)
                {
                    // A missing doName counts as empty.
                    var doName = fcdaElem.Attribute("doName") != null ? fcdaElem.Attribute("doName").Value : string.Empty;
                    // An FCDA that names no DO refers to the node as a whole and is kept.
                    if (string.IsNullOrEmpty(doName))
                        ret = true;
                    else
                    {
                        // For a dotted doName only the first segment is checked. For example,
                        // "A.phsA" is checked as DOI "A".
                        if (doName.Contains('.'))
                        {
                            // The parts are split on the dot.
                            var doNameparts = doName.Split('.');
                            // Only the first part is kept.
                            doName = doNameparts[0];
                        }
                        // Only DOIs that are direct children of the LN are considered.
                        var doiElem = lnElem.Elements(nameSpace + "DOI").Where(x => (string)x.Attribute("name") == doName).SingleOrDefault();
                        // If the DOI is missing, the FCDA is dropped.
                        if (doiElem != null)
                        {
                            // The marker must be a direct child of the DOI, and SingleOrDefault
                            // throws if the DOI carries two of them.
                            var pvtElem2 = doiElem.Elements(nameSpace + "Private").Where(x => (string)x.Attribute("type") == "JaldeMex-FennoZa-OriginalPN").SingleOrDefault();
                            // The FCDA is kept only when the marker is present.
                            if (pvtElem2 != null)
                            {
                                // Only this path sets the result to true.
                                ret = true;
                            }
                        }

                    }
                }
            }
            // The result is false unless one of the two keep paths above was reached.
            return ret;
        }

        /// <summary>
        /// Gets the ips.
        /// </summary>
        /// <param name="iedName">Name of the ied.</param>
        /// <param name="ip">The ip.</param>
        /// <param name="subnet">The subnet.</param>
        /// <param name="gateway">The gateway.</param>
        private void GetIPDetails(string iedName, ref string ip, ref string subnet, ref string gateway)
        {
            // The lookup reads the virtual document. The ref parameters are assigned only when a
            // value is found, so callers pass empty strings and test them afterwards.
            XNamespace nameSpace = fpnData.VirtXMLObj.Root.Name.Namespace;

            // This query is lazy and covers every ConnectedAP with the given iedName.
            var connectedAP = fpnData.VirtXMLObj.Descendants(nameSpace + "ConnectedAP").Where(x => (string)x.Attribute("iedName") == iedName);
            // Where returns an empty sequence rather than null, so the block always runs, and with
            // no match every lookup inside simply finds nothing.
            if (connectedAP != null)
            {
                // The first P of each type across all matching ConnectedAPs is used.
                var pElem = connectedAP.Descendants(nameSpace + "P").Where(z => (string)z.Attribute("type") == "IP").FirstOrDefault();
                // ip changes only when a value is found.
                if (pElem != null)
                    ip = pElem.Value;
                // The same lookup is repeated for the subnet.
                pElem = connectedAP.Descendants(nameSpace + "P").Where(z => (string)z.Attribute("type") == "IP-SUBNET").FirstOrDefault();
                // subnet changes only when a value is found.
                if (pElem != null)
                    subnet = pElem.Value;
                // The same lookup is repeated for the gateway.
                pElem = connectedAP.Descendants(nameSpace + "P").Where(z => (string)z.Attribute("type") == "IP-GATEWAY").FirstOrDefault();
                // gateway changes only when a value is found.
                if (pElem != null)
                    gateway = pElem.Value;
            }
        }

        /// <summary>
        /// This handles the layout where each reserved client has its own Private elements with
        /// types such as "IP of Reserved Client.2". Numbered entries above max are removed first,
        /// then the IP, subnet and gateway values of each ClientLN that has an iedName are written
        /// into the matching entries.
        /// </summary>
        private void MapReportClientsPx40(XElement rptEnaElemOut, XElement rptEnaElemVir, IEnumerable<XElement> clientLNs, int max)
        {
            // Types to delete are collected during the scan and removed afterwards.
            List<string> itemsToDelete = new List<string>();
            // Each Private child of RptEnabled is scanned.
            foreach (var pElem in rptEnaElemOut.Elements(rptEnaElemOut.Name.Namespace + "Private"))
            {
                // Its type attribute holds the entry name.
                var val = (string)pElem.Attribute("type");
                // Only dotted types carry a client number.
                if (val.Contains("."))
                {
                    // The part after the dot is the client number.
                    var valParts = val.Split('.');
                    // For example, with max 4, "IP of Reserved Client.5" is deleted. The part
                    // after the dot must parse as a UInt16, otherwise Convert throws.
                    if (valParts[0].Contains("Reserved Client") && Convert.ToUInt16(valParts[1]) > max)
                        itemsToDelete.Add(val);
                }
            }
            if (itemsToDelete.Count > 0)
            {
                // Removal is done after the scan so the enumeration above is not changed while it
                // runs.
                rptEnaElemOut.Elements(rptEnaElemOut.Name.Namespace + "Private").Where(x => itemsToDelete.Contains((string)x.Attribute("type"))).Remove();
            }
            // Client numbers start at 1 and follow the position of each ClientLN.
            int count = 1;
            // Each ClientLN is handled in order.
            foreach (var clientLNOut in clientLNs)
            {
                // ClientLNs without an iedName get no values but still use up a number.
                if (clientLNOut.Attribute("iedName") != null)
                {
                    // The IED name is used for the address lookup.
                    string iedName = (string)clientLNOut.Attribute("iedName");
                    // These are the base entry names without a number.
                    string ipElemName = "IP of Reserved Client";

                    string snElemName = "IP-SUBNET of Reserved Client";
                    string gwElemName = "IP-GATEWAY of Reserved Client";

                    // The unnumbered name is kept for the check below.
                    string singleIpElemName = ipElemName;
                    // An unnumbered IP entry marks the single-client form, in which the names stay
                    // unnumbered. Otherwise the position is appended, so the third ClientLN uses
                    // "IP of Reserved Client.3".
                    var pElem = rptEnaElemOut.Elements(rptEnaElemOut.Name.Namespace + "Private").Where(x => (string)x.Attribute("type") == ipElemName).SingleOrDefault();
                    // Without an unnumbered entry, the names are given the client number.
                    if (pElem == null)
                    {
                        ipElemName += "." + count;
                        snElemName += "." + count;
                        gwElemName += "." + count;
                    }
                    // Each target is looked up by its final name, and SingleOrDefault throws on
                    // duplicate types.
                    var ipElemOut = rptEnaElemOut.Elements(rptEnaElemOut.Name.Namespace + "Private").Where(x => (string)x.Attribute("type") == ipElemName).SingleOrDefault();
                    // The subnet target is looked up the same way.
                    var snElemOut = rptEnaElemOut.Elements(rptEnaElemOut.Name.Namespace + "Private").Where(x => (string)x.Attribute("type") == snElemName).SingleOrDefault();
                    // The gateway target is looked up the same way.
                    var gwElemOut = rptEnaElemOut.Elements(rptEnaElemOut.Name.Namespace + "Private").Where(x => (string)x.Attribute("type") == gwElemName).SingleOrDefault();

                    // The values start empty so GetIPDetails can fill them.
                    string ip = string.Empty, subnet = string.Empty, gateway = string.Empty;
                    // Addresses from the virtual document's communication section take priority
                    // over the stored entries.
                    GetIPDetails(iedName, ref ip, ref subnet, ref gateway);

                    var test = rptEnaElemOut.Elements(rptEnaElemOut.Name.Namespace + "Private").Where(x => (string)x.Attribute("type") == singleIpElemName).SingleOrDefault();
                    if (pElem != null && test == null)
                    {
                        ipElemName += "." + count;
                        snElemName += "." + count;
                        gwElemName += "." + count;
                    }
                    else if (pElem == null && test != null)
                    {
                        ipElemName = ipElemName.Split('.')[0];
                        snElemName = snElemName.Split('.')[0];
                        gwElemName = snElemName.Split('.')[0];
                    }

                    // When the communication section gives no IP, the value comes from the virtual
                    // RptEnabled entry with the same type name.
                    if (string.IsNullOrEmpty(ip))
                    {
                        // The virtual entry is matched by type name.
                        var ipVirtElem = rptEnaElemVir.Elements(rptEnaElemVir.Name.Namespace + "Private").Where(x => (string)x.Attribute("type") == ipElemName).SingleOrDefault();
                        // ip changes only when the virtual entry exists.
                        if (ipVirtElem != null)
                            ip = ipVirtElem.Value;
                    }

                    // The same fallback applies to the subnet.
                    if (string.IsNullOrEmpty(subnet))
                    {
                        // The subnet entry is matched the same way.
                        var snVirtElem = rptEnaElemVir.Elements(rptEnaElemVir.Name.Namespace + "Private").Where(x => (string)x.Attribute("type") == snElemName).SingleOrDefault();
                        // subnet changes only when the virtual entry exists.
                        if (snVirtElem != null)
                            subnet = snVirtElem.Value;
                    }

                    // The same fallback applies to the gateway.
                    if (string.IsNullOrEmpty(gateway))
                    {
                        // The gateway entry is matched the same way.
                        var gwVirtElem = rptEnaElemVir.Elements(rptEnaElemVir.Name.Namespace + "Private").Where(x => (string)x.Attribute("type") == gwElemName).SingleOrDefault();
                        // gateway changes only when the virtual entry exists.
                        if (gwVirtElem != null)
                            gateway = gwVirtElem.Value;
                    }

                    // Values are written only into entries that already exist, and only when
                    // non-empty, so existing output values stay when nothing was found.
                    if (ipElemOut != null && !string.IsNullOrEmpty(ip))
                        ipElemOut.Value = ip;
                    // The subnet is written under the same two conditions.
                    if (snElemOut != null && !string.IsNullOrEmpty(subnet))
                        snElemOut.Value = subnet;
                    // The gateway is written under the same two conditions.
                    if (gwElemOut != null && !string.IsNullOrEmpty(gateway))
                        gwElemOut.Value = gateway;
                }
                // The counter moves on for every ClientLN, including skipped ones, so numbering
                // matches position.
                count++;
            }
        }

        /// <summary>
        /// Here the reserved clients are the children of a FennoZa ReservedClients element inside one
        /// Private element. They are paired with ClientLNs by 0-based position.
        /// </summary>
        private void MapReportClientsPx30(XElement rptEnaElemOut, XElement rptEnaElemVir, IEnumerable<XElement> clientLNs, int max)
        {
            // This layout keeps all reserved clients as children of one ReservedClients element
            // inside a single Private. SingleOrDefault throws if that Private appears twice.
            var reservedClientsOut = rptEnaElemOut.Elements(rptEnaElemOut.Name.Namespace + "Private").Where(x => (string)x.Attribute("type") == "FennoZa-ReservedClientsIPDetails").SingleOrDefault();
            // The virtual RptEnabled supplies fallback values in the same layout.
            var reservedClientsVir = rptEnaElemVir.Elements(rptEnaElemVir.Name.Namespace + "Private").Where(x => (string)x.Attribute("type") == "FennoZa-ReservedClientsIPDetails").SingleOrDefault();

            // Both sides must have the Private, otherwise nothing is mapped.
            if (reservedClientsOut != null && reservedClientsVir != null)
            {
                // The namespace is resolved through the "FennoZa" prefix declared on the output
                // root. When that prefix is missing, nothing is mapped.
                XNamespace internalFennozaNameSpace = fpnData.OutXMLObj.Root.GetNamespaceOfPrefix("FennoZa");
                if (internalFennozaNameSpace != null)
                {
                    // Each child of a ReservedClients element is one client slot. These queries
                    // are lazy, so they reflect the trimming below.
                    var reservedClientsOutList = reservedClientsOut.Elements().Where(x => x.Name == internalFennozaNameSpace + "ReservedClients").Elements();
                    // The virtual slots are paired with the output slots by position.
                    var reservedClientsVirList = reservedClientsVir.Elements().Where(x => x.Name == internalFennozaNameSpace + "ReservedClients").Elements();
                    // Extra slots are trimmed so no more than max remain. For example, with six
                    // slots and max 4, slots five and six are removed.
                    if (reservedClientsOutList.Count() > max)
                    {
                        // ElementAt(max - 1) is the last slot kept, and everything after it is
                        // removed.
                        reservedClientsOutList.ElementAt(max - 1).ElementsAfterSelf().Remove();
                    }
                    // Slots are indexed from 0 here, unlike the 1-based numbering in the other
                    // layout.
                    int count = 0;
                    // Each ClientLN is paired with the slot at the same position.
                    foreach (var clientLNOut in clientLNs)
                    {
                        // ClientLNs without an iedName are skipped but still move the index on.
                        if (clientLNOut.Attribute("iedName") != null)
                        {
                            // The IED name is used for the address lookup.
                            string iedName = (string)clientLNOut.Attribute("iedName");
                            // ElementAtOrDefault gives null beyond the last slot, so ClientLNs
                            // past the available slots are ignored.
                            var reservedClientOut = reservedClientsOutList.ElementAtOrDefault(count);
                            // The virtual slot at the same position supplies fallback values.
                            var reservedClientVir = reservedClientsVirList.ElementAtOrDefault(count);
                            // The values start empty so GetIPDetails can fill them.
                            string ip = string.Empty, subnet = string.Empty, gateway = string.Empty;
                            // Communication-section addresses take priority over the slot
                            // attributes.
                            GetIPDetails(iedName, ref ip, ref subnet, ref gateway);
                            // Fallback values come from the virtual slot only when it exists.
                            if (reservedClientVir != null)
                            {
                                // The casts give null for missing attributes.
                                if (string.IsNullOrEmpty(ip))
                                    ip = (string)reservedClientVir.Attribute("ipAddress");

                                // The subnet falls back to the slot's subnetMask attribute.
                                if (string.IsNullOrEmpty(subnet))
                                    subnet = (string)reservedClientVir.Attribute("subnetMask");

                                // The gateway falls back to the slot's gateway attribute.
                                if (string.IsNullOrEmpty(gateway))
                                    gateway = (string)reservedClientVir.Attribute("gateway");
                            }
                            // Values are written only into a slot that exists.
                            if (reservedClientOut != null)
                            {
                                // SetAttributeValue with a null value removes the attribute, so a
                                // value found nowhere removes it from the slot.
                                reservedClientOut.SetAttributeValue("iedName", iedName);
                                // The IP follows the same rule.
                                reservedClientOut.SetAttributeValue("ipAddress", ip);
                                // The subnet follows the same rule.
                                reservedClientOut.SetAttributeValue("subnetMask", subnet);
                                // The gateway follows the same rule.
                                reservedClientOut.SetAttributeValue("gateway", gateway);
                            }
                        }
                        // The index moves on for every ClientLN.
                        count++;
                    }
                }
            }
        }

        /// <summary>
        /// Extra ClientLNs beyond max are trimmed, then the address layout is chosen by the first
        /// Private whose type is recognised. If none is recognised, no addresses are mapped.
        /// </summary>
        private void MapReportClients(XElement rptEnaElemOut, XElement rptEnaElemVir)
        {
            // This query is lazy, so after trimming it yields at most max ClientLNs.
            var clientLNs = rptEnaElemOut.Elements(rptEnaElemOut.Name.Namespace + "ClientLN");
            // MapRCBs sets max before calling this method, so the cast has an attribute to read.
            var max = (int)rptEnaElemOut.Attribute("max");
            // For example, with max 4 and six ClientLNs, the fifth and sixth are removed.
            if (clientLNs.Count() > max)
            {
                // The ClientLN at max - 1 is the last one kept.
                clientLNs.ElementAt(max - 1).ElementsAfterSelf().Remove();
            }
            // Only the first recognised Private decides the layout.
            foreach (var pElemOut in rptEnaElemOut.Elements(rptEnaElemOut.Name.Namespace + "Private"))
            {
                // Its type attribute selects the layout.
                var val = (string)pElemOut.Attribute("type");
                // The single reserved-clients Private selects the slot layout.
                if (val == "FennoZa-ReservedClientsIPDetails")
                {
                    // Returning right after keeps the mapping from running more than once for one
                    // RptEnabled.
                    MapReportClientsPx30(rptEnaElemOut, rptEnaElemVir, clientLNs, max);
                    return;
                }
                else if (val.StartsWith("IP of Reserved Client"))
                {
                    // The numbered-Private layout is used; as above, only one mapping runs.
                    MapReportClientsPx40(rptEnaElemOut, rptEnaElemVir, clientLNs, max);
                    return;
                }
            }
        }

        /// <summary>
        /// Maps the report control blocks.
        /// </summary>
        /// <param name="srcRcbList">The source RCBs.</param>
        /// <param name="virRcbList">The virtual RCBs.</param>
        /// <param name="drcbList">The output RCBs.</param>
        /// <param name="bufferred">if set to <c>true</c> the RCBs are buffered.</param>
        private void MapRCBs(IEnumerable<XElement> srcRcbList,
            IEnumerable<XElement> virRcbList,
            IEnumerable<XElement> drcbList, bool bufferred)
        {
            // The physical, virtual and output lists are paired by position, so their order must
            // correspond, and the loop stops at the shortest of the three.
            int i = 0;

            // Each output control block takes the physical and virtual blocks at the same index.
            foreach (XElement outRCB in drcbList)
            {
                // ElementAtOrDefault gives null past the end of a list.
                XElement srcRCB = srcRcbList.ElementAtOrDefault(i);
                // The post-increment comes after the physical read, so both reads use the same
                // index.
                XElement virRCB = virRcbList.ElementAtOrDefault(i++);
                // The loop ends as soon as a physical or virtual counterpart is missing.
                if (srcRCB == null || virRCB == null)
                    break;
                // The physical block's private elements are copied onto the output block.
                cIedHelper.CopyAllPrivateTypes(srcRCB, outRCB, null);
                // RptEnabled is looked up as a direct child of each block.
                XElement srcRptEnabledElem = srcRCB.Element(srcRCB.Name.Namespace + "RptEnabled");
                XElement outRptEnabledElem = outRCB.Element(outRCB.Name.Namespace + "RptEnabled");
                XElement virRptEnabledElem = virRCB.Element(virRCB.Name.Namespace + "RptEnabled");
                // A missing name becomes an empty oriName.
                var srcRCBName = srcRCB.Attribute("name") != null ? srcRCB.Attribute("name").Value : string.Empty;
                // The path is built from the physical block's parent LN and that LN's LDevice.
                var oriPathCB = GetOriPathCB(srcRCB.Parent);
                // The OriginalPN marker records the physical name and path on the output block;
                // later lookups by oriName and oriPath depend on it.
                AddOriginalPN(outRCB, srcRCBName, oriPathCB);
                // Client handling needs RptEnabled on all three sides.
                if (srcRptEnabledElem != null && outRptEnabledElem != null && virRptEnabledElem != null)
                {
                    // The RptEnabled private elements are copied from the physical block.
                    cIedHelper.CopyAllPrivateTypes(srcRptEnabledElem, outRptEnabledElem, null);
                    // Only the two listed device types get the client limit and the address
                    // mapping.
                    if (fpnData.PhysicalDeviceType == DeviceType.Px40 || fpnData.PhysicalDeviceType == DeviceType.Px30)
                    {
                        // The client limit is 8 for unbuffered blocks and 4 for buffered ones. An
                        // existing max is kept when it is within that limit. For example, a
                        // buffered block with max 12 gets 4, and one with max 2 keeps 2.
                        int max = 8;
                        // Buffered blocks get the lower limit.
                        if (bufferred)
                            max = 4;
                        // A missing max is also set to the limit.
                        if (outRptEnabledElem.Attribute("max") == null || (int)outRptEnabledElem.Attribute("max") > max)
                            outRptEnabledElem.SetAttributeValue("max", max.ToString());
                        // Extra ClientLNs are trimmed and the addresses are mapped under the final
                        // max.
                        MapReportClients(outRptEnabledElem, virRptEnabledElem);
                    }
                }
            }
        }

        /// <summary>
        /// Automaps the RCB.
        /// </summary>
        /// <param name="sclDoc">The SCL document.</param>
        private void AutoMapRCBs(XDocument sclDoc)
        {
            // The physical helper works on PhysXMLObj itself and is only read from.
            var srcHelper = new cIedHelper(fpnData.PhysXMLObj);
            // The virtual helper works on a copy, so the removals below leave VirtXMLObj intact.
            var vrHelper = new cIedHelper(new XDocument(fpnData.VirtXMLObj));
            // The output helper works on the exported document, so its removals change the export.
            var ouHelper = new cIedHelper(sclDoc);

            // Removing all RCB which are not present in bay ied here
            // to match the count of RCB in physcial IED as when there RCB
            // not present in bay ied the ids are not present at AutoMapRCBs.
            vrHelper.GetAllRCBsUnbuffred().Where((x) => x.Parent.Attribute("lnClass").Value.ToString() != "LLN0").Remove();
            // Unbuffered blocks outside LLN0 are removed from the export, so both remaining lists
            // hold LLN0 blocks only.
            ouHelper.GetAllRCBsUnbuffred().Where((x) => x.Parent.Attribute("lnClass").Value.ToString() != "LLN0").Remove();
            // The physical list is only filtered to LLN0, and the physical document is not
            // changed.
            var srcUnbufferredRCBLN0 = srcHelper.GetAllRCBsUnbuffred().Where((x) => x.Parent.Attribute("lnClass").Value.ToString() == "LLN0");
            // The three lists are then paired by position.
            MapRCBs(srcUnbufferredRCBLN0, vrHelper.GetAllRCBsUnbuffred(),
                ouHelper.GetAllRCBsUnbuffred(), false);

            // Removing all the Buffer Customized Report Ids which
            // are present in physcial IEDs and not at bay IEDs.
            vrHelper.GetAllRCBsBuffred().Where((x) => x.Parent.Attribute("lnClass").Value.ToString() != "LLN0").Remove();
            // Buffered blocks outside LLN0 are removed from the export in the same way.
            ouHelper.GetAllRCBsBuffred().Where((x) => x.Parent.Attribute("lnClass").Value.ToString() != "LLN0").Remove();

            // The physical buffered list is filtered to LLN0 without being changed.
            var srcbufferredRCBLN0 = srcHelper.GetAllRCBsBuffred().Where((x) => x.Parent.Attribute("lnClass").Value.ToString() == "LLN0");
            // The buffered lists are paired by position with the lower client limit.
            MapRCBs(srcbufferredRCBLN0, vrHelper.GetAllRCBsBuffred(),
                ouHelper.GetAllRCBsBuffred(), true);

        }

        /// <summary>
        /// Private elements are copied, then each physical Address P whose type the output GSE
        /// lacks is added. For example, if the physical GSE has types A, B and C and the output has
        /// A and B, only C is added.
        /// </summary>
        private static void MapGSEs(XElement srcGse, XElement outGse)
        {
            // Both GSEs must exist, otherwise nothing is copied.
            if ((srcGse != null) && (outGse != null))
            {
                // Private elements are copied first.
                cIedHelper.CopyAllPrivateTypes(srcGse, outGse, null);

                // Without an output Address, no P elements are added.
                var outAddr = outGse.Element(outGse.Name.Namespace + "Address");
                if (outAddr != null)
                {
                    // This query is lazy and evaluated again on each check, so a P added in an
                    // earlier pass already counts.
                    var outPList = outGse.Descendants(outGse.Name.Namespace + "P");
                    // Each physical P is considered in turn.
                    foreach (var P in srcGse.Descendants(srcGse.Name.Namespace + "P"))
                    {
                        // SingleOrDefault throws if the output already has two P elements of the
                        // same type.
                        if (outPList.Where(x => x.Attribute("type").Value == P.Attribute("type").Value).SingleOrDefault() == null)
                        {
                            // The physical P still has its parent, so a copy is added and the
                            // physical document is unchanged.
                            outAddr.Add(P);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// All GSE control blocks of the export are paired by position with the physical ones.
        /// </summary>
        private void AutoMapGCBs(XDocument sclDoc)
        {
            // The physical helper is only read from.
            var srcHelper = new cIedHelper(fpnData.PhysXMLObj);
            // The output helper works on the exported document.
            var ouHelper = new cIedHelper(sclDoc);

            // One index serves both lists.
            int i = 0;

            // The physical list is read by position in the loop.
            var srcGCBlist = srcHelper.GetAllGCBs();

            // Each output control block takes the physical block at the same index.
            foreach (var outGCB in ouHelper.GetAllGCBs())
            {
                // ElementAtOrDefault gives null past the end of the physical list.
                var srcGCB = srcGCBlist.ElementAtOrDefault(i++);
                // The loop ends when the physical list runs out, and the remaining output blocks
                // stay unmapped.
                if (srcGCB == null)
                    break;

                // Private elements are copied from the physical block.
                cIedHelper.CopyAllPrivateTypes(srcGCB, outGCB, null);

                // A missing name becomes an empty oriName.
                var srcGCBName = srcGCB.Attribute("name") != null ? srcGCB.Attribute("name").Value : string.Empty;
                // The path comes from the physical block's parent LN and its LDevice.
                var oriPathCB = GetOriPathCB(srcGCB.Parent);
                // The OriginalPN marker records the physical origin of the output block.
                AddOriginalPN(outGCB, srcGCBName, oriPathCB);

                // The communication GSE is found by control-block name and LDevice inst, where the
                // block's parent is the LN and its grandparent the LDevice.
                XElement srcGse = srcHelper.GetGseElement(srcGCB.Attribute("name").Value, srcGCB.Parent.Parent.Attribute("inst").Value);
                // The same lookup is made in the exported document.
                XElement outGse = ouHelper.GetGseElement(outGCB.Attribute("name").Value, outGCB.Parent.Parent.Attribute("inst").Value);

                // A missing GSE on either side leaves the output GSE as it is.
                MapGSEs(srcGse, outGse);
            }

        }

        /// <summary>
        /// add SMV Inputs
        /// </summary>
        /// <param name="sclDoc">swl doc param</param>
        private void AddSMVInputs(XDocument sclDoc)
        {
            // The output namespace is cached before it is used to find LN and LN0 ancestors below.
            if (fpnData.OutIEDNameSpace == null)
                fpnData.OutIEDNameSpace = cIedHelper.GetNameSpace(fpnData.OutXMLObj);
            // This is the namespace of the OriginalPN marker that AddOriginalPN writes.
            XNamespace subscribedNamespace = "http://www.zallanex-electric.com/FennoZa/XMLSchema";
            // The two support checks below compare the physical and virtual documents.
            var physHelper = new cIedHelper(fpnData.PhysXMLObj);
            var virHelper = new cIedHelper(fpnData.VirtXMLObj);
            // The exported document is searched for the markers.
            var sclHelper = new cIedHelper(sclDoc);

            // If Physical device is PB Supported and Virtual Device is not PB Supported I.E Backleg 
            // Device then Add Inputs Tag to LN0 if parent Or LN if Parent
            if (physHelper.IsPBSupported() && !virHelper.IsPBSupported())
            {
                // SingleOrDefault throws if the physical IED has more than one Inputs element.
                XElement inputsElement =
                    physHelper.GetIedElement().Descendants(fpnData.PhysIEDNameSpace + "Inputs").SingleOrDefault();

                // Without an Inputs element, nothing is added.
                if (inputsElement != null)
                {
                    // Both keys start empty and stay empty unless the parents have the expected
                    // names.
                    string lnClass = string.Empty;
                    string ldInst = string.Empty;
                    // lnClass is taken only when Inputs sits directly in an LN or LN0.
                    if (inputsElement.Parent?.Name == fpnData.PhysIEDNameSpace + "LN0" || inputsElement.Parent?.Name == fpnData.PhysIEDNameSpace + "LN")
                    {
                        // The lnClass attribute is read directly.
                        lnClass = inputsElement.Parent.Attribute("lnClass").Value;
                    }

                    // ldInst is taken only when that LN sits directly in an LDevice.
                    if (inputsElement.Parent?.Parent?.Name == fpnData.PhysIEDNameSpace + "LDevice")
                    {
                        // The inst attribute is read directly.
                        ldInst = inputsElement.Parent.Parent.Attribute("inst").Value;
                    }

                    // Both keys are needed to find the mapped node.
                    if (!string.IsNullOrEmpty(lnClass) && !string.IsNullOrEmpty(ldInst))
                    {
                        // The exported IED is searched for an OriginalPN marker whose oriName
                        // equals the lnClass and whose oriPath equals the bare inst. For example,
                        // lnClass "LLN0" with inst "LD1" needs oriName "LLN0" and oriPath "LD1".
                        XElement maplogicalDevice = sclHelper.GetIedElement().Descendants(subscribedNamespace + "OriginalPN")
                                                    .Where(x => x.Attribute("oriName").Value == lnClass && x.Attribute("oriPath").Value == ldInst).FirstOrDefault();

                        // Without such a marker, nothing is added.
                        if (maplogicalDevice != null)
                        {
                            // The nearest enclosing LN or LN0 of the marker is the target node.
                            XElement outputLNElement = maplogicalDevice.Ancestors()
                                                       .Where(x => x.Name == fpnData.OutIEDNameSpace + "LN0" || x.Name == fpnData.OutIEDNameSpace + "LN").SingleOrDefault();

                            // The node must exist before anything is placed in it.
                            if (outputLNElement != null)
                            {
                                // The lookup uses an unqualified name, so it finds only an Inputs
                                // element in no namespace.
                                XElement targetElement = outputLNElement.Element("Inputs");

                                // Without a target Inputs, the whole physical Inputs element is
                                // inserted.
                                if (targetElement == null)
                                {
                                    // place the inputs before the GSE control so the
                                    // ExtRef elements end up at the right position
                                    XElement targetLN = outputLNElement.Descendants(fpnData.OutIEDNameSpace + "GSEControl").FirstOrDefault();
                                    // Without a GSEControl in the node, no Inputs is added.
                                    if (targetLN != null)
                                    {
                                        // The physical Inputs still has its parent, so a copy is
                                        // inserted and the physical document is unchanged.
                                        targetLN.AddBeforeSelf(inputsElement);
                                    }
                                }
                                else
                                {
                                    // Private children are placed first, ahead of the existing
                                    // content.
                                    targetElement.AddFirst(inputsElement.Elements("Private")); // Add Private Element
                                    // Only SMV ExtRefs are appended, and every ExtRef must carry a
                                    // serviceType, because .Value is read directly.
                                    targetElement.Add(inputsElement.Elements("ExtRef").Where((x) => x.Attribute("serviceType").Value == "SMV").ToList()); // Add only SMV ExtRefs
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// add setting control
        /// </summary>
        /// <param name="sclDoc">swl doc param</param>
        private void AddSettingControl(XDocument sclDoc)
        {
            // The single SettingControl of the physical document is copied next to the first
            // SettingControl of the export, and all but the last in document order are then
            // removed.
            XElement settingControl;
            // SingleOrDefault throws if the physical document holds more than one.
            settingControl =
                fpnData.PhysXMLObj.Descendants(fpnData.PhysIEDNameSpace + "SettingControl").SingleOrDefault();
            // Without a physical SettingControl, the export is left as it is.
            if (settingControl != null)
            {
                // The copy receives the marker, so the physical element stays unchanged.
                XElement originalCB = new XElement(settingControl);
                // The first SettingControl of the export decides where the copy goes.
                var mapSettingControl = sclDoc.Descendants(sclDoc.Root.Name.Namespace + "SettingControl").FirstOrDefault();
                // Without one in the export, the copy is not added.
                if (mapSettingControl != null)
                {
                    // The copy goes into the same parent.
                    var mapSettingControlParent = mapSettingControl.Parent;
                    // oriName stays empty for a SettingControl, and oriPath comes from the
                    // physical parent LN.
                    AddOriginalPN(originalCB, string.Empty, GetOriPathCB(settingControl.Parent));
                    // The copy is added only when that parent exists.
                    if (mapSettingControlParent != null)
                    {
                        // Add appends the copy as the last child of that parent.
                        mapSettingControlParent.Add(originalCB);
                    }
                    // This query is lazy and is evaluated after the copy has been added.
                    var list = sclDoc.Descendants(sclDoc.Root.Name.Namespace + "SettingControl");
                    // With a single SettingControl, nothing is removed.
                    if (list.Count() > 1)
                    {
                        // The elements are materialised before removal so the query does not
                        // change while it is being enumerated.
                        var collection = list.ToArray();
                        // Every entry except the last in document order is removed. When the
                        // copy's parent holds the last SettingControl of the document, the copy is
                        // the one kept.
                        for (int counter = 0; counter < collection.Length - 1; counter++)
                        {
                            // Each earlier SettingControl is removed.
                            collection[counter].Remove();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Adds the original pn.
        /// </summary>
        /// <param name="Elem">The elem.</param>
        /// <param name="oriName">Name of the ori.</param>
        /// <param name="oriPath">The ori path.</param>
        private static void AddOriginalPN(XElement Elem, string oriName, string oriPath)
        {
            // AddOriginalPN puts the Private element first in the block and declares the FennoZa
            // prefix on the marker itself, so the output stays readable on its own. The same
            // element can get more than one marker if it is called twice.
            XNamespace localFennoZa = "http://www.zallanex-electric.com/FennoZa/XMLSchema";
            // The Private uses the namespace of the element that receives it.
            var pElem = new XElement(Elem.Name.Namespace + "Private");
            // This is the marker type that RemoveUnMappedLNs and isFCDAPresent look for.
            pElem.Add(new XAttribute("type", "JaldeMex-FennoZa-OriginalPN"));
            // The OriginalPN element itself is in the marker namespace.
            var origElem = new XElement(localFennoZa + "OriginalPN");
            origElem.Add(new XAttribute(XNamespace.Xmlns + "FennoZa", localFennoZa));
            // These two attributes are what AddSMVInputs later matches on.
            origElem.Add(new XAttribute("oriName", oriName));
            origElem.Add(new XAttribute("oriPath", oriPath));

            // The marker goes inside the Private.
            pElem.Add(origElem);
            Elem.AddFirst(pElem);
        }

        /// <summary>
        /// Gets the ori path cb.
        /// </summary>
        /// <param name="lnElem">The ln elem.</param>
        /// <returns></returns>
        private static string GetOriPathCB(XElement lnElem)
        {
            // The LN must have a parent, otherwise this line throws.
            var ldElem = lnElem.Parent;
            // The path is the LDevice inst, then "/", then the node name from GetLNodeName, for
            // example "LD1/" followed by that name; a missing inst gives a path starting with "/".
            return (ldElem.Attribute("inst") != null ? ldElem.Attribute("inst").Value : string.Empty) + '/'
                + cIedHelper.GetLNodeName(lnElem);
        }

        /// <summary>
        /// validates the SCL schema
        /// </summary>
        /// <param name="sclDoc">swl doc</param>
        private void ValidateSCLSchema(XDocument sclDoc)
        {
            // Without the schema file, export fails before anything is written.
            if (File.Exists(fpnData.SchemaPath))
            {
                // The set holds the single schema used for validation.
                XmlSchemaSet schemas = new XmlSchemaSet();
                try
                {
                    // The schema is registered under the root's namespace, so validation applies
                    // only when the document uses that namespace.
                    schemas.Add(sclDoc.Root.Name.NamespaceName, fpnData.SchemaPath);
                }
                catch (XmlSchemaException schemaException)
                {
                    // A schema that cannot be loaded aborts the export.
                    StringBuilder errorMessage = new StringBuilder();
                    errorMessage.AppendFormat("Invalid Schema: {0}", schemaException.Message.ToString());
                    throw new XmlSchemaException("Invalid Xml schema", schemaException.InnerException);
                }
                // The handler throws on the first error and ends validation there, while warnings
                // are ignored.
                sclDoc.Validate(schemas, (o, e) =>
                {
                    // Only errors abort, not warnings.
                    if (e.Severity == XmlSeverityType.Error)
                    {
                        // The message carries the validator's text.
                        StringBuilder errorMessage = new StringBuilder();
                        errorMessage.AppendFormat("Schema Error: {0}", e.Message.ToString());
                        // The exception leaves the handler and propagates through Validate to
                        // SaveSCLFile.
                        throw new XmlSchemaValidationException(errorMessage.ToString());
                    }
                });
            }
            else
            {
                // A missing schema file ends the export with this exception.
                throw new FileNotFoundException("Unable to find schema files");
            }
        }

        /// <summary>
        /// saves the SCL file
        /// </summary>
        /// <param name="sclDoc">the SCL document</param>
        /// <param name="path">The path.</param>
        private void SaveSCLFile(XDocument sclDoc, string path)
        {
            // Validation comes first, so an invalid document never opens or overwrites the target
            // file.
            ValidateSCLSchema(sclDoc);
            try
            {
                // The output is indented, and line breaks are normalised by the writer.
                XmlWriterSettings settings = new XmlWriterSettings
                {
                    Encoding = new UpperCaseUTF8Encoding(),
                    NewLineHandling = NewLineHandling.Replace,
                    Indent = true
                };

                // XmlWriter.Create replaces an existing file at the path.
                using (XmlWriter writer = XmlWriter.Create(path, settings))
                {
                    // Disposing the writer flushes and closes the file.
                    sclDoc.Save(writer);
                }
            }
            catch (SecurityException secex)
            {
                // Only these four exception types are rewrapped; others, such as IOException, pass
                // through unchanged.
                throw new SecurityException("Not enough permissions to generate the file", secex.InnerException);
            }
            catch (ArgumentNullException argnullex)
            {
                // ArgumentNullException derives from ArgumentException, so its catch must come
                // before the ArgumentException catch.
                throw new ArgumentNullException("File path not provided", argnullex.InnerException);
            }
            catch (ArgumentException argex)
            {
                // Other invalid paths are reported here.
                throw new ArgumentException("Invalid file path", argex.InnerException);
            }
            catch (DirectoryNotFoundException direx)
            {
                // A missing folder in the path is reported here.
                throw new DirectoryNotFoundException("Invalid directory in the path", direx.InnerException);
            }
        }

        /// <summary>Opens the project.</summary>
        /// <param name="projectPath">The project path.</param>
        public static string OpenProject(string projectPath)
        {
            // Each open extracts into its own new folder under ProjectData in the application
            // temporary folder and returns that folder's path. Folders from earlier opens are not
            // removed here.
            DirectoryInfo baseTempDir = new DirectoryInfo(Path.Combine(PathUtils.GetAppTempFolder(), "ProjectData"));
            if (!baseTempDir.Exists)
            {
                // The base folder is created on first use.
                baseTempDir = Directory.CreateDirectory(baseTempDir.FullName);
            }
            // The folder name is the project file name plus a GUID, for example "Plant" plus a
            // GUID for "Plant.fpn", so repeated opens never share a folder.
            DirectoryInfo tempDir = baseTempDir.CreateSubdirectory(Path.GetFileNameWithoutExtension(projectPath) + Guid.NewGuid().ToString());
            // open the zip file
            using (ZipFile zipFile = new ZipFile(projectPath))
            {
                // enumerate the zipped files
                foreach (ZipEntry zipEntry in zipFile)
                {
                    //  only if a file
                    if (zipEntry.IsFile)
                    {
                        // create the reader
                        using (BinaryReader reader = new BinaryReader(zipFile.GetInputStream(zipEntry)))
                        {
                            // create the output file name
                            var tmpFileName = zipEntry.Name;
                            // if there are folders or a drive in the name then keep only the file name
                            tmpFileName = Path.GetFileName(tmpFileName);
                            // Entries whose name ends in a separator give no file name and are
                            // skipped.
                            if (string.IsNullOrEmpty(tmpFileName))
                                continue;
                            // Only the file name part of the entry is kept, and the full path is
                            // resolved.
                            var outputFilePath = Path.GetFullPath(Path.Combine(tempDir.FullName, tmpFileName));
                            // the file has to be written directly into the temporary folder
                            if (!string.Equals(Path.GetDirectoryName(outputFilePath),
                                tempDir.FullName.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar),
                                StringComparison.OrdinalIgnoreCase))
                                continue;
                            // create the output file stream
                            using (FileStream fileWriter = new FileStream(outputFilePath, FileMode.CreateNew))
                            {
                                // create the binary writer
                                using (BinaryWriter writer = new BinaryWriter(fileWriter))
                                {
                                    // create a buffer
                                    byte[] data = new byte[4096];
                                    // read from the stream 
                                    int size;
                                    // The entry is copied in 4096-byte chunks until Read returns
                                    // 0. FileMode.CreateNew throws if two entries in different
                                    // archive folders share a file name.
                                    while ((size = reader.Read(data, 0, data.Length)) != 0) //  write to the output file
                                        writer.Write(data, 0, size); //  write to the file 
                                }
                            }
                        }
                    }
                }
            }
            // The caller loads the project files from this folder.
            return tempDir.FullName;
        }
    } //  end of class cFPNSerializer
} //  end of namespace FPNLib
