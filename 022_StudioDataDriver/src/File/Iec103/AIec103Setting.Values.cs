using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Globalization;
using System.Runtime.InteropServices;
using Studio.Data.Driver.Iec103;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.File.Iec103
{
    /// <summary>
    /// The value structure of a setting as the native bridge hands it out (Iec103GetSettingValueStruct),
    /// and the reads and edits of it by type.
    /// </summary>
    public partial class AIec103Setting
    {
        #region Native value structure

        /// <summary>
        /// The bridge's value structure: its type (Iec103Value_t) and a pointer to the value of
        /// that type, read through the member of the type.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public unsafe struct Iec103SettingValueStruct
        {
            public int OrgValue;
            public int ReadOnly;
            public int Type;
            public void* pValue;

            public Iec103SettingValueStruct_MPDate* pDate { get { return (Iec103SettingValueStruct_MPDate*)pValue; } }
            public Iec103SettingValueStruct_MPTime* pTime { get { return (Iec103SettingValueStruct_MPTime*)pValue; } }
            public Iec103SettingValueStruct_MPIpAddr* pIpAddr { get { return (Iec103SettingValueStruct_MPIpAddr*)pValue; } }
            public Iec103SettingValueStruct_DPAnalog* pAnalog { get { return (Iec103SettingValueStruct_DPAnalog*)pValue; } }
            public Iec103SettingValueStruct_DPSelectionTab* pSelTab { get { return (Iec103SettingValueStruct_DPSelectionTab*)pValue; } }
            public Iec103SettingValueStruct_DPConfigTab* pTab { get { return (Iec103SettingValueStruct_DPConfigTab*)pValue; } }
            public Iec103SettingValueStruct_DPLogic* pLogic { get { return (Iec103SettingValueStruct_DPLogic*)pValue; } }
            public Iec103SettingValueStruct_DPLogicOred* pLogicOred { get { return (Iec103SettingValueStruct_DPLogicOred*)pValue; } }
            public Iec103SettingValueStruct_DPText* pText { get { return (Iec103SettingValueStruct_DPText*)pValue; } }
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct Iec103SettingValueStruct_MPDate
        {
            public int Day;
            public int Month;
            public int Year;
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct Iec103SettingValueStruct_MPTime
        {
            public int Minute;
            public int Hour;
        }

        [StructLayout(LayoutKind.Sequential)]
        public unsafe struct Iec103SettingValueStruct_MPIpAddr
        {
            public fixed byte Fields[4];
        }

        [StructLayout(LayoutKind.Sequential)]
        public unsafe struct Iec103SettingValueStruct_DPAnalog
        {
            public int CanBlock;
            public int Blocked;
            public double Min;
            public double Max;
            public double Increment;
            public int Precision;
            public double Value;
            public fixed sbyte Unit[16];
        }

        [StructLayout(LayoutKind.Sequential)]
        public unsafe struct Iec103SettingValueStruct_DPSelectionTab
        {
            public int CurrIndex;
            public int ItemCount;
            public sbyte** Items;
        }

        [StructLayout(LayoutKind.Sequential)]
        public unsafe struct Iec103SettingValueStruct_DPConfigTab
        {
            public int SelectedRecord;
            public int PreselectRecord;
            public int ItemCount;
            public DPConfigSelectTabItem* Items;
        }

        [StructLayout(LayoutKind.Sequential)]
        public unsafe struct DPConfigSelectTabItem
        {
            public int Value;
            public fixed sbyte ItemName[64];
            public fixed sbyte Units[16];
            public fixed sbyte ValueText[64];
        }

        [StructLayout(LayoutKind.Sequential)]
        public unsafe struct Iec103SettingValueStruct_DPLogic
        {
            public int TermMaxCnt;
            public int TermCnt;
            public DPLogicTerm* TermTab;
        }

        [StructLayout(LayoutKind.Sequential)]
        public unsafe struct Iec103SettingValueStruct_DPLogicOred
        {
            public int TermMaxCnt;
            public int TermCnt;
            public int* TermTab;
        }

        [StructLayout(LayoutKind.Sequential)]
        public unsafe struct Iec103SettingValueStruct_DPText
        {
            public const int Length = 256;
            public fixed sbyte Text[Length];
        }

        #endregion

        #region ISetting members

        /// <summary>
        /// The record number of the setting, which identifies it within the file.
        /// </summary>
        public string GUID
        {
            get { return this.RecordNumber.ToString(CultureInfo.InvariantCulture); }
        }

        /// <summary>
        /// The texts of a selection tab; empty for other types.
        /// </summary>
        public virtual unsafe ReadOnlyCollection<string> IndexStrings
        {
            get
            {
                List<string> list = new List<string>();
                if (0 == this.RefreshValueStructure() && 5 == this.m_ptrValueStruct->Type)
                {
                    Iec103SettingValueStruct_DPSelectionTab* pSelTab = this.m_ptrValueStruct->pSelTab;
                    for (int i = 0; i < pSelTab->ItemCount; i++)
                    {
                        list.Add(new string(pSelTab->Items[i]));
                    }
                }
                return list.AsReadOnly();
            }
        }

        public virtual unsafe string MinValue
        {
            get { return this.AnalogLimit(0); }
        }

        public virtual unsafe string MaxValue
        {
            get { return this.AnalogLimit(1); }
        }

        public virtual unsafe string StepSize
        {
            get { return this.AnalogLimit(2); }
        }

        /// <summary>
        /// The unit of an analog setting; empty for other types.
        /// </summary>
        public virtual unsafe string Unit
        {
            get
            {
                if (0 == this.RefreshValueStructure() && 4 == this.m_ptrValueStruct->Type)
                {
                    return new string(this.m_ptrValueStruct->pAnalog->Unit);
                }
                return string.Empty;
            }
        }

        public virtual string CapeType
        {
            get { return string.Empty; }
        }

        /// <summary>
        /// Minimum (0), maximum (1) or step (2) of an analog setting as invariant text; empty for
        /// other types.
        /// </summary>
        private unsafe string AnalogLimit(int which)
        {
            if (0 != this.RefreshValueStructure() || 4 != this.m_ptrValueStruct->Type)
            {
                return string.Empty;
            }
            Iec103SettingValueStruct_DPAnalog* pAnalog = this.m_ptrValueStruct->pAnalog;
            double value = (which == 0) ? pAnalog->Min : ((which == 1) ? pAnalog->Max : pAnalog->Increment);
            return value.ToString(CultureInfo.InvariantCulture);
        }

        #endregion

        /// <summary>
        /// Fetches the value structure of the setting anew from the bridge. Result -9 counts as
        /// success, like 0; any other nonzero result gives -2.
        /// </summary>
        public virtual unsafe int RefreshValueStructure()
        {
            this.ReleaseValueStructure();
            Iec103SettingValueStruct* pValueStruct = null;
            int iRetVal = -2;
            try
            {
                iRetVal = AIec103FileDll.Iec103GetSettingValueStruct(this.m_pSettingId, (IEC103DllWrapper.File.Iec103SettingValueStruct**)&pValueStruct);
            }
            catch (Exception exception)
            {
                Debug.WriteLine("AIec103Setting::RefreshValueStructure(): Iec103GetSettingValueStruct() failed.");
                Debug.WriteLine(exception.Message);
            }
            if ((iRetVal != 0 && iRetVal != -9) || pValueStruct == null)
            {
                return -2;
            }
            this.m_ptrValueStruct = pValueStruct;
            return 0;
        }

        /// <summary>
        /// The text of the current entry of a selection tab, or the bridge's text when the index
        /// is outside the tab.
        /// </summary>
        private unsafe string GetValueSelectionTab()
        {
            Iec103SettingValueStruct_DPSelectionTab* pSelTab = this.m_ptrValueStruct->pSelTab;
            if (pSelTab->CurrIndex >= 0 && pSelTab->CurrIndex < pSelTab->ItemCount)
            {
                return new string(pSelTab->Items[pSelTab->CurrIndex]);
            }
            return new string(AIec103FileDll.Iec103GetSettingValueStr(this.SettingId));
        }

        /// <summary>
        /// Selects the entry of the tab with the given text; an unknown text leaves the selection.
        /// </summary>
        private unsafe void SetValueSelectionTab(string val)
        {
            if (this.IsValidParamAndType(val, Iec103Value_t.Iec103Value_DPSelectionTab))
            {
                Iec103SettingValueStruct_DPSelectionTab* pSelTab = this.m_ptrValueStruct->pSelTab;
                for (int i = 0; i < pSelTab->ItemCount; i++)
                {
                    if (val == new string(pSelTab->Items[i]))
                    {
                        pSelTab->CurrIndex = i;
                        return;
                    }
                }
                Debug.WriteLine("AIec103Setting::SetValueSelectionTab(): unknown entry '" + val + "'.");
            }
        }

        private unsafe void SetValueDate(string val)
        {
            if (this.IsValidParamAndType(val, Iec103Value_t.Iec103Value_MPDate))
            {
                try
                {
                    DateTime date = DateTime.Parse(val.Trim(), CultureInfo.CurrentCulture);
                    Iec103SettingValueStruct_MPDate* pDate = this.m_ptrValueStruct->pDate;
                    pDate->Day = date.Day;
                    pDate->Month = date.Month;
                    pDate->Year = date.Year;
                }
                catch (Exception exception)
                {
                    Debug.WriteLine("Convertion failed.");
                    Debug.WriteLine(exception.Message);
                }
            }
        }

        private unsafe void SetValueTime(string val)
        {
            if (this.IsValidParamAndType(val, Iec103Value_t.Iec103Value_MPTime))
            {
                try
                {
                    DateTime time = DateTime.Parse(val.Trim(), CultureInfo.CurrentCulture);
                    Iec103SettingValueStruct_MPTime* pTime = this.m_ptrValueStruct->pTime;
                    pTime->Hour = time.Hour;
                    pTime->Minute = time.Minute;
                }
                catch (Exception exception)
                {
                    Debug.WriteLine("Convertion failed.");
                    Debug.WriteLine(exception.Message);
                }
            }
        }

        /// <summary>
        /// Copies the text into the structure as single-byte characters, cut to its length.
        /// </summary>
        private unsafe void SetValueText(string val)
        {
            if (this.IsValidParamAndType(val, Iec103Value_t.Iec103Value_DPText))
            {
                sbyte* pcText = Module1.ToAnsiString(val);
                try
                {
                    Module1.strcpy_s(this.m_ptrValueStruct->pText->Text, (uint)Iec103SettingValueStruct_DPText.Length, pcText);
                }
                finally
                {
                    Module1.FreeAnsiString(pcText);
                }
            }
        }

        /// <summary>
        /// The record indexes of the terms of a logic setting.
        /// </summary>
        private unsafe List<int> ValueByIndex_GetLogic()
        {
            List<int> list = new List<int>();
            Iec103SettingValueStruct_DPLogic* pLogic = this.m_ptrValueStruct->pLogic;
            for (int i = 0; i < pLogic->TermCnt; i++)
            {
                list.Add(pLogic->TermTab[i].index);
            }
            return list;
        }

        private unsafe List<int> ValueByIndex_GetLogicOred()
        {
            List<int> list = new List<int>();
            Iec103SettingValueStruct_DPLogicOred* pLogicOred = this.m_ptrValueStruct->pLogicOred;
            for (int i = 0; i < pLogicOred->TermCnt; i++)
            {
                list.Add(pLogicOred->TermTab[i]);
            }
            return list;
        }

        /// <summary>
        /// Sets the ORed terms to the given record indexes, as many as the setting takes.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        private unsafe bool ValueByIndex_SetLogicOred(List<int> value)
        {
            if ((null == value) || (8 != this.m_ptrValueStruct->Type))
            {
                return false;
            }
            Iec103SettingValueStruct_DPLogicOred* pLogicOred = this.m_ptrValueStruct->pLogicOred;
            int count = Math.Min(value.Count, pLogicOred->TermMaxCnt);
            for (int i = 0; i < count; i++)
            {
                pLogicOred->TermTab[i] = value[i];
            }
            pLogicOred->TermCnt = count;
            return true;
        }

        /// <summary>
        /// Sets the terms of a logic setting to the items (record index and operator), as many as
        /// the setting takes.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        private unsafe bool ValueByStructure_SetLogic(LogicItemList value)
        {
            Iec103SettingValueStruct_DPLogic* pLogic = this.m_ptrValueStruct->pLogic;
            int count = Math.Min(value.Count, pLogic->TermMaxCnt);
            for (int i = 0; i < count; i++)
            {
                pLogic->TermTab[i].index = value[i].Idx;
                pLogic->TermTab[i].oper = this.LogicOperatorToNative(value[i].Operator);
            }
            pLogic->TermCnt = count;
            return true;
        }
    }
}
