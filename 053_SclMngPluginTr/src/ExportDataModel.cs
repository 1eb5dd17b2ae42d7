/*
 * Writes a text listing of an IED's 61850 data model into a named generation stream held by
 * SclRoot. TransformationStart must run first, because it stores the root and the stream name that
 * every dump method writes through. TransformationUpdate picks a mode from its parameters and
 * calls DumpAttribute, which walks each logical device under the IED's first access point and
 * hands the DOs of each LN0 and LN to DumpDO. DumpDO and DumpSDO recurse through DOTypes, and in
 * attribute mode DumpDA and DumpBDA recurse through DATypes, each writing one line per element. A
 * second walk builds Ref61850 objects for data objects and their SDO chains.
 */
using SclMng.Core;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml.Linq;

namespace SclMng.Plugin.Tr
{
    /// <summary>
    /// Export DataObject data model or data attributes of an IED into a text generation stream
    /// </summary>
    public class ExportDataModel : SclMngTBase
    {
        //logger definition
        static NLog.Logger Logger = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Parameter key read as a boolean; if any boolean value is present for it, data attributes
        /// are dumped.
        /// </summary>
        static readonly string ParamDumpAttribute = "a";

        /// <summary>
        /// Parameter key for the data object mode; it gives the same output as passing no
        /// parameters at all.
        /// </summary>
        static readonly string ParamDumpObject = "o";

        /// <summary>
        /// Name of the generation stream that every dump line goes to; TransformationStart sets it
        /// to the plugin's friendly name.
        /// </summary>
        private string NoSclStream;

        /// <summary>
        /// Root passed to TransformationStart; it owns the generation stream that the dump methods
        /// append to.
        /// </summary>
        private SclRoot SclRoot;

        /// <summary>
        /// Build an ExportDataModel
        /// </summary>
        public ExportDataModel() : base()
        {
            // Builds the plugin identity from reference 2.2 and version 1.0; the friendly name
            // "ExportDataModel" passed below is later reused as the output stream name.
            SclMng.Core.SclTransformationPluginReference PlugReference = SclTransformationPluginReference.Build(2, 2);
            SclMng.Core.SclTransformationPluginVersion PlugVersion = SclTransformationPluginVersion.Build(1, 0);
            SclMng.Core.SclTransformationPluginKey PlugKey = SclTransformationPluginKey.Build(PlugReference, PlugVersion);
            SclTransformationPluginId_ = SclTransformationUpdatePluginId.Build(PlugKey,
                SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.SCL_TRANSFORMATION_UPDATE_ORIGIN_OEM,
                "ExportDataModel",
                "Export 61850 data:a(attributes):s(model structure):c(lib61850 config)");
        }

        #region SclTransformationPluginInterface
        /// <summary>
        /// Initailize or reset the plugin before applying changes.
        /// Use only private globals
        /// </summary>
        /// <param name="sclRoot">The unchanged scd configuration. No scl update is needed; read only access to all elements</param>
        /// <param name="transformationCat">transformation update category</param>
        /// <param name="param">configuration paramter</param>
        /// <returns>true if success</returns>
        public override bool TransformationStart(SclRoot sclRoot, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN updateOrigin, SclTransformationParameterS param = null)
        {
            // Stored for the dump methods, which reach the generation stream only through this
            // field.
            SclRoot = sclRoot;
            // Create the one unique output stream
            NoSclStream = SclTransformationPluginId_.FriendlyName;
            return true;
        }
        /// <summary>
        /// Nothing to release here; all output has already been appended to the stream by the time
        /// this is called.
        /// </summary>
        public override bool TransformationEnd()
        {
            return true;
        }

        /// <summary>
        /// Dump into a file (NoSclStream) bdalist, name and fc list
        /// </summary>
        /// <param name="lBDA"></param>
        /// <param name="dAPrefix"></param>
        private void DumpBDA(ReadOnlyCollection<SclMng.Core.BDA> lBDA, string fc, string dAPrefix)
        {
            // BDAs carry no functional constraint of their own, so the fc of the enclosing DA is
            // passed down and repeated on every nested line.
            foreach (SclMng.Core.BDA lBDA2 in lBDA)
            {
                SclMng.Core.DAType lDAType = lBDA2.GetLinkedDAType();
                // The path grows by one segment per level; for example, prefix
                // P1LD0/LLN0.Mod.origin with BDA orCat and fc ST writes
                // "P1LD0/LLN0.Mod.origin.orCat [ST]".
                string dabda = dAPrefix + "." + lBDA2.SclAname;
                SclRoot.AddTextToGenerationStream(
                    NoSclStream,
                    dabda + " [" + fc + "]" +
                    Environment.NewLine);
                // A linked DAType marks a structured member, so its own BDAs are dumped under the
                // extended path, after the line for the member itself.
                if (lDAType != null)
                {
                    DumpBDA(lDAType.GetBDAs(), fc, dabda);
                }
                else
                {
                    // With no DAType, a member that still has a bType is a basic leaf; only a
                    // member with neither a DAType nor a bType is logged.
                    if (string.IsNullOrEmpty(lBDA2.SclAbType))
                    {//no associated BDA
                        Logger.Warn(dAPrefix + ":" + lBDA2.SclAname + ": no associated DAType");
                    }
                }
            }
        }

        /// <summary>
        /// Dump into a file (NoSclStream) dalist, name and fc list
        /// </summary>
        /// <param name="lDA"></param>
        /// <param name="dOPrefix"></param>
        private void DumpDA(ReadOnlyCollection<SclMng.Core.DA> lDA, string dOPrefix)
        {
            // Writes one line per DA, such as "P1LD0/LLN0.Mod.stVal [ST]", followed by its
            // structure if it has one.
            foreach (SclMng.Core.DA lDA2 in lDA)
            {
                SclMng.Core.DAType lDAType = lDA2.GetLinkedDAType();
                string dad = dOPrefix + "." + lDA2.SclAname;
                SclRoot.AddTextToGenerationStream(
                    NoSclStream,
                    dad + " [" + lDA2.SclAfc + "]" +
                    Environment.NewLine);

                // For a structured DA, its BDAs inherit this DA's fc.
                if (lDAType != null)
                {
                    DumpBDA(lDAType.GetBDAs(), lDA2.SclAfc, dad);
                }
                else
                {
                    // Same rule as in DumpBDA: a warning is logged only when there is neither a
                    // linked DAType nor a bType.
                    if (string.IsNullOrEmpty(lDA2.SclAbType))
                    {
                        Logger.Warn(dad + ":" + lDA2.SclAname + ": no associated DAType");
                    }
                }
            }
        }

        /// <summary>
        /// Dump into a file (NoSclStream) Dalist, name and fc list + optional IOP info for SDOs collections
        /// </summary>
        /// <param name="dumpDA"></param>
        /// <param name="lSDI">SDI collection containing optional IOP infos</param>
        /// <param name="lSDO"></param>
        /// <param name="dOPrefix"></param>
        private void DumpSDO(bool dumpDA, ReadOnlyCollection<SclMng.Core.SDI> lSDI, ReadOnlyCollection<SclMng.Core.SDO> lSDO, string dOPrefix)
        {
            // Follows the same scheme as DumpDO one level down; lSDI is the SDI list of the
            // matching instance in the parent, or null when there was none.
            foreach (SclMng.Core.SDO lSDO2 in lSDO)
            {
                SclMng.Core.Private lPrivate = null;
                SclMng.Core.SDI lSDI2 = null;
                if (lSDI != null)
                {
                    // Type SDOs are paired with instance SDIs by name, and the first SDI with an
                    // equal name is used.
                    lSDI2 = lSDI.FirstOrDefault(a => a.SclAname.Equals(lSDO2.SclAname));
                }
                if (lSDI2 != null)
                {
                    // The IOP Private is looked up on the SDI; if it is absent, lPrivate stays
                    // null and only the bare ";" is written.
                    lSDI2.GetPrivate("JaldeMex-FennoZa-OriginalPN", out lPrivate);
                }
                SclMng.Core.DOType lDOType = lSDO2.GetLinkedDOType();
                string dosdo = dOPrefix + "." + lSDO2.SclAname;
                if (lDOType != null)
                {
                    // Nested SDOs are dumped before this SDO's own line or its DAs, so deeper
                    // paths appear above their parent in the output. The matching SDI's children
                    // are passed down so that the name pairing continues at the next level.
                    DumpSDO(dumpDA, (lSDI2 != null) ? (lSDI2.GetSDIs()) : null, lDOType.GetSDOs(), dosdo);
                    if (dumpDA)
                    {
                        DumpDA(lDOType.GetDAs(), dosdo);
                    }
                    else
                    {
                        // Line format in object mode is the path, then ";", then an optional
                        // "oriPath/oriName", for example "P1LD0/GGIO1.Ind4.x;SwGGIO1$ST/Ind4$t".
                        string iop = ";";
                        if (lPrivate != null)
                        {//IOP
                            //<Private type="JaldeMex-FennoZa-OriginalPN">
                            //  <orName oriPath="SwGGIO1$ST" oriName="Ind4$t"/>
                            //</Private>
                            XElement orNamePath = lPrivate.GetXElement().FirstNode as XElement;
                            // Only the first child node of the Private is read, cast to an
                            // element; its two attributes are joined with "/".
                            iop = iop + orNamePath.Attribute("oriPath").Value + "/" + orNamePath.Attribute("oriName").Value;

                        }
                        SclRoot.AddTextToGenerationStream(
                            NoSclStream,
                            dosdo +
                            iop + Environment.NewLine);
                    }
                }
                else
                {
                    // An SDO with no linked DOType is logged and skipped, and so are any children
                    // it has.
                    Logger.Warn(dosdo + ":" + lSDO2.SclAname + ": no associated DOType");
                }
            }
        }

        /// <summary>
        /// Dump into a file (NoSclStream) Dalist, name and fc list + optional IOP info for DOs collections
        /// </summary>
        /// <param name="dumpDA"></param>
        /// <param name="lDOI">DOI collection containing optional IOP infos</param>
        /// <param name="lDO"></param>
        /// <param name="lNodePrefix"></param>
        private void DumpDO(bool dumpDA, ReadOnlyCollection<SclMng.Core.DOI> lDOI, ReadOnlyCollection<SclMng.Core.DO> lDO, string lNodePrefix)
        {
            // Walks the DOs of an LNodeType and pairs each one with the DOI of the same name on
            // the LN instance.
            foreach (SclMng.Core.DO lDO2 in lDO)
            {
                SclMng.Core.Private lPrivate = null;
                // The first DOI whose name equals the type DO's name supplies the instance data;
                // if none matches, lDOI2 stays null.
                SclMng.Core.DOI lDOI2 = lDOI.FirstOrDefault(a => a.SclAname.Equals(lDO2.SclAname));
                if (lDOI2 != null)
                {
                    lDOI2.GetPrivate("JaldeMex-FennoZa-OriginalPN", out lPrivate);
                }
                SclMng.Core.DOType lDOType = lDO2.GetLinkedDOType();
                string lndo = lNodePrefix + "." + lDO2.SclAname;
                if (lDOType != null)
                {
                    // SDOs are dumped first, then either the DAs or the single line for this DO;
                    // the DOI's SDIs, if there are any, are passed into the recursion.
                    DumpSDO(dumpDA, (lDOI2 != null) ? (lDOI2.GetSDIs()) : null, lDOType.GetSDOs(), lndo);
                    if (dumpDA)
                    {
                        DumpDA(lDOType.GetDAs(), lndo);
                    }
                    else
                    {
                        // For example, DO Mod of LLN0 in P1LD0 with no IOP Private writes
                        // "P1LD0/LLN0.Mod;".
                        string iop = ";";
                        if (lPrivate != null)
                        {//IOP
                            //<Private type="JaldeMex-FennoZa-OriginalPN">
                            //  <orName oriPath="SwGGIO1$ST" oriName="Ind4$t"/>
                            //</Private>
                            XElement orNamePath = lPrivate.GetXElement().FirstNode as XElement;
                            iop = iop + orNamePath.Attribute("oriPath").Value + "/" + orNamePath.Attribute("oriName").Value;

                        }
                        SclRoot.AddTextToGenerationStream(
                            NoSclStream,
                            lndo + iop + Environment.NewLine);
                    }
                }
                else
                {
                    // A DO without a DOType produces no output line and no recursion, only this
                    // warning.
                    Logger.Warn(lndo + ":" + lDO2.SclAname + ": no associated DOType");
                }
            }
        }

        /// <summary>
        /// Add references of 61850 SDO in a 61850 list
        /// </summary>
        /// <param name="l"></param>
        /// <param name="ln0"></param>
        /// <param name="ln"></param>
        /// <param name="lnType"></param>
        /// <param name="dO"></param>
        /// <param name="lLevelSDO"></param>
        /// <param name="curSDO"></param>
        /// <param name="lSDO"></param>
        private void AddLstRef61850_SDO(List<Ref61850> l, SclMng.Core.LN0 ln0, SclMng.Core.LN ln, SclMng.Core.LNodeType lnType, SclMng.Core.DO dO,
            List<SclMng.Core.SDO> lLevelSDO, SclMng.Core.SDO curSDO, ReadOnlyCollection<SclMng.Core.SDO> lSDO)
        {
            // lLevelSDO holds the chain of SDOs from the DO down to the current level; curSDO is
            // null on the first call from AddLstRef61850_DO.
            if (curSDO != null)
                lLevelSDO.Add(curSDO);
            // Only SDOs with a linked DOType are descended into; the others are passed over
            // without producing a reference.
            foreach (SclMng.Core.SDO lSDO2 in lSDO)
            {
                SclMng.Core.DOType lDOType = lSDO2.GetLinkedDOType();
                if (lDOType != null)
                {
                    AddLstRef61850_SDO(l, ln0, ln, lnType, dO, lLevelSDO, lSDO2, lDOType.GetSDOs());
                }
            }
            // A level with no further SDOs produces one Ref61850 holding the DO and the
            // accumulated SDO chain; the last entry of the chain is then removed.
            if (lSDO.Count == 0)
            {//level 0. Build object refLN+DO
                // The reference is built against LN0 when one is given, otherwise against the LN;
                // both callers pass exactly one of them as non-null.
                if (ln0 != null)
                {
                    l.Add(new Ref61850(ln0, dO, lLevelSDO));
                }
                else
                {
                    l.Add(new Ref61850(ln, dO, lLevelSDO));
                }
                if (lLevelSDO.Count > 0)
                    lLevelSDO.RemoveAt(lLevelSDO.Count - 1);
            }
        }

        /// <summary>
        /// Add references of 61850 DOs in a 61850 list
        /// </summary>
        /// <param name="l"></param>
        /// <param name="ln0"></param>
        /// <param name="ln"></param>
        /// <param name="lnType"></param>
        /// <param name="lDO"></param>
        private void AddLstRef61850_DO(List<Ref61850> l, SclMng.Core.LN0 ln0, SclMng.Core.LN ln, SclMng.Core.LNodeType lnType, ReadOnlyCollection<SclMng.Core.DO> lDO)
        {
            foreach (SclMng.Core.DO lDO2 in lDO)
            {
                SclMng.Core.DOType lDOType = lDO2.GetLinkedDOType();
                if (lDOType != null)
                {
                    // Each DO starts with a fresh empty chain, so a DO whose type has no SDOs
                    // yields a single Ref61850 with an empty chain.
                    AddLstRef61850_SDO(l, ln0, ln, lnType, lDO2, new List<SclMng.Core.SDO>(), null, lDOType.GetSDOs());
                }
            }
        }
        /// <summary>
        /// Collects Ref61850 entries for every LN0 and LN of each logical device under the first
        /// access point's server; nodes without an LNodeType are skipped.
        /// </summary>
        private List<Ref61850> CreateLstRef61850(SclMng.Core.IED ied)
        {
            List<Ref61850> l = new List<Ref61850>();
            // Only the first access point is visited, and First() throws InvalidOperationException
            // when the IED has none.
            foreach (SclMng.Core.LDevice lDevice in ied.GetAccessPoints().First().GetServer().GetLDevices())
            {
                SclMng.Core.LN0 ln0 = lDevice.GetLN0();
                if (ln0 != null)
                {
                    SclMng.Core.LNodeType lnType = ln0.GetLinkedLNodeType();
                    if (lnType != null)
                        AddLstRef61850_DO(l, ln0, null, lnType, lnType.GetDOs());
                }
                foreach (SclMng.Core.LN ln in lDevice.GetLNs())
                {
                    SclMng.Core.LNodeType lnType = ln.GetLinkedLNodeType();
                    if (lnType != null)
                        AddLstRef61850_DO(l, null, ln, lnType, lnType.GetDOs());
                }
            }
            return l;
        }

        /// <summary>
        /// Dump data objects or data attributes of every logical node of an IED
        /// </summary>
        /// <param name="ied">ied to process</param>
        /// <param name="dumpDA">true to dump data attributes, false to dump data objects</param>
        private void DumpAttribute(SclMng.Core.IED ied, bool dumpDA)
        {
            // Only the server of the first access point is exported.
            foreach (SclMng.Core.LDevice lDevice in ied.GetAccessPoints().First().GetServer().GetLDevices())
            {
                // The prefix is the IED name and ldInst joined directly; for example, IED P1 with
                // inst LD0 gives "P1LD0/".
                string ldevicePrefix = ied.SclAname + lDevice.SclAinst + "/";
                SclMng.Core.LN0 ln0 = lDevice.GetLN0();
                string ln0Prefix = ldevicePrefix + ln0.Name;
                SclMng.Core.LNodeType lnType = ln0.GetLinkedLNodeType();
                // An LN0 without an LNodeType is logged and its DOs are skipped, but the device's
                // other LNs are still processed.
                if (lnType == null)
                {
                    Logger.Warn(ldevicePrefix + ":" + ln0.SclAlnClass + ln0.SclAinst + ": no associated LNodeType");
                }
                else
                {
                    DumpDO(dumpDA, ln0.GetDOIs(), lnType.GetDOs(), ln0Prefix);
                }
                foreach (SclMng.Core.LN ln in lDevice.GetLNs())
                {
                    string lnPrefix = ldevicePrefix + ln.Name;
                    lnType = ln.GetLinkedLNodeType();
                    if (lnType == null)
                    {
                        Logger.Warn(ldevicePrefix + ":" + ln.SclAprefix + ln.SclAlnClass + ln.SclAinst + ": no associated LNodeType");
                    }
                    else
                    {
                        DumpDO(dumpDA, ln.GetDOIs(), lnType.GetDOs(), lnPrefix);
                    }
                }
            }
        }

        /// <summary>
        /// Read every DOType and every DAType to export datas and attributes
        /// </summary>
        /// <param name="ied"></param>
        /// <param name="update"></param>
        /// <param name="useReverseTransformation"></param>
        /// <param name="param">Given paramters can be replace existing ones</param>
        public override bool TransformationUpdate(SclMng.Core.IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN update, out bool useReverseTransformation, SclTransformationParameterS param = null)
        {
            bool bres = true;
            useReverseTransformation = false;
            if (param != null)
            {
                // Only the presence of a boolean value counts: "a" set to either true or false
                // selects the attribute dump, and it takes precedence over "o".
                if (param.GetValueBoolean(ParamDumpAttribute).HasValue)
                {
                    DumpAttribute(ied, true);
                    return bres;
                }
                else if (param.GetValueBoolean(ParamDumpObject).HasValue)
                {
                    // "o", any other parameter set, and no parameters all give the data object
                    // dump; every path returns true.
                    DumpAttribute(ied, false);
                    return bres;
                }
                else
                {
                    DumpAttribute(ied, false);
                    return bres;
                }
            }
            else
            {
                DumpAttribute(ied, false);
                return bres;
            }
        }
        public override bool CanApplyTransformationUpdate(SclMng.Core.IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat)
        {
            bool bres = false;
            // Applicable only when the Edition 1 schema check passes and the category is utility;
            // every other case returns false.
            bres = Plugin.PluginUtility.CheckSclSchemaVersion(ied, SclSchemaVersion.SclSchemeVersionEd1);
            if (bres)
            {
                if (transformationCat != SclTransformationDefinition.SCL_TRANSFORMATION_CAT.SCL_TRANSFORMATION_CAT_UTILITY)
                    bres = false;
                else
                    bres = true;
            }
            return bres;
        }
        #endregion
    }
}
