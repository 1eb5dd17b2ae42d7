/*
 * Wraps one setting of an IEC 103 settings file held in native memory, reading and writing it
 * through the AIec103FileDll bridge. The object keeps a native setting id and a native value
 * structure. Getters such as Value, ValueByIndex and ValuePresentation first call
 * RefreshValueStructure to reload that structure. Setters edit the structure as it was last loaded
 * and then push it back with WriteValueStructure, and the structure's Type code picks which parse
 * or edit helper runs. Flag getters, Name, Row and Column query the bridge directly by setting id,
 * and Download and Upload call the bridge's online read and write for this setting.
 */
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;
namespace Studio.Data.Driver.File.Iec103
{
    using Studio.Data.Driver;
    using Studio.Data.Driver.Iec103;
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Diagnostics;
    using System.Globalization;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;

    [Serializable]
    public partial class AIec103Setting : ASettingElement, ISetting
    {
        /// <summary>
        /// Result of the last CanBeValueChanged call: the blocked record the bridge reported, or -1
        /// when nothing blocks the change. Both constructors start it at -1.
        /// </summary>
        private int m_iBlockedCellNumber;
        /// <summary>
        /// Native value structure for this setting, loaded by RefreshValueStructure and read
        /// through its Type code by almost every member. It may still be null after construction if
        /// the first refresh failed. ReleaseValueStructure frees it and sets it back to null.
        /// </summary>
        private unsafe Iec103SettingValueStruct* m_ptrValueStruct;
        /// <summary>
        /// File handle passed to Select, Download and Upload; -1 when built with the parameterless
        /// constructor.
        /// </summary>
        private int m_lFileId;
        private int m_iGroupId;
        private int m_iColumnId;
        /// <summary>
        /// Exposed unchanged through CellId.
        /// </summary>
        private int m_iCellId;
        /// <summary>
        /// Native id of this setting, passed to every bridge query. The parameterless constructor
        /// leaves it null. Dispose frees only the value structure, not this id.
        /// </summary>
        private unsafe Iec103SettingId* m_pSettingId;
        /// <summary>
        /// Snapshot of Value taken by ResetInitialValue; null until that has been called.
        /// </summary>
        private string m_InitialValue;
        /// <summary>
        /// Plain stored value for DefaultValue; neither constructor sets it, so it starts as null.
        /// </summary>
        private string m_DefaultValue;

        /// <summary>
        /// Stores the file, group, column and cell ids and the native setting id, then loads the
        /// value structure once. A failed load is only logged, so the object still exists with a
        /// possibly null value structure until a later getter refreshes it.
        /// </summary>
        public unsafe AIec103Setting(int lFileId, int iGroupId, int iColumnId, int iCellId, Iec103SettingId* settingId)
        {
            // Stays false if any step throws, so the finally block can dispose the half-built
            // object before the exception leaves the constructor.
            bool flag = false;
            try
            {
                this.m_iBlockedCellNumber = -1;
                this.m_lFileId = lFileId;
                this.m_iGroupId = iGroupId;
                this.m_iColumnId = iColumnId;
                this.m_iCellId = iCellId;
                this.m_pSettingId = settingId;
                // A nonzero return is treated as failure; members that read m_ptrValueStruct
                // without refreshing assert on it in that case.
                if (0 != this.RefreshValueStructure())
                {
                    Debug.WriteLine("AIec103Setting(): RefreshValueStructure() failed - ValueStruct is not valid till next setting value read (or refresh).");
                }
                flag = true;
            }
            finally
            {
                if (!flag)
                {
                    // Runs only when construction threw, releasing whatever value structure was
                    // already loaded.
                    base.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Builds an empty setting with every id at -1 and a null setting id, so members that
        /// dereference SettingId, such as Name, Select and RecordNumber, cannot be used on it.
        /// </summary>
        public AIec103Setting()
        {
            bool flag = false;
            try
            {
                this.m_iBlockedCellNumber = -1;
                this.m_lFileId = -1;
                this.m_iGroupId = -1;
                this.m_iColumnId = -1;
                this.m_iCellId = -1;
                flag = true;
            }
            finally
            {
                if (!flag)
                {
                    base.Dispose(true);
                }
            }
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool A_0)
        {
            // Both branches end in DisposeNative, so the value structure is released whether
            // Dispose is called directly or from the finalizer path.
            if (A_0)
            {
                try
                {
                    this.DisposeManaged();
                }
                finally
                {
                    // In the finally block so the base class is disposed even when releasing the
                    // native structure throws.
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    this.DisposeNative();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }

        /// <summary>
        /// Has no managed resources of its own and only forwards to DisposeNative.
        /// </summary>
        private void DisposeManaged()
        {
            this.DisposeNative();
        }

        /// <summary>
        /// Frees the native value structure. ReleaseValueStructure nulls the pointer, so calling
        /// this twice is harmless.
        /// </summary>
        private void DisposeNative()
        {
            this.ReleaseValueStructure();
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual unsafe bool Select()
        {
            System.Diagnostics.Debug.Assert(null != this.SettingId);
            Iec103SettingId* settingId = this.SettingId;
            return (AIec103FileDll.Iec103SetSelectedSetting((int)this.m_lFileId, settingId) == 0);
        }

        /// <summary>
        /// Maps the native Type code of the loaded structure to the interface enum without
        /// refreshing it first. Codes 1 to 12 each have a case, for example 4 gives
        /// tagDataType_Analog and 5 gives eIec103DPSelectionTab; any other code yields the enum's
        /// zero value.
        /// </summary>
        public virtual unsafe ISetting.tagDataType Type
        {
            get
            {
                System.Diagnostics.Debug.Assert(null != this.m_ptrValueStruct, "this->m_ptrValueStruct should not be null.");
                switch (this.m_ptrValueStruct->Type)
                {
                    case 1:
                        return ISetting.tagDataType.eIec103MPDate;

                    case 2:
                        return ISetting.tagDataType.eIec103MPTime;

                    case 3:
                        return ISetting.tagDataType.eIec103MPIpAddr;

                    case 4:
                        return ISetting.tagDataType.tagDataType_Analog;

                    case 5:
                        return ISetting.tagDataType.eIec103DPSelectionTab;

                    case 6:
                        return ISetting.tagDataType.eIec103DPConfigTab;

                    case 7:
                        return ISetting.tagDataType.eIec103DPLogic;

                    case 8:
                        return ISetting.tagDataType.eIec103DPLogicOred;

                    case 9:
                        return ISetting.tagDataType.eIec103DPLogicDNP;

                    case 10:
                        return ISetting.tagDataType.eIec103DPReset;

                    case 11:
                        return ISetting.tagDataType.eIec103DPBitStream;

                    case 12:
                        return ISetting.tagDataType.eIec103DPText;
                }
                return 0;
            }
        }

        /// <summary>
        /// The getter reloads the structure and returns text from the bridge; the setter dispatches
        /// on the already loaded Type code and writes the structure back.
        /// </summary>
        public virtual unsafe string Value
        {
            get
            {
                string empty = string.Empty;
                if (0 == this.RefreshValueStructure())
                {
                    System.Diagnostics.Debug.Assert(null != this.m_ptrValueStruct);
                    // Selection tables (code 5) are turned into text by GetValueSelectionTab;
                    // every other type takes the bridge's value string for the setting id.
                    if (this.m_ptrValueStruct->Type != 5)
                    {
                        System.Diagnostics.Debug.Assert(null != this.SettingId);
                        empty = new string(AIec103FileDll.Iec103GetSettingValueStr(this.SettingId));
                    }
                    else
                    {
                        empty = this.GetValueSelectionTab();
                    }
                    return empty;
                }
                Debug.WriteLine("AIec103Setting(): RefreshValueStructure() failed - ValueStruct is not valid till next setting value read (or refresh).");
                // On a failed refresh the result is the empty string, not null.
                return empty;
            }
            set
            {
                System.Diagnostics.Debug.Assert(null != this.m_ptrValueStruct, "m_ptrValueStruct is null");
                Stopwatch sw = Stopwatch.StartNew();
                // Uses the structure as the getter or constructor last loaded it; no refresh
                // happens here, so a stale or null structure is what gets edited.
                switch (this.m_ptrValueStruct->Type)
                {
                    case 1:
                        this.SetValueDate(value);
                        break;

                    case 2:
                        this.SetValueTime(value);
                        break;

                    case 3:
                        this.SetValueIpAddr(value);
                        break;

                    case 4:
                        this.SetValueAnalog(value);
                        break;

                    case 5:
                        this.SetValueSelectionTab(value);
                        break;

                    case 6:
                        this.SetValueConfigTab(value);
                        break;

                    case 11:
                        this.SetValueBitStream(value);
                        break;

                    case 12:
                        this.SetValueText(value);
                        break;

                    // Codes 7 to 10 and any unknown code only mark the setting as edited and
                    // return early, so neither WriteValueStructure nor the timing log runs.
                    default:
                        System.Diagnostics.Debug.Assert(null != this.SettingId);
                        AIec103FileDll.Iec103EditSetting(this.SettingId);
                        Debug.WriteLine("Setting value aborted because of writing value is not neccessary");
                        return;
                }
                // The IP address and analog helpers rethrow conversion errors, so this write does
                // not run when their text was not parsed.
                this.WriteValueStructure();
                sw.Stop();
                Debug.WriteLine("AIec103Setting::Value::set(..). Execution time : " + sw.Elapsed);
            }
        }

        public virtual string InitialValue
        {
            get
            {
                return this.m_InitialValue;
            }
        }

        /// <summary>
        /// Reads Value, which refreshes the structure and queries the bridge, and keeps the result
        /// as the new InitialValue baseline.
        /// </summary>
        public virtual void ResetInitialValue()
        {
            this.m_InitialValue = this.Value;
        }

        /// <summary>
        /// Returns the bridge's display form of the value rather than the raw value string; the
        /// empty string if the refresh fails.
        /// </summary>
        public virtual unsafe string ValuePresentation
        {
            get
            {
                string empty = string.Empty;
                if (0 == this.RefreshValueStructure())
                {
                    System.Diagnostics.Debug.Assert(null != this.m_ptrValueStruct);
                    System.Diagnostics.Debug.Assert(null != this.SettingId);
                    return new string(AIec103FileDll.Iec103GetSettingPresentationValueStr(this.SettingId));
                }
                Debug.WriteLine("AIec103Setting(): RefreshValueStructure() failed - ValueStruct is not valid till next setting value read (or refresh).");
                return empty;
            }
        }

        /// <summary>
        /// True when the bridge reports a nonzero visibility flag for the setting id.
        /// </summary>
        public override unsafe bool Visible
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                System.Diagnostics.Debug.Assert(null != this.m_pSettingId);
                return (0 != AIec103FileDll.Iec103IsSettingVisible(this.m_pSettingId));
            }
        }

        /// <summary>
        /// True only when both the plain enabled flag and the FPC enabled flag are nonzero; for
        /// example, enabled 1 with FPC 0 gives false.
        /// </summary>
        public override unsafe bool Enabled
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                System.Diagnostics.Debug.Assert(null != this.m_pSettingId);
                int enabled = AIec103FileDll.Iec103IsSettingEnabled(this.m_pSettingId);
                int enabledFPC = AIec103FileDll.Iec103IsSettingEnabledFPC(this.m_pSettingId);
                return (enabled != 0) && (enabledFPC != 0);
            }
        }

        /// <summary>
        /// The FPC flag on its own, without the plain enabled flag that Enabled also checks.
        /// </summary>
        public virtual unsafe bool EnabledFPC
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                System.Diagnostics.Debug.Assert(null != this.m_pSettingId);
                return (0 != AIec103FileDll.Iec103IsSettingEnabledFPC(this.m_pSettingId));
            }
        }

        /// <summary>
        /// True when the bridge reports a nonzero protection flag.
        /// </summary>
        public virtual unsafe bool Protected
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                System.Diagnostics.Debug.Assert(null != this.m_pSettingId);
                return (0 != AIec103FileDll.Iec103IsSettingProtection(this.m_pSettingId));
            }
        }

        /// <summary>
        /// True when the bridge reports a nonzero control flag.
        /// </summary>
        public virtual unsafe bool Controled
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                System.Diagnostics.Debug.Assert(null != this.m_pSettingId);
                return (0 != AIec103FileDll.Iec103IsSettingControl(this.m_pSettingId));
            }
        }

        /// <summary>
        /// True when the bridge reports the setting as edited. If the call throws, the error is
        /// logged and the result is false.
        /// </summary>
        public virtual unsafe bool Modified
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                int num = 0;
                Iec103SettingId* settingId = this.SettingId;
                System.Diagnostics.Debug.Assert(null != settingId);
                try
                {
                    num = AIec103FileDll.Iec103IsSettingEdited(settingId);
                }
                catch (Exception exception)
                {
                    Debug.WriteLine("AIec103Setting::Modified::get(): failed.");
                    Debug.WriteLine("Setting name: '" + this.Name + "'");
                    Debug.WriteLine(exception.Message);
                }
                return (0 != num);
            }
        }

        /// <summary>
        /// A setting is always a leaf in the settings tree, never a group.
        /// </summary>
        public override bool IsGroup
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Vertical position from the bridge's Y query; -1 if the call throws.
        /// </summary>
        public virtual unsafe int Row
        {
            get
            {
                int num = -1;
                Iec103SettingId* settingId = this.SettingId;
                System.Diagnostics.Debug.Assert(null != settingId);
                try
                {
                    num = AIec103FileDll.Iec103GetSettingY(settingId);
                }
                catch (Exception exception)
                {
                    Debug.WriteLine("AIec103Setting::Row::get(): failed.");
                    Debug.WriteLine("Group name: '" + this.Name + "'");
                    Debug.WriteLine(exception.Message);
                    num = -1;
                }
                return num;
            }
        }

        /// <summary>
        /// Horizontal position from the bridge's X query; -1 if the call throws.
        /// </summary>
        public virtual unsafe int Column
        {
            get
            {
                int num = -1;
                Iec103SettingId* settingId = this.SettingId;
                System.Diagnostics.Debug.Assert(null != settingId);
                try
                {
                    num = AIec103FileDll.Iec103GetSettingX(settingId);
                }
                catch (Exception exception)
                {
                    Debug.WriteLine("AIec103Setting::Column::get(): failed.");
                    Debug.WriteLine("Group name: '" + this.Name + "'");
                    Debug.WriteLine(exception.Message);
                    num = -1;
                }
                return num;
            }
        }

        /// <summary>
        /// True for analog, selection table, config table, OR-ed logic and text types; every other
        /// type is logged and reported as not exportable. Reading Type needs a loaded value
        /// structure.
        /// </summary>
        public virtual bool CapeExportable
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                switch (this.Type)
                {
                    case ISetting.tagDataType.tagDataType_Analog:
                    case ISetting.tagDataType.eIec103DPSelectionTab:
                    case ISetting.tagDataType.eIec103DPConfigTab:
                    case ISetting.tagDataType.eIec103DPLogicOred:
                    case ISetting.tagDataType.eIec103DPText:
                        return true;
                }
                int row = this.Row;
                int column = this.Column;
                // The position is logged as column then row in hex with at least two digits each;
                // column 2 and row 10 print as "020A".
                Debug.WriteLine(string.Concat(new object[] { " * CAPE WARNING : Not exportable : Setting type not supported [", column.ToString("X02"), row.ToString("X02"), "] ", this.Name, " ( ", this.Type.ToString(), " )" }));
                return false;
            }
        }

        /// <summary>
        /// Fetched from the bridge on every read rather than cached.
        /// </summary>
        public override unsafe string Name
        {
            get
            {
                Iec103SettingId* settingId = this.SettingId;
                System.Diagnostics.Debug.Assert(null != settingId);
                return new string(AIec103FileDll.Iec103GetSettingName(settingId));
            }
        }

        public int CellId
        {
            get
            {
                return this.m_iCellId;
            }
        }

        public unsafe Iec103SettingId* SettingId
        {
            get
            {
                return this.m_pSettingId;
            }
        }

        public unsafe int RecordNumber
        {
            get
            {
                // This dereferences m_pSettingId with no null check. The record number is the
                // first field of the bridge's setting id.
                return *(int*)this.m_pSettingId;
            }
        }

        /// <summary>
        /// Reads this setting online through the bridge with a null third argument. Returns 0 on
        /// success, and -1 when the bridge returns nonzero or throws, since num keeps its -1 start
        /// value when the call throws.
        /// </summary>
        public unsafe int Download()
        {
            int num = -1;
            try
            {
                num = AIec103FileDll.Iec103ReadOnlineSetting((int)this.m_lFileId, this.SettingId, null);
            }
            catch (Exception exception)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103Setting::Download(): " + exception.Message);
            }
            if (0 != num)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103Setting::Download(): AIec103FileDll_Replacable::Iec103ReadOnlineSettingC() failed.");
                return -1;
            }
            return 0;
        }

        /// <summary>
        /// Writes this setting online through the bridge with the same result rules as Download: 0
        /// on success, -1 on a nonzero code or an exception.
        /// </summary>
        public unsafe int Upload()
        {
            int num = -1;
            try
            {
                num = AIec103FileDll.Iec103WriteOnlineSetting((int)this.m_lFileId, this.SettingId, null);
            }
            catch (Exception exception)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103Setting::Upload(): " + exception.Message);
            }
            if (0 != num)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103Setting::Upload(): AIec103FileDll_Replacable::Iec103WriteOnlineSettingC() failed.");
                return -1;
            }
            return 0;
        }

        /// <summary>
        /// The getter returns a new empty LogicItemList after a successful refresh, and null when
        /// the refresh fails. The setter acts only on logic type 7 and writes the structure only
        /// when ValueByStructure_SetLogic returns true.
        /// </summary>
        public unsafe LogicItemList ValueByLogicItemList
        {
            get
            {
                LogicItemList logic = null;
                if (0 == this.RefreshValueStructure())
                {
                    System.Diagnostics.Debug.Assert(null != this.m_ptrValueStruct, "m_ptrValueStruct is null");
                    if (null == logic)
                    {
                        logic = new LogicItemList();
                    }
                    return logic;
                }
                Debug.WriteLine("AIec103Setting(): RefreshValueStructure() failed - ValueStruct is not valid till next setting value read (or refresh).");
                return logic;
            }
            set
            {
                System.Diagnostics.Debug.Assert(null != value, "value is null.");
                System.Diagnostics.Debug.Assert(null != this.m_ptrValueStruct, "m_ptrValueStruct is null");
                // The setter reads the type from the structure as last loaded, without a refresh.
                int type = this.m_ptrValueStruct->Type;
                if (type != 7)
                {
                    Debug.WriteLine("Not supported type in ValueByIndex::set() [" + type + "].");
                }
                else
                {
                    bool flag = this.ValueByStructure_SetLogic(value);
                    if (flag)
                    {
                        this.WriteValueStructure();
                    }
                }
            }
        }

        /// <summary>
        /// Each read builds a new, empty read-only list.
        /// </summary>
        public virtual ReadOnlyCollection<ISetting> DependentSettings
        {
            get
            {
                List<ISetting> list = new List<ISetting>();
                return new ReadOnlyCollection<ISetting>(list);
            }
        }

        /// <summary>
        /// Any operator without a case, including None, maps to the native OR operator.
        /// </summary>
        public DPLogicOper LogicOperatorToNative(LogicOperators value)
        {
            switch (value)
            {
                case LogicOperators.AND:
                    return DPLogicOper.Iec103AndOper;

                case LogicOperators.OR:
                    return DPLogicOper.Iec103OrOper;

                case LogicOperators.NOT:
                    return DPLogicOper.Iec103NotOper;

                case LogicOperators.AND_NOT:
                    return DPLogicOper.Iec103AndNotOper;

                case LogicOperators.OR_NOT:
                    return DPLogicOper.Iec103OrNotOper;
            }
            return DPLogicOper.Iec103OrOper;
        }

        /// <summary>
        /// Any unknown native operator maps to None. A round trip is not symmetric: None goes to
        /// the native OR operator and comes back as OR.
        /// </summary>
        public LogicOperators NativeToLogicOperator(DPLogicOper value)
        {
            switch (value)
            {
                case DPLogicOper.Iec103OrOper:
                    return LogicOperators.OR;

                case DPLogicOper.Iec103AndOper:
                    return LogicOperators.AND;

                case DPLogicOper.Iec103NotOper:
                    return LogicOperators.NOT;

                case DPLogicOper.Iec103OrNotOper:
                    return LogicOperators.OR_NOT;

                case DPLogicOper.Iec103AndNotOper:
                    return LogicOperators.AND_NOT;
            }
            return LogicOperators.None;
        }

        /// <summary>
        /// Checks whether a candidate value may be applied. Only selection tables (code 5) are
        /// tested: the candidate is put into the loaded structure with SetValueSelectionTab, and
        /// the bridge then reports a blocking record. The structure is not written back here. The
        /// result is kept for GetBlockedCellNumber, and the method returns true only when it is -1.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool CanBeValueChanged(string value)
        {
            int num = -1;
            Iec103SettingId* settingId = this.SettingId;
            System.Diagnostics.Debug.Assert(null != settingId);
            // Dereferences the value structure directly, so it must already be loaded. For every
            // other type num stays -1, and the change is reported as allowed.
            if (this.m_ptrValueStruct->Type == 5)
            {
                this.SetValueSelectionTab(value);
                try
                {
                    num = AIec103FileDll.Iec103GetBlockedRecord(settingId, (IEC103DllWrapper.File.Iec103SettingValueStruct*)this.m_ptrValueStruct);
                }
                catch (Exception exception)
                {
                    Debug.WriteLine("AIec103Setting::CanBeValueChanged");
                    Debug.WriteLine(exception.Message);
                }
            }
            this.m_iBlockedCellNumber = num;
            return (num == -1);
        }

        /// <summary>
        /// Returns what the last CanBeValueChanged stored, or -1 if it was never called.
        /// </summary>
        public int GetBlockedCellNumber()
        {
            return this.m_iBlockedCellNumber;
        }

        /// <summary>
        /// Exposes table and logic settings as lists of indices. The getter refreshes and
        /// dispatches on type codes 6 to 9, and any other type gives an empty list.
        /// </summary>
        public virtual unsafe List<int> ValueByIndex
        {
            get
            {
                List<int> configTabItems = new List<int>();
                if (0 == this.RefreshValueStructure())
                {
                    System.Diagnostics.Debug.Assert(null != this.m_ptrValueStruct, "m_ptrValueStruct is null");
                    switch (this.m_ptrValueStruct->Type)
                    {
                        case 6:
                            configTabItems = this.ValueByIndex_GetConfigTab();
                            return configTabItems;

                        case 7:
                            configTabItems = this.ValueByIndex_GetLogic();
                            return configTabItems;

                        case 8:
                            configTabItems = this.ValueByIndex_GetLogicOred();
                            return configTabItems;

                        case 9:
                            configTabItems = this.ValueByIndex_GetLogicDNP();
                            return configTabItems;
                    }
                    return configTabItems;
                }
                // On a failed refresh the result is an empty list, not null.
                Debug.WriteLine("AIec103Setting(): RefreshValueStructure() failed - ValueStruct is not valid till next setting value read (or refresh).");
                return configTabItems;
            }
            set
            {
                System.Diagnostics.Debug.Assert(null != value, "value is null.");
                System.Diagnostics.Debug.Assert(null != this.m_ptrValueStruct, "m_ptrValueStruct is null");
                // The structure is written back only when the type helper returns true; helpers
                // that return false leave the native value unwritten.
                bool flag = false;
                int type = this.m_ptrValueStruct->Type;
                switch (type)
                {
                    case 6:
                        flag = this.ValueByIndex_SetConfigTab(value);
                        break;

                    case 7:
                        flag = this.ValueByIndex_SetLogic(value);
                        break;

                    case 8:
                        flag = this.ValueByIndex_SetLogicOred(value);
                        break;

                    case 9:
                        flag = this.ValueByIndex_SetLogicDNP(value);
                        break;

                    default:
                        Debug.WriteLine("Not supported type in ValueByIndex::set() [" + type + "].");
                        break;
                }
                if (flag)
                {
                    this.WriteValueStructure();
                }
            }
        }

        [return: MarshalAs(UnmanagedType.U1)]
        private unsafe bool IsValidParamAndType(object value, Iec103Value_t eType)
        {
            System.Diagnostics.Debug.Assert(null != value, "Value parameter is null.");
            System.Diagnostics.Debug.Assert(((int)eType) == this.m_ptrValueStruct->Type, "Incorect data type.");
            return ((null != value) && (((int)eType) == this.m_ptrValueStruct->Type));
        }

        [return: MarshalAs(UnmanagedType.U1)]
        private unsafe bool IsValidParamAndType(string val, Iec103Value_t eType)
        {
            System.Diagnostics.Debug.Assert(null != val, "Val parameter is null.");
            System.Diagnostics.Debug.Assert(((int)eType) == this.m_ptrValueStruct->Type, "Incorect data type.");
            return ((null != val) && (((int)eType) == this.m_ptrValueStruct->Type));
        }

        /// <summary>
        /// Returns a new empty list for the DNP logic type.
        /// </summary>
        private List<int> ValueByIndex_GetLogicDNP()
        {
            return new List<int>();
        }

        /// <summary>
        /// Yields at most one index: the selected record, when it differs from the preselected one
        /// and is not negative. With preselect 0 and selection 3 the result is [3]; a selection
        /// equal to preselect, or -1, gives an empty list.
        /// </summary>
        private unsafe List<int> ValueByIndex_GetConfigTab()
        {
            List<int> list = new List<int>();
            if (6 != this.m_ptrValueStruct->Type)
            {
                return list;
            }
            Iec103SettingValueStruct_DPConfigTab* pTab = this.m_ptrValueStruct->pTab;
            int selectedRecord = pTab->SelectedRecord;
            if ((selectedRecord != pTab->PreselectRecord) && (selectedRecord > -1))
            {
                list.Add(selectedRecord);
            }
            return list;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        private unsafe bool ValueByIndex_SetLogic(List<int> value)
        {
            System.Diagnostics.Debug.Assert(null != this.SettingId);
            Iec103SettingId* settingId = this.SettingId;
            AIec103FileDll.Iec103EditSetting(settingId);
            return false;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        private unsafe bool ValueByIndex_SetLogicDNP(List<int> value)
        {
            System.Diagnostics.Debug.Assert(null != this.SettingId);
            Iec103SettingId* settingId = this.SettingId;
            AIec103FileDll.Iec103EditSetting(settingId);
            return false;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        private unsafe bool ValueByIndex_SetConfigTab(List<int> value)
        {
            if ((null != value) && (6 == this.m_ptrValueStruct->Type))
            {
                Iec103SettingValueStruct_DPConfigTab* pTab = this.m_ptrValueStruct->pTab;
                if (value.Count == 0)
                {
                    pTab->SelectedRecord = pTab->PreselectRecord;
                }
                else
                {
                    pTab->SelectedRecord = value[0];
                }
                return true;
            }
            return false;
        }

        private unsafe void SetValueIpAddr(string val)
        {
            if (this.IsValidParamAndType(val, Iec103Value_t.Iec103Value_MPIpAddr))
            {
                Iec103SettingValueStruct_MPIpAddr* pIpAddr = this.m_ptrValueStruct->pIpAddr;
                try
                {
                    byte[] octets = new byte[4];
                    for (int i = 0; i < 4; i++)
                    {
                        octets[i] = ((byte*)pIpAddr)[i];
                    }
                    string str = val.Trim();
                    int startIndex = 0;
                    int octetIndex = 0;
                    while ((startIndex < str.Length) && (octetIndex < 4))
                    {
                        int separatorIndex = str.IndexOf(".", startIndex);
                        if (-1 == separatorIndex)
                        {
                            separatorIndex = str.Length;
                        }
                        // An empty part such as in "1..2" or a value above 255 makes
                        // Convert.ToByte throw. The throw comes before any byte is copied back, so
                        // the native address stays unchanged.
                        octets[octetIndex] = Convert.ToByte(str.Substring(startIndex, separatorIndex - startIndex));
                        startIndex = separatorIndex + 1;
                        octetIndex++;
                    }
                    for (int i = 0; i < 4; i++)
                    {
                        ((byte*)pIpAddr)[i] = octets[i];
                    }
                }
                catch (Exception exception)
                {
                    Debug.WriteLine("Convertion failed.");
                    Debug.WriteLine(exception.Message);
                    // Rethrown so the Value setter stops before WriteValueStructure.
                    throw;
                }
            }
        }

        /// <summary>
        /// Parses the text as a double with invariant culture and stores it in the native analog
        /// value. A type mismatch leaves the value untouched. Any parse error is logged and
        /// rethrown.
        /// </summary>
        private unsafe void SetValueAnalog(string val)
        {
            Exception innerException = null;
            if (this.IsValidParamAndType(val, Iec103Value_t.Iec103Value_DPAnalog))
            {
                try
                {
                    Iec103SettingValueStruct_DPAnalog* pAnalog = this.m_ptrValueStruct->pAnalog;
                    // Every occurrence of the unit text is removed before parsing. With unit "A",
                    // "1.5A" parses as 1.5. An empty unit leaves the text as it is.
                    string str = new string(pAnalog->Unit);
                    string str2 = string.IsNullOrEmpty(str) ? val : val.Replace(str, string.Empty);
                    // The invariant culture reads '.' as the decimal point and allows ',' as a
                    // group separator, so "1,5" parses as 15. Empty text throws.
                    pAnalog->Value = Convert.ToDouble(str2, CultureInfo.InvariantCulture);
                }
                catch (Exception exception)
                {
                    innerException = exception;
                    Debug.WriteLine("Convertion failed.");
                    Debug.WriteLine(innerException.Message);
                    throw;
                }
            }
        }

        /// <summary>
        /// Ignores the text and only marks the setting as edited. The Value setter still writes the
        /// unchanged structure afterwards.
        /// </summary>
        private unsafe void SetValueConfigTab(string val)
        {
            System.Diagnostics.Debug.Assert(null != this.SettingId);
            Iec103SettingId* settingId = this.SettingId;
            AIec103FileDll.Iec103EditSetting(settingId);
        }

        /// <summary>
        /// Ignores the text and only marks the setting as edited, after which the Value setter
        /// writes the structure back.
        /// </summary>
        private unsafe void SetValueBitStream(string val)
        {
            System.Diagnostics.Debug.Assert(null != this.SettingId);
            Iec103SettingId* settingId = this.SettingId;
            AIec103FileDll.Iec103EditSetting(settingId);
        }

        /// <summary>
        /// Hands the structure back to the bridge to free. Errors are logged and swallowed, and the
        /// finally block nulls the pointer either way, so a second call does nothing.
        /// </summary>
        private unsafe void ReleaseValueStructure()
        {
            if (this.m_ptrValueStruct != null)
            {
                try
                {
                    AIec103FileDll.Iec103FreeSettingValueStruct((IEC103DllWrapper.File.Iec103SettingValueStruct*)this.m_ptrValueStruct);
                }
                catch (Exception exception)
                {
                    Debug.WriteLine("AIec103Setting::ReleaseValueStruct::get(): Iec103FreeSettingValueStruct() failed.");
                    Debug.WriteLine(exception.Message);
                }
                finally
                {
                    this.m_ptrValueStruct = null;
                }
            }
        }

        /// <summary>
        /// Pushes the loaded structure back to the bridge for this setting id, with false as the
        /// third argument. Returns the bridge's code, 0 on success, or -100 when the call threw.
        /// The Value and ValueByIndex setters discard this result.
        /// </summary>
        private unsafe int WriteValueStructure()
        {
            int num = -100;
            System.Diagnostics.Debug.Assert(null != this.m_ptrValueStruct, "m_ptrValueStruct is null");
            Iec103SettingId* settingId = this.SettingId;
            System.Diagnostics.Debug.Assert(null != settingId, "settingId is null");
            try
            {
                num = AIec103FileDll.Iec103SetSettingValueStruct(settingId, (IEC103DllWrapper.File.Iec103SettingValueStruct*)this.m_ptrValueStruct, false);
                if (0 != num)
                {
                    Debug.WriteLine("Setting name: '" + this.Name + "'");
                    Debug.WriteLine("AIec103Setting::Type::get(): AIec103FileDll_Replacable::Iec103SetSettingValueStruct() failed [" + num + "];");
                }
            }
            catch (Exception exception)
            {
                Debug.WriteLine("AIec103Setting::Value::set() failed;");
                Debug.WriteLine(exception.Message);
            }
            return num;
        }

        /// <summary>
        /// Turns a native array of count entries into a LogicItemList, one LogicItem per entry,
        /// numbered from 0 in array order. Each item is active when its Value is nonzero and copies
        /// the name, units and value text. A count of 0 or less gives an empty list; count 3 gives
        /// items 0, 1 and 2.
        /// </summary>
        private unsafe LogicItemList NativeItem_To_LogicItemsList(int count, DPConfigSelectTabItem* itemTab)
        {
            System.Diagnostics.Debug.Assert(null != itemTab, "itemTab param in NativeItem_To_LogicItemsList() is null.");
            LogicItemList list = new LogicItemList();
            int index = 0;
            if (0 < count)
            {
                DPConfigSelectTabItem* itemPtr = itemTab;
                do
                {
                    bool isActive;
                    if (0 != itemPtr->Value)
                    {
                        isActive = true;
                    }
                    else
                    {
                        isActive = false;
                    }
                    LogicItem item = new LogicItem(index, new string(itemPtr->ItemName), isActive, new string(itemPtr->Units), new string(itemPtr->ValueText));
                    list.Add(item);
                    index++;
                    // Steps to the next native entry; the caller must supply at least count
                    // entries.
                    itemPtr++;
                }
                while (index < count);
            }
            return list;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        private bool NativeToBool(Iec103Bool_t value)
        {
            int num;
            if (value == Iec103Bool_t.Iec103False)
            {
                num = 0;
            }
            else
            {
                num = 1;
            }
            return (num == 1);
        }

        /// <summary>
        /// Maps true to Iec103True and false to Iec103False.
        /// </summary>
        private Iec103Bool_t BoolToNative([MarshalAs(UnmanagedType.U1)] bool value)
        {
            Iec103Bool_t nativeValue;
            if (value)
            {
                nativeValue = Iec103Bool_t.Iec103True;
            }
            else
            {
                nativeValue = Iec103Bool_t.Iec103False;
            }
            return nativeValue;
        }

        /// <summary>
        /// Stored and returned as given, with no check against the native value.
        /// </summary>
        public virtual string DefaultValue
        {
            get
            {
                return this.m_DefaultValue;
            }
            set
            {
                this.m_DefaultValue = value;
            }
        }
    }
}
