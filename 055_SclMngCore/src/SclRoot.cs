/*
 * Loads an SCL file into an XDocument plus a typed SCL model and exposes queries and edits on
 * both. Loading has two phases: BuildSclRootLite picks the file type from the extension, creates
 * the change set, progress wrapper and element manager, parses the XML, builds the XPath helper
 * and reads the schema version, leaving the model null. CompleSclBuild then builds the SCL tree
 * from the root element and links it back. BuildSclRoot runs both phases, and GetSCL runs the
 * second one on demand. The instance also keeps named text generation streams, written out apart
 * from the SCL file itself.
 */
using System;
using SCLLib;
using System.IO;

using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using SclMng.Core;

namespace SclMng.Core
{
    public class SclRoot
    {
        /// <summary>
        /// Set once from the file extension; decides which IED lookup rules apply.
        /// </summary>
        SclDef.SCL_ENTITY SclFileType;
        FileInfo SclFileInfo;
        /// <summary>
        /// Inserted before the extension when Write is asked to add a postfix; null until set.
        /// </summary>
        string SclFilenamePostfix_;
        bool SclUpdated_;
        public string SclFilenamePostfix
        {
            get { return SclFilenamePostfix_; }
            set { SclFilenamePostfix_ = value; }
        }
        public bool SclUpdated
        {
            get { return SclUpdated_; }
            set { SclUpdated_ = value; }
        }

        SclSchemaVersion SchemaVersion;
        XDocument SclXdocument;

        SclElementMng ElementMng;
        /// <summary>
        /// Typed model; null after the lite build until CompleSclBuild fills it.
        /// </summary>
        SCL Scl;
        SCLLib.cSCL XPathQuery;
        /// <summary>
        /// Text outputs keyed by stream name; created on first use and written out by
        /// WriteAllNoSclGeneration.
        /// </summary>
        Dictionary<string, NoSclBuilder> DictNoSclBuilder;

        /// <summary>
        /// Private, so instances come only from BuildSclRootLite, which passes a null model.
        /// </summary>
        private SclRoot(FileInfo sclFileInfo, SclDef.SCL_ENTITY sclFileType, SclSchemaVersion schemaVersion, SCLLib.cSCL xpathQuery, XDocument xDocument, SclElementMng elementMng, SCL scl)
        {
            this.SclFileInfo = sclFileInfo;
            this.SclFileType = sclFileType;
            this.SclFilenamePostfix_ = null;
            this.SclUpdated_ = false;
            this.SchemaVersion = schemaVersion;
            this.XPathQuery = xpathQuery;
            this.SclXdocument = xDocument;
            this.DictNoSclBuilder = new Dictionary<string, NoSclBuilder>();
            ElementMng = elementMng;
            this.Scl = scl;

        }

        public SclDef.SCL_ENTITY GetSclFileType()
        {
            return SclFileType;
        }
        public SclSchemaVersion GetSchemaVersion()
        {
            return SchemaVersion;
        }
        public SCLLib.cSCL GetXpathQuery()
        {
            return XPathQuery;
        }
        public string GetInputFileName()
        {
            return SclFileInfo.Name;
        }
        public XDocument GetXDocument()
        {
            return SclXdocument;
        }
        /// <summary>
        /// Lazily completes the second build phase, so a root from the lite build still yields a
        /// model here.
        /// </summary>
        public SCL GetSCL()
        {
            if (Scl == null)
            {
                CompleSclBuild(this);
            }
            return Scl;
        }


        /// <summary>
        /// Reads Scl directly, so it needs the full build (BuildSclRoot or an earlier GetSCL).
        /// Returns an IED only for ICD, CID or IID files whose model has both Communication and
        /// DataTypeTemplates.
        /// </summary>
        public IED GetSingleIEDScl()
        {
            IED ied = null;
            if (SclFileType == SclDef.SCL_ENTITY.SCL_ICD || SclFileType == SclDef.SCL_ENTITY.SCL_CID || SclFileType == SclDef.SCL_ENTITY.SCL_IID)
            {
                if (Scl.GetCommunication() != null && Scl.GetDataTypeTemplates() != null)
                {
                    ied = Scl.GetIED();
                }
            }

            return ied;
        }
        public bool IsSingleIedScd()
        {
            bool ret = false;
            XElement ied = this.GetXElemIED();
            if (ied != null)
            {
                ret = true;
            }
            return ret;
        }
        /// <summary>
        /// True whenever the located IED is not named with the ICD placeholder name, including when
        /// no IED is found at all.
        /// </summary>
        public bool IsIidOrCid()
        {
            XElement ied = this.GetXElemIED();
            if (IsIcd(ied))
            {
                return false;
            }
            return true;
        }
        public bool IsIcd()
        {
            XElement ied = this.GetXElemIED();
            return IsIcd(ied);
        }

        /// <summary>
        /// An IED counts as an ICD when its name attribute equals SclDef.SCL_V_ICD_IEDNAME; null
        /// gives false.
        /// </summary>
        private bool IsIcd(XElement ied)
        {
            bool ret = false;
            if (ied != null && ied.Attribute(SclDef.SCL_A_name).Value == SclDef.SCL_V_ICD_IEDNAME)
            {
                ret = true;
            }

            return ret;
        }

        /// <summary>
        /// The loop runs once and serves only as a block to break out of. Each check requires
        /// exactly one matching direct child of the root, so zero or duplicate elements fail.
        /// </summary>
        bool CheckCommunicationAndDatatypeTemplate(XDocument doc)
        {
            bool ret = false;
            while (true)
            {
                if ((from el in doc.Root.Elements(SclDef.ns_scl + SclDef.SCL_E_Communication)
                     where el.Name.LocalName == SclDef.SCL_E_Communication
                     select el).Count() != 1)
                {
                    break;
                }
                if ((from el in doc.Root.Elements(SclDef.ns_scl + SclDef.SCL_E_DataTypeTemplates)
                     where el.Name.LocalName == SclDef.SCL_E_DataTypeTemplates
                     select el).Count() != 1)
                {
                    break;
                }
                ret = true;
                break;
            }



            return ret;
        }

        /// <summary>
        /// Collects every IED element anywhere in the document, not only direct children of the
        /// root.
        /// </summary>
        public List<XElement> GetXElemIEDs()
        {
            List<XElement> lied = new List<XElement>();
            return (from ied in SclXdocument.Descendants(SclDef.ns_scl + SclDef.SCL_E_IED)
                    select ied
                         ).ToList();
        }

        /// <summary>
        /// Single-IED files must pass the Communication and DataTypeTemplates check and then have
        /// exactly one direct IED child whose name equals iedname. SCD files search all IED
        /// descendants instead. Any other type, no match or several matches return null.
        /// </summary>
        public XElement GetXElemIED(string iedname=null)
        {
            XElement ret = null;
            if (SclFileType == SclDef.SCL_ENTITY.SCL_ICD ||
                SclFileType == SclDef.SCL_ENTITY.SCL_CID ||
                SclFileType == SclDef.SCL_ENTITY.SCL_IID)
            {
                
                if (CheckCommunicationAndDatatypeTemplate(SclXdocument))
                {
                    var cl= (from ied in SclXdocument.Root.Elements(SclDef.ns_scl + SclDef.SCL_E_IED)
                         where ied.Attribute(SclDef.SCL_A_name).Value==iedname
                       select ied);
                    if (cl.Count() ==1)
                    {
                        XElement xel = cl.First();
                        if (iedname == null || ((string)xel.Attribute(SclDef.SCL_A_name) == iedname))
                        { ret = xel; }
                    }
                }
            }
            else if (SclFileType == SclDef.SCL_ENTITY.SCL_SCD)
            {
                var cl = (from ied in GetXElemIEDs()
                          where ied.Attribute(SclDef.SCL_A_name).Value==iedname
                          select ied).ToList();
                if (cl.Count() ==1)
                {
                    ret = cl.First();
                }
            }
            return ret;

        }

        /// <summary>
        /// Uses the same source as GetSingleIEDScl, split by name. This returns the IED only when
        /// it carries the ICD placeholder name; GetIidOrCid returns it only when it does not.
        /// </summary>
        public IED GetIcd()
        {
            IED singleied = GetSingleIEDScl();
            IED ret = null;
            if (singleied != null)
            {
                if (singleied.SclAname == SclDef.SCL_V_ICD_IEDNAME)
                {
                    ret = singleied;
                }
            }
            return ret;
        }
        public IED GetIidOrCid()
        {
            IED singleied = GetSingleIEDScl();
            IED ret = null;
            if (singleied != null)
            {
                if (singleied.SclAname != SclDef.SCL_V_ICD_IEDNAME)
                {
                    ret = singleied;
                }
            }
            return ret;
        }

        /// <summary>
        /// Like GetSingleIEDScl, this needs the full build because it reads Scl directly.
        /// </summary>
        public bool IsScd()
        {
            bool ret = false;
            if (SclFileType == SclDef.SCL_ENTITY.SCL_SCD)
            {
                if (Scl.GetCommunication() != null && Scl.GetDataTypeTemplates() != null)
                {
                    ret = true;
                }
            }
            return ret;
        }

        /// <summary>
        /// The change-set accessors below all delegate to the change set held by the element
        /// manager created at load time.
        /// </summary>
        public string GetSclChangeSetValue()
        {
            return ElementMng.GetChangetSet().Name;
        }

        public void SetSclChangeSetValue(string value)
        {
            ElementMng.GetChangetSet().Name = value;
        }

        public int IncSclChangeSetNo()
        {
            return ElementMng.GetChangetSet().GetAndIncNo();
        }

        public int GetSclChangeSetNo()
        {
            return ElementMng.GetChangetSet().GetNo();
        }
        /// <summary>
        /// Reads the tool parameter Private of the IED and parses it into transformation
        /// identifiers; a null parse result becomes an empty list.
        /// </summary>
        public List<string> GetTransformationStrList(IED ied)
        {
            List<string> retList = new List<string>();
            Private scltool = null;
            var trList = SclTransformationUpdatePluginId.GetTransformationConfigList(ied.GetPrivate(SclDef.SCL_V_IED_type_ZallanexSclMngToolParam, out scltool));
            if (trList == null)
            {
                return retList;
            }
            return trList;
        }
        /// <summary>
        /// XElement variant: searches all Private descendants of the IED with the tool parameter
        /// type and parses only when exactly one exists. A null IED, or zero or several matches,
        /// give an empty list.
        /// </summary>
        public List<string> GetTransformationStrList(XElement ied)
        {
            List<string> retList = new List<string>();
            if (ied != null)
            {
                var elems = from el in ied.Descendants(SclDef.ns_scl + SclDef.SCL_E_Private)
                            where (string)el.Attribute("type") == SclDef.SCL_V_IED_type_ZallanexSclMngToolParam
                            select el;
                if (elems.Count() == 1)
                {
                    retList = SclTransformationUpdatePluginId.GetTransformationConfigList(elems.First().Value);
                }
            }
            return retList;
        }

        public List<string> GetTransformationStrList(string iedname)
        {
            List<string> retList = new List<string>();
            XElement ied = GetXElemIED(iedname);
            return GetTransformationStrList(ied);
        }

        /// <summary>
        /// Records the running assembly's file name and a fixed version string as IED Privates. If
        /// the file name cannot be obtained, the name stays "SclMng".
        /// </summary>
        void AddToolsInfo(IED ied)
        {
            Uri uri = new Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase.ToString());
            string strVersion = "1.0.0.0";
            string exename = "SclMng";
            try
            {
                FileInfo file = new FileInfo(uri.AbsolutePath);
                if (file != null)
                {
                    exename = file.Name;
                }
            }
            catch { }
            ied.AddOrUpdatePrivate(SclDef.SCL_V_IED_type_ZallanexSclMngToolID, exename);
            ied.AddOrUpdatePrivate(SclDef.SCL_V_IED_type_ZallanexSclMngToolVersion, strVersion);
        }

        /// <summary>
        /// Keeps the IED's tool parameter Private as a comma-joined list of transformation
        /// identifiers. Adding an identifier already present, or removing one that is absent,
        /// changes nothing. Example: with "A" stored, adding "B" writes "A,B". Removing "A" and
        /// then "B" empties the list and deletes the ID, version and parameter Privates.
        /// </summary>
        public void UpdateToolsInfo(IED ied, String transformationStr, bool add)
        {
            Private scltool = null;
            
            List<string> trList = GetTransformationStrList(ied);
            if (add)
            {
                if (!trList.Contains(transformationStr))
                {
                    trList.Add(transformationStr);
                    ied.AddOrUpdatePrivate(SclDef.SCL_V_IED_type_ZallanexSclMngToolParam, string.Join(",", trList.ToArray()));
                    // Only the first identifier added also stamps the tool ID and version.
                    if (trList.Count == 1)
                    {
                        AddToolsInfo(ied);
                        
                    }
                }
            }
            else
            {
                if (trList.Contains(transformationStr))
                {
                    trList.Remove(transformationStr);
                    ied.AddOrUpdatePrivate(SclDef.SCL_V_IED_type_ZallanexSclMngToolParam, string.Join(",", trList.ToArray()));
                    // The parameter Private is rewritten empty just above and then removed here,
                    // together with the tool ID and version.
                    if (trList.Count == 0)
                    {
                        ied.GetPrivate( SclDef.SCL_V_IED_type_ZallanexSclMngToolID, out scltool);
                        if (scltool != null)
                        {
                            ied.RemovePrivate(scltool);
                        }
                        ied.GetPrivate(SclDef.SCL_V_IED_type_ZallanexSclMngToolVersion, out scltool);
                        if (scltool != null)
                        {
                            ied.RemovePrivate(scltool);
                        }
                        ied.GetPrivate(SclDef.SCL_V_IED_type_ZallanexSclMngToolParam, out scltool);
                        if (scltool != null)
                        {
                            ied.RemovePrivate(scltool);
                        }

                    }
                }
            }
        }

        /// <summary>
        /// Creates a UTF-8 builder the first time a name is used and reuses it afterwards.
        /// </summary>
        NoSclBuilder CreateOrGetGenerationStream(string name)
        {
            NoSclBuilder noScl=null;
            if (!DictNoSclBuilder.TryGetValue(name, out noScl))
            {
                noScl = NoSclBuilder.Create(name, NoSclBuilder.NoSclBuilder_ENTITY.NOSCL_UTF8);
               
                DictNoSclBuilder.Add(name, noScl);
               
            }
            return noScl;
        }

        /// <summary>
        /// Returns 0 when no stream with that name exists.
        /// </summary>
        public UInt32 GetCRC32GenerationStream(string name)
        {
            UInt32 ret = 0;
            NoSclBuilder nosclb = null;
            if (DictNoSclBuilder.TryGetValue(name, out nosclb))
            {
                ret = nosclb.GetCRC32();
            }
            return ret;
        }

        /// <summary>
        /// Returns null for an unknown name instead of creating a stream.
        /// </summary>
        public NoSclBuilder GetGenerationStream(string name)
        {
            NoSclBuilder nosclb = null;
            DictNoSclBuilder.TryGetValue(name, out nosclb);
            return nosclb;
        }


        /// <summary>
        /// Writing text under a new name starts a new stream, so streams are created purely by
        /// writing to them.
        /// </summary>
        public void AddTextToGenerationStream(string name, string value)
        {
            NoSclBuilder nosclb = null;
            if (!DictNoSclBuilder.TryGetValue(name, out nosclb))
            {
                nosclb=CreateOrGetGenerationStream(name);
            }
            if (nosclb != null)
            {
                nosclb.AddText(value);
            }
        }

        /// <summary>
        /// Dumps every stream into the directory and keeps going after a failure, returning false
        /// if any dump fails. A null or missing directory writes nothing and returns true.
        /// </summary>
        public bool WriteAllNoSclGeneration(DirectoryInfo saveDirectoryInfo)
        {
            bool ret = true;
            if (saveDirectoryInfo != null && saveDirectoryInfo.Exists)
            {
               foreach (var pair in DictNoSclBuilder)
                {
                    if (!pair.Value.Dump(saveDirectoryInfo.FullName))
                    {
                        logger.Error(saveDirectoryInfo.FullName);
                        ret = false;
                    }
                        
                }
                    
            }
                return ret;
        }

        /// <summary>
        /// Lower-cases the extension and only considers dotted four-character ones. For example,
        /// "Plant.SCD" passes ".scd" to GeSclType, while ".xml5" stays unknown.
        /// </summary>
        private static SclDef.SCL_ENTITY GetFileType(FileInfo sclFilename)
        {
            string ext = sclFilename.Extension.ToLower();
            SclDef.SCL_ENTITY type = SclDef.SCL_ENTITY.SCL_UNkNOWN;
            if (ext.StartsWith(".") && ext.Length == 4)
            {
                type = GeSclType(ext);
            }
            return type;
        }

        static NLog.Logger logger = NLog.LogManager.GetCurrentClassLogger();



        /// <summary>
        /// Compares exactly against the SclDef extension constants; anything else, including a
        /// different case, gives SCL_UNkNOWN.
        /// </summary>
        public static SclDef.SCL_ENTITY GeSclType(string extension)
        {
            SclDef.SCL_ENTITY type = SclDef.SCL_ENTITY.SCL_UNkNOWN;
            if (extension == SclDef.SCL_ICD_ext)
            {
                type = SclDef.SCL_ENTITY.SCL_ICD;
            }
            else if (extension == SclDef.SCL_IID_ext)
            {
                type = SclDef.SCL_ENTITY.SCL_IID;
            }
            else if (extension == SclDef.SCL_CID_ext)
            {
                type = SclDef.SCL_ENTITY.SCL_CID;
            }
            else if (extension == SclDef.SCL_SCD_ext)
            {
                type = SclDef.SCL_ENTITY.SCL_SCD;
            }
            return type;
        }


        /// <summary>
        /// Saves the XDocument as directory + base name + optional postfix + original extension;
        /// for example, "plant.scd" with postfix "_v2" becomes "plant_v2.scd", and a null postfix
        /// adds nothing. Returns the full path, or null if building the path or saving throws.
        /// </summary>
        public string Write(DirectoryInfo saveDirectoryInfo, bool addPostfix = false)
        {         
            string ret = null;
            string postfix = addPostfix==true?SclFilenamePostfix_:"";
            try
            {

                FileInfo fileInfo = new FileInfo(saveDirectoryInfo.FullName + Path.DirectorySeparatorChar + Path.GetFileNameWithoutExtension(SclFileInfo.Name) + postfix + SclFileInfo.Extension);
                SclXdocument.Save(fileInfo.FullName);
                logger.Trace("Write:" + fileInfo.FullName);
                ret = fileInfo.FullName;
            }
            catch
            {
                logger.Error(ret);
            }
            return ret;
        }

        /// <summary>
        /// A null name or a missing file returns null without throwing.
        /// </summary>
        public static SclRoot BuildSclRoot(string sclFileName)
        {
            SclRoot sclroot = null;
            if (sclFileName != null)
            {
                FileInfo fileinfo = new FileInfo(sclFileName);
                if (fileinfo.Exists)
				{ 
                    sclroot = BuildSclRootLite(fileinfo,null);
                    if (sclroot != null)
                    {
                        CompleSclBuild(sclroot);
                    }
                }
                
            }
            return sclroot;

        }

        /// <summary>
        /// Runs the lite build and, if it succeeds, builds the typed model right away; progress is
        /// optional.
        /// </summary>
        public static SclRoot BuildSclRoot( FileInfo sclFileInfo, System.IProgress<TransformationEngineCreateProgress> progress=null)
        {
            SclRoot sclroot = null;

            
            sclroot = BuildSclRootLite(sclFileInfo, progress);
            if (sclroot != null)
            {
                CompleSclBuild(sclroot);
            }

            return sclroot;

        }

        /// <summary>
        /// Builds the SCL element tree from the document root through the element manager. It
        /// registers the tree with the manager and links it to this root before BuildExtension
        /// runs, then reports the last build step. If creation returns null, Scl stays null.
        /// </summary>
        static void CompleSclBuild(SclRoot sclRoot)
        {
            SCL scl;
            scl = SCL.CreateAndAddToList(null, sclRoot.SclXdocument.Root, null, false, null, SclElement.SclPosition.After, sclRoot.ElementMng,null);


            if (scl != null)
            {
                sclRoot.ElementMng.SetSCL(scl);
                scl.SetRoot(sclRoot);
                sclRoot.Scl = scl;
                scl.BuildExtension();
                sclRoot.ElementMng.GetProgress().Update(TransformationEngineCreateProgress.SclRootStep.BuildModelPhs2);
                
            }

        }

        /// <summary>
        /// Returns null for a missing file, an unknown extension or a null schema version. Only
        /// SclParserException is caught and logged; other exceptions from loading, such as
        /// malformed XML, reach the caller.
        /// </summary>
        public static SclRoot BuildSclRootLite(FileInfo sclFileInfo, System.IProgress<TransformationEngineCreateProgress> progress = null)
        {
            SclRoot sclroot = null;
            XDocument xDocument = null;
            if (sclFileInfo != null && sclFileInfo.Exists)
            {
                SclDef.SCL_ENTITY type = GetFileType(sclFileInfo);
                if (type != SclDef.SCL_ENTITY.SCL_UNkNOWN)
                {
                    try
                    {

                        logger.Trace("Load:" + sclFileInfo.FullName);
                        SclChangeSet sclChangeSet = new SclChangeSet(SclChangeSet.DefaultChangeSetName);
                        SclProgress progressScl = SclProgress.Create(progress);
                        SclElementMng sclElementMng = SclElementMng.CreateSclElemMng(sclChangeSet, progressScl);
                        if (sclChangeSet != null && progressScl != null && sclElementMng != null)
                        {
                            // Reports Load before parsing and BuildModelPhs1 once the schema
                            // version is known, so a listener sees the steps in enum order.
                            sclElementMng.GetProgress().Update(SclMng.Core.TransformationEngineCreateProgress.SclRootStep.Load);
                            xDocument = XDocument.Load(sclFileInfo.FullName);

                            if (xDocument != null)
                            {

                                // The XPath helper and the schema version are both taken from the
                                // freshly loaded document.
                                SCLLib.cSCL xpath = cSCL.Build(xDocument);
                                
                                SclSchemaVersion sclVersion = SclSchema.GetVersion(xDocument);
                                if (sclVersion != null)
                                {
                                    sclElementMng.GetProgress().Update(SclMng.Core.TransformationEngineCreateProgress.SclRootStep.BuildModelPhs1);
                                    SCL sclScl = null;
                                    
                                    sclroot = new SclRoot(sclFileInfo, type, sclVersion, xpath, xDocument, sclElementMng, sclScl);




                                }

                            }
                        }


                    }
                    catch (SclParserException e)
                    {
                        logger.Error<SclParserException>(e);
                    }
                }

            }

            return sclroot;

        }
    }
}
