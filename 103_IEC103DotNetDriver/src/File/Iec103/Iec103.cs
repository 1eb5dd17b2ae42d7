/*
 * AIec103Setting is the base for one IEC 103 setting record, identified by an
 * Iec103SettingIdByDotNet that every getter passes to static AIec103DotNetFileDll calls, so most
 * values are read fresh from the DLL on each access rather than stored here. Only a value struct,
 * taken in the constructor and refreshed or freed through RefreshValueStructure and Dispose, and
 * the baselines used by Modified are kept locally. Writes go through protected virtual hooks
 * (SetValue, SetValueByIndex, SetValueByStructure) that do nothing here, so derived types supply
 * the real behaviour. Export and import are handed to Iec103SettingExport and Iec103SettingImport
 * built over this instance. LogicItemList is the list type used by the logic-structure hooks.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections.ObjectModel;
using System.Runtime.CompilerServices;
using Studio.Data.Driver.File;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;
using Studio.Data.Model.Settings;
using Studio.Logger;
using IEC103DotNetDriver.Bridge;
using IEC103DotNetDriver.File.Iec103.ImportExport;
using Studio.Data.Driver;

namespace IEC103DotNetDriver.File.Iec103
{
    /// <summary>
    /// Named list type returned and accepted by the ValueByLogicItemList property and the structure
    /// hooks below.
    /// </summary>
    public class LogicItemList : List<LogicItem> { }

    [Serializable]
    public abstract class AIec103Setting : ASettingElement, ISetting, ISettingElement, IExportableSetting, IImportableSetting
    {
        /// <summary>
        /// Starts at -1 from the constructor; only this class and derived classes can change it,
        /// through the protected setter.
        /// </summary>
        private int m_iBlockedCellNumber;
        private Iec103SettingIdByDotNet m_pSettingId;
        /// <summary>
        /// Cached value struct owned by this instance: RefreshValueStructure replaces it and
        /// ReleaseValueStructure frees it; while it is null, Enabled reports false.
        /// </summary>
        private Iec103SettingValueStruct m_ptrValueStruct;
        /// <summary>
        /// Baseline string for Modified, captured only by ResetInitialValue; Modified's last branch
        /// calls Equals on it, so it must be set before Modified is read when neither list baseline
        /// exists.
        /// </summary>
        private string m_InitialValue;
        /// <summary>
        /// Current logic rows that IsLogicValueModified compares against a baseline; a null list
        /// makes that comparison report unmodified.
        /// </summary>
        protected List<int[]> m_LogicValue;
        /// <summary>
        /// Logic baseline; when non-null it takes priority over the other two baselines in
        /// Modified.
        /// </summary>
        protected List<int[]> m_LogicInitalValue;
        /// <summary>
        /// Table baseline, used by Modified only when the logic baseline is null; compared element
        /// by element with GetValueByIndex.
        /// </summary>
        protected List<int> m_TabInitialValue;
        public int BlockedCellNumber
        {
            get
            {
                return m_iBlockedCellNumber;
            }
            protected set
            {
                m_iBlockedCellNumber = value;
            }
        }
        /// <summary>
        /// Returns the zero value of the enum; derived types override it to report their real data
        /// type.
        /// </summary>
        public virtual ISetting.tagDataType Type
        {
            get { return 0; }
        }
        protected Iec103SettingValueStruct ValueStructCache
        {
            get
            {
                return m_ptrValueStruct;
            }
        }
        /// <summary>
        /// The getter asks the DLL every time, so it reflects writes made elsewhere; the setter
        /// goes only through SetValue, which does nothing in this class.
        /// </summary>
        public virtual string Value
        {
            get
            {
                return AIec103DotNetFileDll.Iec103GetSettingValueStr(m_pSettingId);
            }
            set
            {
                SetValue(value);
            }
        }
        public virtual string InitialValue
        {
            get
            {
                return m_InitialValue;
            }
        }
        /// <summary>
        /// Takes the current Value as the new baseline, after which Modified stays false for
        /// string-valued settings until Value changes.
        /// </summary>
        public virtual void ResetInitialValue()
        {
            m_InitialValue = Value;
        }
        /// <summary>
        /// The setter also calls SetValue, so assigning a default writes the current value exactly
        /// as the Value setter does.
        /// </summary>
        public virtual string DefaultValue
        {
            get
            {
                return AIec103DotNetFileDll.Iec103GetDefaultSettingsValue(m_pSettingId);
            }
            set
            {
                SetValue(value);
            }
        }
        /// <summary>
        /// The setting's record number in the data model, which identifies it within the file.
        /// </summary>
        public string GUID
        {
            get
            {
                // Formatted with the invariant culture so the identifier text is the same under
                // every thread culture.
                return m_pSettingId.recNum.ToString(System.Globalization.CultureInfo.InvariantCulture);
            }
        }
        public string ValuePresentation
        {
            get
            {
                return AIec103DotNetFileDll.Iec103GetSettingPresentationValueStr(m_pSettingId);
            }
        }
        /// <summary>
        /// Wraps the single presentation string in a one-element array; types with several values
        /// override it.
        /// </summary>
        public virtual IEnumerable<string> MultiValuePresentation
        {
            get
            {
                return new string[] { ValuePresentation };
            }
        }
        /// <summary>
        /// Same DLL call as the base Value getter, so it keeps returning the DLL string even when a
        /// derived type overrides Value.
        /// </summary>
        public virtual string ValueRaw
        {
            get
            {
                return AIec103DotNetFileDll.Iec103GetSettingValueStr(m_pSettingId);
            }
        }
        public string MaxMausN
        {
            get
            {
                return AIec103DotNetFileDll.Iec103GetMaxMausNValue(m_pSettingId);
            }
        }
        /// <summary>
        /// Empty string means no maximum is reported; MinValue and StepSize below follow the same
        /// rule.
        /// </summary>
        public virtual string MaxValue
        {
            get
            {
                return String.Empty;
            }
        }
        public virtual string MinValue
        {
            get
            {
                return String.Empty;
            }
        }
        public virtual string StepSize
        {
            get
            {
                return String.Empty;
            }
        }
        public override bool Visible
        {
            get
            {
                // The DLL result is converted to int and any nonzero value counts as true; the
                // other flag properties use the same pattern.
                int iRet = (int)AIec103DotNetFileDll.Iec103IsSettingVisible(m_pSettingId);
                return iRet != 0;
            }
        }
        public override bool Enabled
        {
            get
            {
                int iRet = (int)AIec103DotNetFileDll.Iec103IsSettingEnabled(m_pSettingId);
                int iRetFpc = (int)AIec103DotNetFileDll.Iec103IsSettingEnabledFPC(m_pSettingId);
                // All three conditions must hold: for example both DLL flags nonzero but no cached
                // value struct still gives false.
                if (iRet != 0 && iRetFpc != 0 && m_ptrValueStruct != null)
                    return true;
                return false;
            }
        }
        public bool EnabledFPC
        {
            get
            {
                int iRet = (int)AIec103DotNetFileDll.Iec103IsSettingEnabledFPC(m_pSettingId);
                return iRet != 0;
            }
        }
        public bool Protected
        {
            get
            {
                int iRet = (int)AIec103DotNetFileDll.Iec103IsSettingProtection(m_pSettingId);
                return iRet != 0;
            }
        }
        public bool Controled
        {
            get
            {
                int iRet = (int)AIec103DotNetFileDll.Iec103IsSettingControl(m_pSettingId);
                return iRet != 0;
            }
        }
        public virtual bool Modified
        {
            get
            {
                // Checks are ordered: logic baseline first, then table baseline, and only when
                // both are null the string baseline.
                if (m_LogicInitalValue != null)
                {
                    return IsLogicValueModified(m_LogicInitalValue);
                }
                if (m_TabInitialValue != null)
                {
                    return !GetValueByIndex().SequenceEqual<int>(m_TabInitialValue);
                }
                return !m_InitialValue.Equals(Value);
            }
        }
        public bool IsReadOnly
        {
            get
            {
                int iRetVal = (int)AIec103DotNetFileDll.Iec103IsSettingReadOnly(m_pSettingId);
                return iRetVal != 0;
            }
        }
        public bool IsReadOnlyFPC
        {
            get
            {
                int iRetVal = (int)AIec103DotNetFileDll.Iec103IsSettingReadOnlyFPC(m_pSettingId);
                return iRetVal != 0;
            }
        }
        public bool IsWriteOnly
        {
            get
            {
                int iRetVal = (int)AIec103DotNetFileDll.Iec103IsSettingWriteOnly(m_pSettingId);
                return iRetVal != 0;
            }
        }
        public bool IsSingleSend
        {
            get
            {
                // Unlike the other flags, the DLL result is cast straight to bool instead of being
                // compared with zero.
                return (bool)AIec103DotNetFileDll.Iec103IsSettingSingleSend(m_pSettingId);
            }
        }
        public bool IsOfflineOnlyChanged
        {
            get
            {
                int iRetVal = (int)AIec103DotNetFileDll.Iec103IsOfflineOnlyChanged(m_pSettingId);
                return iRetVal != 0;
            }
        }
        public bool IsPassword
        {
            get
            {
                int iRetVal = (int)AIec103DotNetFileDll.Iec103IsSettingHasPassword(m_pSettingId);
                return iRetVal != 0;
            }
        }
        public uint DPType
        {
            get
            {
                return AIec103DotNetFileDll.Iec103GetDPType(m_pSettingId);
            }
        }
        public virtual ReadOnlyCollection<string> IndexStrings
        {
            get
            {
                // A new empty read-only list on each call; derived types with selectable values
                // override it.
                return new List<string>().AsReadOnly();
            }
        }
        public virtual string Unit
        {
            get
            {
                return String.Empty;
            }
        }
        public override bool IsUnitSymbol
        {
            get
            {
                return false;
            }
        }
        public override bool IsGroup
        {
            get 
            {
                return false;
            }
        }
        public int Row
        {
            get
            {
                return AIec103DotNetFileDll.Iec103GetSettingY(m_pSettingId);
            }
        }
        public int Column
        {
            get
            {
                return AIec103DotNetFileDll.Iec103GetSettingX(m_pSettingId);
            }
        }
        public virtual bool CapeExportable
        {
            get
            {
                return false;
            }
        }
        public virtual string CapeType
        {
            get
            {
                return String.Empty;
            }
        }
        public ReadOnlyCollection<ISetting> DependentSettings
        {
            get
            {
                // A new empty collection on each call, so callers never share or change an
                // instance.
                return new ReadOnlyCollection<ISetting>(new List<ISetting>());
            }
        }
        public override string Name
        {
            get
            {
                return AIec103DotNetFileDll.Iec103GetSettingName(m_pSettingId);
            }
        }

        protected Iec103SettingIdByDotNet SettingId
        {
            get
            {
                return m_pSettingId;
            }
        }
        public int RecordNumber
        {
            get
            {
                return (int)m_pSettingId.recNum;
            }
        }

        public LogicItemList ValueByLogicItemList
        {
            get
            {
                // Both accessors only forward to the virtual hooks, which return an empty list and
                // ignore input in this class.
                return GetValueByStructure();
            }
            set
            {
                SetValueByStructure(value);
            }
        }

        /// <summary>
        /// Reports false if either list is null, true if the row counts differ, otherwise true at
        /// the first row whose ints differ; e.g. rows {1,2} against {1,3} give true, and {1,2}
        /// against {1,2} give false.
        /// </summary>
        public bool IsLogicValueModified(List<int[]> list)
        {
            if (m_LogicValue == null || list == null)
            {
                return false;
            }
            if(m_LogicValue.Count != list.Count)
            {
                return true;
            }
            for (int i=0; i< m_LogicValue.Count; ++i)
            {
                if (!m_LogicValue[i].SequenceEqual<int>(list[i]))
                {
                    return true;
                }
            }
            return false;
        }

        public List<int> ValueByIndex
        {
            get 
            {
                return GetValueByIndex();
            }
            set
            {
                SetValueByIndex(value);
            }
        }

        public virtual bool ValueBlocked
        { 
            // Never blocked here, and the empty setter discards any assignment; types that support
            // blocking override both.
            get 
            {
                return false;
            }
            set
            {}
        }

        public virtual bool CanBlock
        { 
            get
            {
                return false;
            }
         }

        /// <summary>
        /// Accepts any value in this class; derived types can restrict it.
        /// </summary>
        public virtual bool CanBeValueChanged (String value)
        {
            return true;
        }

        public SettingAttributes ExportAttributes
        {
            get
            {
                throw new NotImplementedException("AIec103Setting.ExportAttributes: Fill the property based on ExportParameters method");
            } 
        }

        public SettingType ExportType
        {
            get
            {
                throw new NotImplementedException("AIec103Setting.ExportType: Fill the property based on ExportParameters method");
            }
        }

        protected AIec103Setting(Iec103SettingIdByDotNet settingId)
        {
            // The id is stored before RefreshValueStructure runs because that call reads
            // m_pSettingId; the refresh's return code is not checked here.
            m_iBlockedCellNumber = -1;
            m_pSettingId = settingId;
            RefreshValueStructure();
        }

        protected override void Dispose(bool __p1) 
        {
            // Frees the native value struct before the base class disposes its own state.
            ReleaseValueStructure();
            base.Dispose(__p1);
        }

        /// <summary>
        /// Write hook called by the Value and DefaultValue setters; a no-op until a derived type
        /// overrides it.
        /// </summary>
        protected virtual void SetValue(string newValue)
        {
            return;
        }

        public bool Select()
        {
            // True only when the DLL call returns 0.
            return AIec103DotNetFileDll.Iec103SetSelectedSetting(m_pSettingId) == 0;
        }

        public int Download()
        {
            throw new NotImplementedException("AIec103Setting.Download():.Net implementation do not support online operations.");
        }

        private int Upload()
        {
            throw new NotImplementedException("AIec103Setting.Upload(): .Net implementation do not support online operations.");
        }

        /// <summary>
        /// Default hooks: the getters return new empty lists and the setters ignore their input.
        /// </summary>
        protected virtual LogicItemList GetValueByStructure()
        {
            return new LogicItemList();
        }

        protected virtual bool SetValueByStructure(LogicItemList list)
        {
            return true;
        }

        protected virtual List<int> GetValueByIndex()
        {
            return new List<int>();
        }

        protected virtual void SetValueByIndex(List<int> list)
        {
            return;
        }

        /// <summary>
        /// True for any non-null argument; for a non-nullable value type T the value can never be
        /// null, so the result is always true.
        /// </summary>
        protected bool IsValidParam<T>(T val)
        {   
            if (val == null)
            {
                return false;
            }
            return true;
        }

    	private void ReleaseValueStructure()
	    {   
            // Frees only when a struct is held; the field is passed by ref to the free call.
            if (m_ptrValueStruct != null)
                AIec103DotNetFileDll.Iec103FreeSettingValueStruct(ref m_ptrValueStruct);
        }
        public virtual int RefreshValueStructure()
        {
            // The old struct is released first so replacing it does not keep two copies alive.
            ReleaseValueStructure();
            int iRetVal = AIec103DotNetFileDll.Iec103GetSettingValueStruct(m_pSettingId, ref m_ptrValueStruct);
            // Return codes 0 and -9 both count as success (0); any other code, for example -5, is
            // reported as -2.
            if (iRetVal != -9 && iRetVal != 0)
            {
                return -2;
            }
            return 0;
        }

	    protected int WriteValueStructure()
	    {
            // The -100 start value is always overwritten by the first DLL call.
            int iRetVal = -100;
            Iec103SettingValueStruct pIndSetting = null;
		    
            // Fetches a fresh struct into a local variable; a negative code is returned unchanged
            // and nothing is written.
            iRetVal = AIec103DotNetFileDll.Iec103GetSettingValueStruct(m_pSettingId, ref pIndSetting);
            if (iRetVal < 0)
                return iRetVal;

            // Passes the cached struct and the freshly fetched one together; the DLL result
            // becomes the method's result.
            iRetVal = AIec103DotNetFileDll.Iec103SetSettingValueStruct(m_pSettingId, m_ptrValueStruct, pIndSetting);
            return iRetVal;
        }

        public virtual LogicItemList IndexStrings_AsPossibleLogicItems() 
        { 
            return new LogicItemList(); 
        }

        // From IExportableSetting
        public ExportableParameters ExportParameters()
        {
            // A new exporter is built over this setting on each call, and its Make result is
            // returned.
            Iec103SettingExport exporter = new Iec103SettingExport(this);
            return exporter.Make();
        }

        public SettingAttributes GetSettingAttributes()
        {
            // Flags are OR-ed together; e.g. an undefined setting that is also an F number yields
            // UndefinedValue | FSetting.
            SettingAttributes attributes = 0;

            if (ValueBlocked)
            {
                attributes |= SettingAttributes.Blocked;
            }
            // Undefined, overflowed and not-measured exclude each other: only the first true check
            // of the three is added.
            if (!AIec103DotNetFileDll.Iec103IsSettingDefined(m_pSettingId))
            {
                attributes |= SettingAttributes.UndefinedValue;
            }
            else if (AIec103DotNetFileDll.Iec103IsSettingOverflowed(m_pSettingId))
            {
                attributes |= SettingAttributes.TooBigValue;
            }
            else if (AIec103DotNetFileDll.Iec103IsSettingNotMeasured(m_pSettingId))
            {
                attributes |= SettingAttributes.NotMeasuredValue;
            }

            if (AIec103DotNetFileDll.Iec103IsSettingFNumber(m_pSettingId))
            {
                attributes |= SettingAttributes.FSetting;
            }
            if (AIec103DotNetFileDll.Iec103IsSettingSoftwareVersion(m_pSettingId))
            {
                attributes |= SettingAttributes.SoftwareVersion;
            }
            if (AIec103DotNetFileDll.Iec103IsSettingOrderNumber(m_pSettingId))
            {
                attributes |= SettingAttributes.OrderNumber;
            }

            return attributes;
        }

        // From IImportableSetting
        public bool ImportParameters(ImportableParameters importableParameters)
        {
            // A new importer is built on each call; its Make result decides the return value.
            Iec103SettingImport importer = new Iec103SettingImport(this);
            return importer.Make(importableParameters);
        }

        /// <summary>
        /// No possible values in this class; derived types with value tables override it.
        /// </summary>
        public virtual int PossibleValuesCount() { return 0; }

        public virtual int GetItemsTableStartIndex()
        {
            // Both table bounds come from the setting's model, looked up by record number.
            return SettingId.model.getTabStart((int)SettingId.recNum);
        }

        public virtual int GetItemsTableEndIndex()
        {
            return SettingId.model.getTabEnd((int)SettingId.recNum);
        }
    }

} //namespace IEC103DotNetDriver.File.Iec103
