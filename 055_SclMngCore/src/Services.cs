/*
 * Wraps one SCL Services XML element in an object tree. Each instance keeps one list of wrapper
 * objects per kind of child element, and offers add, remove and single-item lookup methods for
 * each kind. LoadAndCreateList is the loading entry point: it scans a parent XElement for Services
 * children, hands a fresh list to the parent through DeclareElement and builds one Services per
 * match with CreateAndAddToList. Each build runs the constructor, which attaches the object to its
 * parent and fires the OnCreated hook. It then places the object in the caller's list by reference
 * and position, and loads every child list from the same node. Duplicate reuses that path with a
 * deep copy of the XML.
 */
using System.Xml.Linq;
using SclMng.Core;
using System.Collections.Generic;
using System;
using System.Linq;

namespace SclMng.Core
{
    public partial class Services : SclElement
    {
        // members
        List<SclElement> DynAssociations;
        /// <summary>
        /// DynAssociations above and every list from here down holds the wrappers for one kind of
        /// child element of this Services node. CreateAndAddToList assigns them only after the
        /// constructor has returned, so they are still null inside the constructor and OnCreated.
        /// An object meant for the Add, Remove and Get methods should come from CreateAndAddToList,
        /// where they are loaded.
        /// </summary>
        List<SclElement> SettingGroupss;
        List<SclElement> GetDirectorys;
        List<SclElement> GetDataObjectDefinitions;
        List<SclElement> DataObjectDirectorys;
        List<SclElement> GetDataSetValues;
        List<SclElement> SetDataSetValues;
        List<SclElement> DataSetDirectorys;
        List<SclElement> ConfDataSets;
        List<SclElement> DynDataSets;
        List<SclElement> ReadWrites;
        List<SclElement> TimerActivatedControls;
        List<SclElement> ConfReportControls;
        List<SclElement> GetCBValuess;
        List<SclElement> ConfLogControls;
        List<SclElement> ReportSettingss;
        List<SclElement> LogSettingss;
        List<SclElement> GSESettingss;
        List<SclElement> SMVSettingss;
        List<SclElement> GSEDirs;
        List<SclElement> GOOSEs;
        List<SclElement> GSSEs;
        List<SclElement> SMVscs;
        List<SclElement> FileHandlings;
        List<SclElement> ConfLNss;
        List<SclElement> ClientServicess;
        List<SclElement> ConfLdNames;
        List<SclElement> SupSubscriptions;
        List<SclElement> ConfSigRefs;
        List<SclElement> ValueHandlings;
        List<SclElement> RedProts;
        List<SclElement> TimeSyncProts;
        /// <summary>
        /// CommProts is the last kind loaded. A new kind of child needs a field here, a
        /// LoadAndCreateList assignment in CreateAndAddToList, and its own Add, Remove and Get
        /// methods, or its list stays null.
        /// </summary>
        List<SclElement> CommProts;

        // properties
        public string GetValue()
        {
            // XElement.Value concatenates the text of all descendant text nodes, so text inside
            // child elements is included, and an element with no text gives an empty string rather
            // than null.
            return GetXElement().Value;
        }

        /// <summary>
        /// Writes go through SclOperation.EChange with the change-set value and number from the
        /// base class instead of assigning XElement.Value here.
        /// </summary>
        public void SetValue(string s)
        {
            SclOperation.EChange(Element, GetSclChangeSetValue(), GetSclChangeSetNo(), s);
        }

        /// <summary>
        /// Reads and writes the nameLength attribute through the base helpers; it is the one
        /// attribute CreateAndAddToList declares in the definition list handed to the constructor.
        /// </summary>
        public string SclAnameLength
        {
            get => GetAttribute(SclDef.SCL_A_nameLength);
            set => SetAttribute(SclDef.SCL_A_nameLength, value);
        }

        // methods
        public DynAssociation AddDynAssociation(XElement node,
            DynAssociation reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          // Builds a DynAssociation from node with createXElement set to true and places it in
          // DynAssociations relative to reference; the null in the elementMng slot leaves the
          // manager to be taken from this object as parent.
          return DynAssociation.CreateAndAddToList(this, node, DynAssociations, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveDynAssociation(DynAssociation dynAssociation)
        {
            // The wrapper leaves the list before the XML child is removed. List.Remove drops only
            // the first matching entry and returns false without throwing when the item is absent;
            // RemoveChild is called either way.
            DynAssociations.Remove(dynAssociation);
            GetParent();
            // Returns whatever XElement RemoveChild yields for the removed child.
            return RemoveChild(dynAssociation);
        }
        /// <summary>
        /// Same pattern for SettingGroupss: the typed reference and the untyped referenceNoTyped
        /// are both forwarded, and positionReference defaults to After.
        /// </summary>
        public SettingGroups AddSettingGroups(XElement node,
            SettingGroups reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return SettingGroups.CreateAndAddToList(this, node, SettingGroupss, true, reference, positionReference, null, referenceNoTyped);
        }

        /// <summary>
        /// Removal mirrors RemoveDynAssociation: the list entry goes first, then the XML child
        /// through RemoveChild.
        /// </summary>
        public XElement RemoveSettingGroups(SettingGroups settingGroups)
        {
            SettingGroupss.Remove(settingGroups);
            GetParent();
            return RemoveChild(settingGroups);
        }
        /// <summary>
        /// Adds into GetDirectorys with createXElement true, so the new node is built as a new
        /// element rather than loaded.
        /// </summary>
        public GetDirectory AddGetDirectory(XElement node,
            GetDirectory reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return GetDirectory.CreateAndAddToList(this, node, GetDirectorys, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveGetDirectory(GetDirectory getDirectory)
        {
            GetDirectorys.Remove(getDirectory);
            GetParent();
            return RemoveChild(getDirectory);
        }
        /// <summary>
        /// Adds into GetDataObjectDefinitions; passing neither reference uses only
        /// positionReference to place the entry.
        /// </summary>
        public GetDataObjectDefinition AddGetDataObjectDefinition(XElement node,
            GetDataObjectDefinition reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return GetDataObjectDefinition.CreateAndAddToList(this, node, GetDataObjectDefinitions, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveGetDataObjectDefinition(GetDataObjectDefinition getDataObjectDefinition)
        {
            GetDataObjectDefinitions.Remove(getDataObjectDefinition);
            GetParent();
            return RemoveChild(getDataObjectDefinition);
        }
        /// <summary>
        /// Adds into DataObjectDirectorys, forwarding this object as parent so the child's manager
        /// comes from it.
        /// </summary>
        public DataObjectDirectory AddDataObjectDirectory(XElement node,
            DataObjectDirectory reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return DataObjectDirectory.CreateAndAddToList(this, node, DataObjectDirectorys, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveDataObjectDirectory(DataObjectDirectory dataObjectDirectory)
        {
            DataObjectDirectorys.Remove(dataObjectDirectory);
            GetParent();
            return RemoveChild(dataObjectDirectory);
        }
        /// <summary>
        /// Adds into GetDataSetValues; the returned wrapper is the one that was placed in the list.
        /// </summary>
        public GetDataSetValue AddGetDataSetValue(XElement node,
            GetDataSetValue reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return GetDataSetValue.CreateAndAddToList(this, node, GetDataSetValues, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveGetDataSetValue(GetDataSetValue getDataSetValue)
        {
            GetDataSetValues.Remove(getDataSetValue);
            GetParent();
            return RemoveChild(getDataSetValue);
        }
        /// <summary>
        /// Adds into SetDataSetValues with the same argument order as the other Add methods.
        /// </summary>
        public SetDataSetValue AddSetDataSetValue(XElement node,
            SetDataSetValue reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return SetDataSetValue.CreateAndAddToList(this, node, SetDataSetValues, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveSetDataSetValue(SetDataSetValue setDataSetValue)
        {
            SetDataSetValues.Remove(setDataSetValue);
            GetParent();
            return RemoveChild(setDataSetValue);
        }
        /// <summary>
        /// Adds into DataSetDirectorys; reference should already be in that list for relative
        /// placement.
        /// </summary>
        public DataSetDirectory AddDataSetDirectory(XElement node,
            DataSetDirectory reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return DataSetDirectory.CreateAndAddToList(this, node, DataSetDirectorys, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveDataSetDirectory(DataSetDirectory dataSetDirectory)
        {
            DataSetDirectorys.Remove(dataSetDirectory);
            GetParent();
            return RemoveChild(dataSetDirectory);
        }
        /// <summary>
        /// Adds into ConfDataSets; positionReference is either Before or After the given reference.
        /// </summary>
        public ConfDataSet AddConfDataSet(XElement node,
            ConfDataSet reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return ConfDataSet.CreateAndAddToList(this, node, ConfDataSets, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveConfDataSet(ConfDataSet confDataSet)
        {
            ConfDataSets.Remove(confDataSet);
            GetParent();
            return RemoveChild(confDataSet);
        }
        /// <summary>
        /// Adds into DynDataSets with createXElement true, unlike the load path, which passes
        /// false.
        /// </summary>
        public DynDataSet AddDynDataSet(XElement node,
            DynDataSet reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return DynDataSet.CreateAndAddToList(this, node, DynDataSets, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveDynDataSet(DynDataSet dynDataSet)
        {
            DynDataSets.Remove(dynDataSet);
            GetParent();
            return RemoveChild(dynDataSet);
        }
        /// <summary>
        /// Adds into ReadWrites; referenceNoTyped lets any SclElement serve as the anchor.
        /// </summary>
        public ReadWrite AddReadWrite(XElement node,
            ReadWrite reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return ReadWrite.CreateAndAddToList(this, node, ReadWrites, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveReadWrite(ReadWrite readWrite)
        {
            ReadWrites.Remove(readWrite);
            GetParent();
            return RemoveChild(readWrite);
        }
        /// <summary>
        /// Adds into TimerActivatedControls, forwarding the caller's node unchanged.
        /// </summary>
        public TimerActivatedControl AddTimerActivatedControl(XElement node,
            TimerActivatedControl reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return TimerActivatedControl.CreateAndAddToList(this, node, TimerActivatedControls, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveTimerActivatedControl(TimerActivatedControl timerActivatedControl)
        {
            TimerActivatedControls.Remove(timerActivatedControl);
            GetParent();
            return RemoveChild(timerActivatedControl);
        }
        /// <summary>
        /// Adds into ConfReportControls; the default position is After.
        /// </summary>
        public ConfReportControl AddConfReportControl(XElement node,
            ConfReportControl reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return ConfReportControl.CreateAndAddToList(this, node, ConfReportControls, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveConfReportControl(ConfReportControl confReportControl)
        {
            ConfReportControls.Remove(confReportControl);
            GetParent();
            return RemoveChild(confReportControl);
        }
        /// <summary>
        /// Adds into GetCBValuess, the list GetGetCBValues reads.
        /// </summary>
        public GetCBValues AddGetCBValues(XElement node,
            GetCBValues reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return GetCBValues.CreateAndAddToList(this, node, GetCBValuess, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveGetCBValues(GetCBValues getCBValues)
        {
            GetCBValuess.Remove(getCBValues);
            GetParent();
            return RemoveChild(getCBValues);
        }
        /// <summary>
        /// Adds into ConfLogControls; RemoveConfLogControl below undoes both the list entry and the
        /// XML child.
        /// </summary>
        public ConfLogControl AddConfLogControl(XElement node,
            ConfLogControl reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return ConfLogControl.CreateAndAddToList(this, node, ConfLogControls, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveConfLogControl(ConfLogControl confLogControl)
        {
            ConfLogControls.Remove(confLogControl);
            GetParent();
            return RemoveChild(confLogControl);
        }
        /// <summary>
        /// Adds into ReportSettingss; GetReportSettings only returns it while it is the sole entry.
        /// </summary>
        public ReportSettings AddReportSettings(XElement node,
            ReportSettings reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return ReportSettings.CreateAndAddToList(this, node, ReportSettingss, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveReportSettings(ReportSettings reportSettings)
        {
            ReportSettingss.Remove(reportSettings);
            GetParent();
            return RemoveChild(reportSettings);
        }
        /// <summary>
        /// Adds into LogSettingss; a second entry makes GetLogSettings return null.
        /// </summary>
        public LogSettings AddLogSettings(XElement node,
            LogSettings reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return LogSettings.CreateAndAddToList(this, node, LogSettingss, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveLogSettings(LogSettings logSettings)
        {
            LogSettingss.Remove(logSettings);
            GetParent();
            return RemoveChild(logSettings);
        }
        /// <summary>
        /// Adds into GSESettingss with this object as parent.
        /// </summary>
        public GSESettings AddGSESettings(XElement node,
            GSESettings reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return GSESettings.CreateAndAddToList(this, node, GSESettingss, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveGSESettings(GSESettings gSESettings)
        {
            GSESettingss.Remove(gSESettings);
            GetParent();
            return RemoveChild(gSESettings);
        }
        /// <summary>
        /// Adds into SMVSettingss; the elementMng slot is null because the parent supplies the
        /// manager.
        /// </summary>
        public SMVSettings AddSMVSettings(XElement node,
            SMVSettings reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return SMVSettings.CreateAndAddToList(this, node, SMVSettingss, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveSMVSettings(SMVSettings sMVSettings)
        {
            SMVSettingss.Remove(sMVSettings);
            GetParent();
            return RemoveChild(sMVSettings);
        }
        /// <summary>
        /// Adds into GSEDirs, placing it by reference and position.
        /// </summary>
        public GSEDir AddGSEDir(XElement node,
            GSEDir reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return GSEDir.CreateAndAddToList(this, node, GSEDirs, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveGSEDir(GSEDir gSEDir)
        {
            GSEDirs.Remove(gSEDir);
            GetParent();
            return RemoveChild(gSEDir);
        }
        /// <summary>
        /// Adds into GOOSEs; adding one when one already exists makes GetGOOSE return null.
        /// </summary>
        public GOOSE AddGOOSE(XElement node,
            GOOSE reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return GOOSE.CreateAndAddToList(this, node, GOOSEs, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveGOOSE(GOOSE gOOSE)
        {
            GOOSEs.Remove(gOOSE);
            GetParent();
            return RemoveChild(gOOSE);
        }
        /// <summary>
        /// Adds into GSSEs with createXElement true.
        /// </summary>
        public GSSE AddGSSE(XElement node,
            GSSE reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return GSSE.CreateAndAddToList(this, node, GSSEs, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveGSSE(GSSE gSSE)
        {
            GSSEs.Remove(gSSE);
            GetParent();
            return RemoveChild(gSSE);
        }
        /// <summary>
        /// Adds into SMVscs, forwarding both typed and untyped references.
        /// </summary>
        public SMVsc AddSMVsc(XElement node,
            SMVsc reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return SMVsc.CreateAndAddToList(this, node, SMVscs, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveSMVsc(SMVsc sMVsc)
        {
            SMVscs.Remove(sMVsc);
            GetParent();
            return RemoveChild(sMVsc);
        }
        /// <summary>
        /// Adds into FileHandlings; the new wrapper is returned to the caller.
        /// </summary>
        public FileHandling AddFileHandling(XElement node,
            FileHandling reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return FileHandling.CreateAndAddToList(this, node, FileHandlings, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveFileHandling(FileHandling fileHandling)
        {
            FileHandlings.Remove(fileHandling);
            GetParent();
            return RemoveChild(fileHandling);
        }
        /// <summary>
        /// Adds into ConfLNss, the list GetConfLNs checks for exactly one entry.
        /// </summary>
        public ConfLNs AddConfLNs(XElement node,
            ConfLNs reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return ConfLNs.CreateAndAddToList(this, node, ConfLNss, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveConfLNs(ConfLNs confLNs)
        {
            ConfLNss.Remove(confLNs);
            GetParent();
            return RemoveChild(confLNs);
        }
        /// <summary>
        /// Adds into ClientServicess with the default After placement unless told otherwise.
        /// </summary>
        public ClientServices AddClientServices(XElement node,
            ClientServices reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return ClientServices.CreateAndAddToList(this, node, ClientServicess, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveClientServices(ClientServices clientServices)
        {
            ClientServicess.Remove(clientServices);
            GetParent();
            return RemoveChild(clientServices);
        }
        /// <summary>
        /// Adds into ConfLdNames; RemoveConfLdName returns the detached XML.
        /// </summary>
        public ConfLdName AddConfLdName(XElement node,
            ConfLdName reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return ConfLdName.CreateAndAddToList(this, node, ConfLdNames, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveConfLdName(ConfLdName confLdName)
        {
            ConfLdNames.Remove(confLdName);
            GetParent();
            return RemoveChild(confLdName);
        }
        /// <summary>
        /// Adds into SupSubscriptions, forwarding this object as parent.
        /// </summary>
        public SupSubscription AddSupSubscription(XElement node,
            SupSubscription reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return SupSubscription.CreateAndAddToList(this, node, SupSubscriptions, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveSupSubscription(SupSubscription supSubscription)
        {
            SupSubscriptions.Remove(supSubscription);
            GetParent();
            return RemoveChild(supSubscription);
        }
        /// <summary>
        /// Adds into ConfSigRefs; placement relative to reference follows positionReference.
        /// </summary>
        public ConfSigRef AddConfSigRef(XElement node,
            ConfSigRef reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return ConfSigRef.CreateAndAddToList(this, node, ConfSigRefs, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveConfSigRef(ConfSigRef confSigRef)
        {
            ConfSigRefs.Remove(confSigRef);
            GetParent();
            return RemoveChild(confSigRef);
        }
        /// <summary>
        /// Adds into ValueHandlings with createXElement true.
        /// </summary>
        public ValueHandling AddValueHandling(XElement node,
            ValueHandling reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return ValueHandling.CreateAndAddToList(this, node, ValueHandlings, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveValueHandling(ValueHandling valueHandling)
        {
            ValueHandlings.Remove(valueHandling);
            GetParent();
            return RemoveChild(valueHandling);
        }
        /// <summary>
        /// Adds into RedProts; GetRedProt sees it only while it is alone in the list.
        /// </summary>
        public RedProt AddRedProt(XElement node,
            RedProt reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return RedProt.CreateAndAddToList(this, node, RedProts, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveRedProt(RedProt redProt)
        {
            RedProts.Remove(redProt);
            GetParent();
            return RemoveChild(redProt);
        }
        /// <summary>
        /// Adds into TimeSyncProts, passing null for elementMng so the parent's manager is used.
        /// </summary>
        public TimeSyncProt AddTimeSyncProt(XElement node,
            TimeSyncProt reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return TimeSyncProt.CreateAndAddToList(this, node, TimeSyncProts, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveTimeSyncProt(TimeSyncProt timeSyncProt)
        {
            TimeSyncProts.Remove(timeSyncProt);
            GetParent();
            return RemoveChild(timeSyncProt);
        }
        /// <summary>
        /// Adds into CommProts, the last list declared and loaded.
        /// </summary>
        public CommProt AddCommProt(XElement node,
            CommProt reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
        {
          return CommProt.CreateAndAddToList(this, node, CommProts, true, reference, positionReference, null, referenceNoTyped);
        }

        public XElement RemoveCommProt(CommProt commProt)
        {
            CommProts.Remove(commProt);
            GetParent();
            return RemoveChild(commProt);
        }

        /// <summary>
        /// Returns the DynAssociation only when exactly one entry exists. With zero, or with two or
        /// more entries, the result is null, so a null result alone does not tell an absent element
        /// from a repeated one.
        /// </summary>
        public DynAssociation GetDynAssociation()
        {
            DynAssociation item = null;
            if (DynAssociations.Count == 1)
                item = DynAssociations.First() as DynAssociation;
            return item;
        }
        /// <summary>
        /// Null unless SettingGroupss holds exactly one entry.
        /// </summary>
        public SettingGroups GetSettingGroups()
        {
            SettingGroups item = null;
            if (SettingGroupss.Count == 1)
                item = SettingGroupss.First() as SettingGroups;
            return item;
        }
        /// <summary>
        /// Null for zero or several GetDirectory entries; a single entry is returned cast to
        /// GetDirectory.
        /// </summary>
        public GetDirectory GetGetDirectory()
        {
            GetDirectory item = null;
            if (GetDirectorys.Count == 1)
                item = GetDirectorys.First() as GetDirectory;
            return item;
        }
        /// <summary>
        /// One entry in GetDataObjectDefinitions is returned; an empty or longer list gives null.
        /// </summary>
        public GetDataObjectDefinition GetGetDataObjectDefinition()
        {
            GetDataObjectDefinition item = null;
            if (GetDataObjectDefinitions.Count == 1)
                item = GetDataObjectDefinitions.First() as GetDataObjectDefinition;
            return item;
        }
        /// <summary>
        /// Count must be exactly 1 for a non-null result.
        /// </summary>
        public DataObjectDirectory GetDataObjectDirectory()
        {
            DataObjectDirectory item = null;
            if (DataObjectDirectorys.Count == 1)
                item = DataObjectDirectorys.First() as DataObjectDirectory;
            return item;
        }
        /// <summary>
        /// Null when GetDataSetValues is empty or holds more than one item.
        /// </summary>
        public GetDataSetValue GetGetDataSetValue()
        {
            GetDataSetValue item = null;
            if (GetDataSetValues.Count == 1)
                item = GetDataSetValues.First() as GetDataSetValue;
            return item;
        }
        /// <summary>
        /// Single-entry lookup over SetDataSetValues; otherwise null.
        /// </summary>
        public SetDataSetValue GetSetDataSetValue()
        {
            SetDataSetValue item = null;
            if (SetDataSetValues.Count == 1)
                item = SetDataSetValues.First() as SetDataSetValue;
            return item;
        }
        /// <summary>
        /// Returns the sole DataSetDirectory, or null for 0 or 2+ entries.
        /// </summary>
        public DataSetDirectory GetDataSetDirectory()
        {
            DataSetDirectory item = null;
            if (DataSetDirectorys.Count == 1)
                item = DataSetDirectorys.First() as DataSetDirectory;
            return item;
        }
        /// <summary>
        /// Null unless ConfDataSets has exactly one entry.
        /// </summary>
        public ConfDataSet GetConfDataSet()
        {
            ConfDataSet item = null;
            if (ConfDataSets.Count == 1)
                item = ConfDataSets.First() as ConfDataSet;
            return item;
        }
        /// <summary>
        /// Single-entry lookup over DynDataSets.
        /// </summary>
        public DynDataSet GetDynDataSet()
        {
            DynDataSet item = null;
            if (DynDataSets.Count == 1)
                item = DynDataSets.First() as DynDataSet;
            return item;
        }
        /// <summary>
        /// Null when ReadWrites holds 0 or more than 1 entry.
        /// </summary>
        public ReadWrite GetReadWrite()
        {
            ReadWrite item = null;
            if (ReadWrites.Count == 1)
                item = ReadWrites.First() as ReadWrite;
            return item;
        }
        /// <summary>
        /// Returns the only TimerActivatedControl, else null.
        /// </summary>
        public TimerActivatedControl GetTimerActivatedControl()
        {
            TimerActivatedControl item = null;
            if (TimerActivatedControls.Count == 1)
                item = TimerActivatedControls.First() as TimerActivatedControl;
            return item;
        }
        /// <summary>
        /// Exactly one ConfReportControl is needed for a non-null result.
        /// </summary>
        public ConfReportControl GetConfReportControl()
        {
            ConfReportControl item = null;
            if (ConfReportControls.Count == 1)
                item = ConfReportControls.First() as ConfReportControl;
            return item;
        }
        /// <summary>
        /// Null unless GetCBValuess holds exactly one entry.
        /// </summary>
        public GetCBValues GetGetCBValues()
        {
            GetCBValues item = null;
            if (GetCBValuess.Count == 1)
                item = GetCBValuess.First() as GetCBValues;
            return item;
        }
        /// <summary>
        /// Single-entry lookup over ConfLogControls.
        /// </summary>
        public ConfLogControl GetConfLogControl()
        {
            ConfLogControl item = null;
            if (ConfLogControls.Count == 1)
                item = ConfLogControls.First() as ConfLogControl;
            return item;
        }
        /// <summary>
        /// Returns the sole ReportSettings, or null for 0 or 2+ entries.
        /// </summary>
        public ReportSettings GetReportSettings()
        {
            ReportSettings item = null;
            if (ReportSettingss.Count == 1)
                item = ReportSettingss.First() as ReportSettings;
            return item;
        }
        /// <summary>
        /// Null unless LogSettingss has exactly one entry.
        /// </summary>
        public LogSettings GetLogSettings()
        {
            LogSettings item = null;
            if (LogSettingss.Count == 1)
                item = LogSettingss.First() as LogSettings;
            return item;
        }
        /// <summary>
        /// Single-entry lookup over GSESettingss.
        /// </summary>
        public GSESettings GetGSESettings()
        {
            GSESettings item = null;
            if (GSESettingss.Count == 1)
                item = GSESettingss.First() as GSESettings;
            return item;
        }
        /// <summary>
        /// Returns the only SMVSettings, else null.
        /// </summary>
        public SMVSettings GetSMVSettings()
        {
            SMVSettings item = null;
            if (SMVSettingss.Count == 1)
                item = SMVSettingss.First() as SMVSettings;
            return item;
        }
        /// <summary>
        /// Null when GSEDirs is empty or has several entries.
        /// </summary>
        public GSEDir GetGSEDir()
        {
            GSEDir item = null;
            if (GSEDirs.Count == 1)
                item = GSEDirs.First() as GSEDir;
            return item;
        }
        /// <summary>
        /// Exactly one GOOSE is needed; two loaded GOOSE children give null.
        /// </summary>
        public GOOSE GetGOOSE()
        {
            GOOSE item = null;
            if (GOOSEs.Count == 1)
                item = GOOSEs.First() as GOOSE;
            return item;
        }
        /// <summary>
        /// Single-entry lookup over GSSEs.
        /// </summary>
        public GSSE GetGSSE()
        {
            GSSE item = null;
            if (GSSEs.Count == 1)
                item = GSSEs.First() as GSSE;
            return item;
        }
        /// <summary>
        /// Returns the only SMVsc, else null.
        /// </summary>
        public SMVsc GetSMVsc()
        {
            SMVsc item = null;
            if (SMVscs.Count == 1)
                item = SMVscs.First() as SMVsc;
            return item;
        }
        /// <summary>
        /// Null unless FileHandlings holds exactly one entry.
        /// </summary>
        public FileHandling GetFileHandling()
        {
            FileHandling item = null;
            if (FileHandlings.Count == 1)
                item = FileHandlings.First() as FileHandling;
            return item;
        }
        /// <summary>
        /// Single-entry lookup over ConfLNss.
        /// </summary>
        public ConfLNs GetConfLNs()
        {
            ConfLNs item = null;
            if (ConfLNss.Count == 1)
                item = ConfLNss.First() as ConfLNs;
            return item;
        }
        /// <summary>
        /// Returns the sole ClientServices, or null for 0 or 2+ entries.
        /// </summary>
        public ClientServices GetClientServices()
        {
            ClientServices item = null;
            if (ClientServicess.Count == 1)
                item = ClientServicess.First() as ClientServices;
            return item;
        }
        /// <summary>
        /// Null unless ConfLdNames has exactly one entry.
        /// </summary>
        public ConfLdName GetConfLdName()
        {
            ConfLdName item = null;
            if (ConfLdNames.Count == 1)
                item = ConfLdNames.First() as ConfLdName;
            return item;
        }
        /// <summary>
        /// Single-entry lookup over SupSubscriptions.
        /// </summary>
        public SupSubscription GetSupSubscription()
        {
            SupSubscription item = null;
            if (SupSubscriptions.Count == 1)
                item = SupSubscriptions.First() as SupSubscription;
            return item;
        }
        /// <summary>
        /// Returns the only ConfSigRef, else null.
        /// </summary>
        public ConfSigRef GetConfSigRef()
        {
            ConfSigRef item = null;
            if (ConfSigRefs.Count == 1)
                item = ConfSigRefs.First() as ConfSigRef;
            return item;
        }
        /// <summary>
        /// Null when ValueHandlings is empty or has several entries.
        /// </summary>
        public ValueHandling GetValueHandling()
        {
            ValueHandling item = null;
            if (ValueHandlings.Count == 1)
                item = ValueHandlings.First() as ValueHandling;
            return item;
        }
        /// <summary>
        /// Single-entry lookup over RedProts.
        /// </summary>
        public RedProt GetRedProt()
        {
            RedProt item = null;
            if (RedProts.Count == 1)
                item = RedProts.First() as RedProt;
            return item;
        }
        /// <summary>
        /// Returns the sole TimeSyncProt, or null for 0 or 2+ entries.
        /// </summary>
        public TimeSyncProt GetTimeSyncProt()
        {
            TimeSyncProt item = null;
            if (TimeSyncProts.Count == 1)
                item = TimeSyncProts.First() as TimeSyncProt;
            return item;
        }
        /// <summary>
        /// Null unless CommProts holds exactly one entry.
        /// </summary>
        public CommProt GetCommProt()
        {
            CommProt item = null;
            if (CommProts.Count == 1)
                item = CommProts.First() as CommProt;
            return item;
        }



        /// <summary>
        /// Duplicate element and insert to list after reference
        /// </summary>
        /// <param name="reference"></param>
        /// <param name="positionReference"></param>
        /// <returns></returns>
        public Services Duplicate(
            SclElement sclElement = null,
            Services reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After)
        {
            // Stays null, and is returned as null, when there is no parent or the parent has no
            // Services list.
            Services duplicatedElement = null;
            // An explicit sclElement picks which parent's list is looked up, and the copy is
            // attached under that parent.
            var parent = sclElement == null ? GetParent() : sclElement;
            if (parent != null)
            {
                // The list is looked up by the same element name LoadAndCreateList passes to
                // DeclareElement when it declares its list on the parent.
                var list = parent.GetList(SclDef.SCL_E_Services);
                if (list != null)
                {
                    // The XElement copy constructor copies attributes and all descendants, so the
                    // duplicate has its own XML subtree, and the child lists CreateAndAddToList
                    // loads from it are new wrappers.
                    var duplNode = new XElement(GetXElement());
                    if (duplNode != null)
                    {
                        // Passes createXElement as true, like the Add methods. With reference set
                        // to this object and After, a list [S1] with S1 at index 0 gets the copy
                        // at index 1, giving [S1, copy]; with no reference, After appends it at
                        // the end.
                        duplicatedElement = CreateAndAddToList(parent, duplNode, list, true, reference, positionReference);
                    }
                }
            }
            return duplicatedElement;
        } // Duplicate


        // constructor
        public Services(SclElementMng sclMng, SclElement parent, XElement xelement,
            List<SclAttributeDefinition> sclAttributeDefinition = null,
            bool createXElement = false,
            Services reference = null,
            SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElement referenceNoTyped = null)
            : base(sclMng, parent, xelement, sclAttributeDefinition, createXElement,
                reference != null ? reference : referenceNoTyped, positionReference)
        {
            // The base constructor has already run with reference, or with referenceNoTyped when
            // reference is null, so a typed reference wins when both are passed. The object
            // attaches itself to its parent only when a parent argument was given.
            if (parent != null)
            {
                GetParent().AddChild(this);
            }

            // OnCreated runs before CreateAndAddToList places this object in any list or loads its
            // child lists, so an implementation must not rely on them. If no part of the class
            // implements the partial method, C# removes this call.
            OnCreated(sclMng, parent, xelement);
        }

        // methods
        /// <summary>
        /// Create and add to list
        /// </summary>
        /// <param name="parent"></param>
        /// <param name="node"></param>
        /// <param name="servicess"></param>
        /// <param name="createXElement"></param>
        /// <param name="reference"></param>
        /// <param name="positionReference"></param>
        /// <returns></returns>
        public static Services CreateAndAddToList(SclElement parent, XElement node,
            List<SclElement> servicess = null, bool createXElement = false,
            Services reference = null, SclElement.SclPosition positionReference = SclElement.SclPosition.After,
            SclElementMng elementMng = null, SclElement referenceNoTyped = null)
        {
            // Stays null when no manager can be found.
            Services sclServices = null;

            // The parent's manager is used whenever parent is set; elementMng matters only when
            // parent is null. With both null, nothing is created.
            SclElementMng mng = parent != null ? parent.GetMng() : elementMng;

            if (mng != null)
            {
                SclAttributeDefinition sclServicesAttributeDefinition = null;
                // Only one attribute definition, nameLength, is declared for Services;
                // SclAnameLength reads and writes the same attribute.
                List<SclAttributeDefinition> sclServicesAttributeDefinitionList = new List<SclAttributeDefinition>();
                if(sclServicesAttributeDefinitionList != null)
                {
                    // SclAnameLength
                    sclServicesAttributeDefinition = SclAttributeDefinition.Create(SclDef.SCL_A_nameLength, true, null);
                    if (sclServicesAttributeDefinition != null)
                    {
                        sclServicesAttributeDefinitionList.Add(sclServicesAttributeDefinition);
                        // The constructor attaches the object to parent before list placement and
                        // child loading happen below.
                        sclServices = new Services(mng, parent, node, sclServicesAttributeDefinitionList, createXElement,
                            reference, positionReference, referenceNoTyped);

                        if (sclServices != null)
                        {
                            // With no list given, the object is still created, attached and
                            // loaded, just not tracked in any list.
                            if (servicess != null)
                            {
                                if (reference != null)
                                {
                                    // In [A, B, C] with reference B at index 1, After inserts at
                                    // 2, giving [A, B, X, C], and Before inserts at 1, giving [A,
                                    // X, B, C]. If reference is not in the list, IndexOf gives -1
                                    // and the object is left out of the list, although it is
                                    // already created and attached.
                                    int index = servicess.IndexOf(reference);
                                    if (index != -1)
                                    {
                                        if (positionReference == SclElement.SclPosition.After)
                                            index += 1;
                                        servicess.Insert(index, sclServices);
                                    }
                                }
                                else
                                {
                                    // Without a reference, After appends and Before puts the
                                    // object first; any other SclPosition value leaves it out of
                                    // the list.
                                    if (positionReference == SclElement.SclPosition.After)
                                        servicess.Add(sclServices);
                                    else
                                    if (positionReference == SclElement.SclPosition.Before)
                                        servicess.Insert(0, sclServices);
                                }
                            }
                            // Each child kind is loaded from the same node and stored in its
                            // field, with the new Services passed as the parent item. This happens
                            // after placement, so the object is already in servicess while its
                            // children are built.
                            sclServices.DynAssociations = DynAssociation.LoadAndCreateList(node, sclServices);
                            sclServices.SettingGroupss = SettingGroups.LoadAndCreateList(node, sclServices);
                            sclServices.GetDirectorys = GetDirectory.LoadAndCreateList(node, sclServices);
                            sclServices.GetDataObjectDefinitions = GetDataObjectDefinition.LoadAndCreateList(node, sclServices);
                            sclServices.DataObjectDirectorys = DataObjectDirectory.LoadAndCreateList(node, sclServices);
                            sclServices.GetDataSetValues = GetDataSetValue.LoadAndCreateList(node, sclServices);
                            sclServices.SetDataSetValues = SetDataSetValue.LoadAndCreateList(node, sclServices);
                            sclServices.DataSetDirectorys = DataSetDirectory.LoadAndCreateList(node, sclServices);
                            sclServices.ConfDataSets = ConfDataSet.LoadAndCreateList(node, sclServices);
                            sclServices.DynDataSets = DynDataSet.LoadAndCreateList(node, sclServices);
                            sclServices.ReadWrites = ReadWrite.LoadAndCreateList(node, sclServices);
                            sclServices.TimerActivatedControls = TimerActivatedControl.LoadAndCreateList(node, sclServices);
                            sclServices.ConfReportControls = ConfReportControl.LoadAndCreateList(node, sclServices);
                            sclServices.GetCBValuess = GetCBValues.LoadAndCreateList(node, sclServices);
                            sclServices.ConfLogControls = ConfLogControl.LoadAndCreateList(node, sclServices);
                            sclServices.ReportSettingss = ReportSettings.LoadAndCreateList(node, sclServices);
                            sclServices.LogSettingss = LogSettings.LoadAndCreateList(node, sclServices);
                            sclServices.GSESettingss = GSESettings.LoadAndCreateList(node, sclServices);
                            sclServices.SMVSettingss = SMVSettings.LoadAndCreateList(node, sclServices);
                            sclServices.GSEDirs = GSEDir.LoadAndCreateList(node, sclServices);
                            sclServices.GOOSEs = GOOSE.LoadAndCreateList(node, sclServices);
                            sclServices.GSSEs = GSSE.LoadAndCreateList(node, sclServices);
                            sclServices.SMVscs = SMVsc.LoadAndCreateList(node, sclServices);
                            sclServices.FileHandlings = FileHandling.LoadAndCreateList(node, sclServices);
                            sclServices.ConfLNss = ConfLNs.LoadAndCreateList(node, sclServices);
                            sclServices.ClientServicess = ClientServices.LoadAndCreateList(node, sclServices);
                            sclServices.ConfLdNames = ConfLdName.LoadAndCreateList(node, sclServices);
                            sclServices.SupSubscriptions = SupSubscription.LoadAndCreateList(node, sclServices);
                            sclServices.ConfSigRefs = ConfSigRef.LoadAndCreateList(node, sclServices);
                            sclServices.ValueHandlings = ValueHandling.LoadAndCreateList(node, sclServices);
                            sclServices.RedProts = RedProt.LoadAndCreateList(node, sclServices);
                            sclServices.TimeSyncProts = TimeSyncProt.LoadAndCreateList(node, sclServices);
                            sclServices.CommProts = CommProt.LoadAndCreateList(node, sclServices);
                        }
                    }
                }
            }
            // Returns null when no manager was available; otherwise it returns the new object,
            // whether or not it was placed in servicess.
            return sclServices;
        }


        /// <summary>
        /// Load a list from xml and create objects
        /// </summary>
        /// <param name="parentElement"></param>
        /// <param name="parentItem"></param>
        /// <returns></returns>
        public static List<SclElement> LoadAndCreateList(XElement parentElement, SclElement parentItem)
        {
            // Stays null only when parentElement is null, and then nothing is declared on
            // parentItem.
            List<SclElement> servicess = null;
            if (parentElement != null)
            {
                // Elements matches direct children only, in the SCL namespace given by ns_scl. The
                // query is deferred and runs when the foreach enumerates it.
                IEnumerable<XElement> services = from el in parentElement.Elements(SclDef.ns_scl +
                    SclDef.SCL_E_Services) select el;
                    // A fresh list is made even when nothing matches, so a present parent element
                    // gives an empty list, not null.
                    servicess = new List<SclElement>();
                // The list is handed to parentItem.DeclareElement before it is filled, and the
                // entries added below go into that same list object; parentItem must be non-null
                // here or the call throws NullReferenceException.
                parentItem.DeclareElement(SclDef.SCL_E_Services, servicess, false, true);
                if (servicess != null)
                {
                    foreach (XElement node in services)
                    {
                        // Each match is appended in document order with createXElement false,
                        // since the node comes from the existing XML; a null reference with the
                        // default After means servicess.Add.
                        CreateAndAddToList(parentItem, node, servicess, false);
                    }
                }
            }
            return servicess;
        }


        /* Partial def */
        partial void OnCreated(SclElementMng sclMng, SclElement parent, XElement xelement);

    } // class Services
} // namespace SclMng
