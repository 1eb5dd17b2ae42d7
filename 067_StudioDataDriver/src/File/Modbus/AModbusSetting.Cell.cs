using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Runtime.InteropServices;
using Studio.Data.Driver.Modbus;
using Studio.Data.Model.Settings;

namespace Studio.Data.Driver.File.Modbus
{
    /// <summary>
    /// The cell of the settings a setting stands for: its value, range and flags as the bridge
    /// gives them, read through a cell iterator found by the cell identifier.
    /// </summary>
    public partial class AModbusSetting
    {
        /// <summary>
        /// Description of the cell (address, shown, editable), read with the value.
        /// </summary>
        ModbusMenuCellDescription m_Description;

        public unsafe AModbusSetting(int fileId, int settingId, string name)
        {
            m_FileId = fileId;
            m_SettingId = settingId;
            m_strName = name;
            m_pCellValue = (ModbusMenuCellValue*)Module1.@new(sizeof(ModbusMenuCellValue));
        }

        /// <summary>
        /// Reads the value struct and the description of the cell from the bridge.
        /// </summary>
        unsafe int GetActualValue()
        {
            ModbusMenuCellIterator* pCellIter = null;
            int ret = -1;
            try
            {
                EnterMonitorSection();
                ret = AModbusDll.ModbusMenuCellIterByIdent(m_FileId, m_SettingId, &pCellIter);
                if (0 == ret)
                {
                    ret = AModbusDll.ModbusMenuCellIterGetValueStruct(pCellIter, m_pCellValue);
                    ModbusMenuCellDescription description;
                    if (0 == ret && 0 == AModbusDll.ModbusMenuCellIterGetDescription(pCellIter, &description))
                    {
                        m_Description = description;
                    }
                    AModbusDll.ModbusMenuCellIterDestroy(pCellIter);
                }
            }
            catch (Exception e)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "GetActualValue" + "(): " + e.Message);
                ret = -1;
            }
            finally
            {
                ExitMonitorSection();
            }
            return ret;
        }

        /// <summary>
        /// Writes the value last set into the cell of the bridge.
        /// </summary>
        unsafe int SetActualValue()
        {
            ModbusMenuCellIterator* pCellIter = null;
            int ret = -1;
            sbyte* pValue = Module1.ToAnsiString(m_strValue ?? string.Empty);
            try
            {
                EnterMonitorSection();
                ret = AModbusDll.ModbusMenuCellIterByIdent(m_FileId, m_SettingId, &pCellIter);
                if (0 == ret)
                {
                    ModbusMenuCellValue value = *m_pCellValue;
                    value.pstrValue = pValue;
                    ret = AModbusDll.ModbusMenuCellIterSetValueStruct(pCellIter, &value);
                    AModbusDll.ModbusMenuCellIterDestroy(pCellIter);
                }
            }
            catch (Exception e)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "SetActualValue" + "(): " + e.Message);
                ret = -1;
            }
            finally
            {
                Module1.FreeAnsiString(pValue);
                ExitMonitorSection();
            }
            return ret;
        }

        /// <summary>
        /// The value struct, refreshed when it was not fetched yet or the setting was modified.
        /// </summary>
        unsafe ModbusMenuCellValue* CellValue
        {
            get
            {
                RefreshCell();
                return m_pCellValue;
            }
        }

        unsafe void RefreshCell()
        {
            if (false == usingRawCellAddress && (IsModified || 0 == m_pCellValue[0].Type))
            {
                GetActualValue();
            }
        }

        string m_strValue;

        /// <summary>
        /// Setting a value writes it into the bridge at once and marks the setting modified.
        /// </summary>
        public virtual unsafe string Value
        {
            get { return new string(CellValue->pstrValue); }
            set
            {
                m_strValue = value;
                m_bModified = true;
                if (0 != SetActualValue())
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::" + "AModbusSetting::" + "Value" + "::set(): " + "SetActualValue() failed.");
                }
            }
        }

        public virtual unsafe string MinValue
        {
            get { return new string(CellValue->pstrMin); }
        }

        public virtual unsafe string MaxValue
        {
            get { return new string(CellValue->pstrMax); }
        }

        public virtual unsafe string StepSize
        {
            get { return new string(CellValue->pstrStep); }
        }

        /// <summary>
        /// The names of an enumerated cell's values; null when the cell has none.
        /// </summary>
        public virtual unsafe ReadOnlyCollection<string> IndexStrings
        {
            get
            {
                ModbusMenuCellValue* pValue = CellValue;
                if (0 >= pValue->IndexStringsCount || null == pValue->ppstrIndexStrings)
                {
                    return null;
                }
                List<string> strings = new List<string>();
                for (int i = 0; i < pValue->IndexStringsCount; i++)
                {
                    strings.Add(new string(pValue->ppstrIndexStrings[i]));
                }
                return strings.AsReadOnly();
            }
        }

        /// <summary>
        /// The cell address.
        /// </summary>
        public virtual int Row
        {
            get { return m_SettingId; }
        }

        public override bool Visible
        {
            get
            {
                RefreshCell();
                return 0 != m_Description.IsVisible;
            }
        }

        public override bool Enabled
        {
            get
            {
                RefreshCell();
                return 0 != m_Description.IsEditable;
            }
        }

        public virtual bool Editable
        {
            get { return Enabled; }
        }

        public virtual bool Importable
        {
            get { return Enabled; }
        }

        public virtual string GUID
        {
            get { return m_SettingId.ToString(); }
        }

        /// <summary>
        /// The CAPE export names Courier cells by column and row; Modbus cells are not exported.
        /// </summary>
        public virtual bool CapeExportable
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return false; }
        }

        public virtual string CapeType
        {
            get { return string.Empty; }
        }

        public virtual SettingAttributes ExportAttributes
        {
            get { return SettingAttributes.Default; }
        }
    }
}
