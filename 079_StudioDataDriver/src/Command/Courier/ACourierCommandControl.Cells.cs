using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using Studio.Data.Driver.Courier;
using Studio.Data.Library.Device.Command;

namespace Studio.Data.Driver.Command.Courier
{
    /// <summary>
    /// The cell reads and writes, the device capabilities and the groups and reset cells lists of
    /// the command control.
    /// </summary>
    public partial class ACourierCommandControl
    {
        public override OnlineOperations OnlineActiveFeatures
        {
            get { return mOnlineFeatures; }
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override unsafe bool FetchRelayPasswordLevels()
        {
            int iLevels = 0;
            int iCurrentLevel = 0;
            int iResult = ACourierFileDll.CFWFetchPasswordLevels(&iLevels, &iCurrentLevel);
            if (iResult != 0)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::FetchRelayPasswordLevels(): " +
                    "CFWFetchPasswordLevels() failed: " + iResult);
                return false;
            }
            base.NumberOfControlLevels = iLevels;
            base.CurrentControlLevel = iCurrentLevel;
            return true;
        }

        /// <summary>
        /// Sets the relay clock; the year goes as its last two digits.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool SetDateTime(ValueType pDateTime)
        {
            DateTime dateTime = (DateTime)pDateTime;
            int iResult = ACourierFileDll.CFWSetDateTime((byte)(dateTime.Year % 100), (byte)dateTime.Month, (byte)dateTime.Day,
                (byte)dateTime.Hour, (byte)dateTime.Minute, (byte)dateTime.Second, (uint)dateTime.Millisecond);
            return iResult == 0;
        }

        /// <summary>
        /// Reads a cell of the device: its text and its value as an unsigned number. Returns the
        /// bridge's result (0 when read).
        /// </summary>
        internal unsafe int GetUnsignedIntCellNameAndValue(int cellAddress, ref string name, ref int value)
        {
            CourierValue courierValue = new CourierValue();
            int iResult = ACourierFileDll.CFWGetOnlineValue(cellAddress, &courierValue, 1);
            if (iResult == 0)
            {
                name = courierValue.text == null ? string.Empty : new string(courierValue.text);
                int iValue = 0;
                for (int i = Math.Min(courierValue.size, 4) - 1; i >= 0; i--)
                {
                    iValue = (iValue << 8) | courierValue.data[i];
                }
                value = iValue;
                ACourierFileDll.CFWFreeValueStruct(&courierValue);
            }
            return iResult;
        }

        /// <summary>
        /// A menu location cell holds the address (column and row) of another cell.
        /// </summary>
        internal int GetMenuLocationCellNameAndValue(int cellAddress, ref string name, ref int value)
        {
            return GetUnsignedIntCellNameAndValue(cellAddress, ref name, ref value);
        }

        /// <summary>
        /// A string index cell holds the index of its selected text.
        /// </summary>
        internal int GetStringIndexCellNameAndValue(int cellAddress, ref string name, ref int value)
        {
            return GetUnsignedIntCellNameAndValue(cellAddress, ref name, ref value);
        }

        /// <summary>
        /// Writes an unsigned number to a cell of the device. Returns the bridge's result.
        /// </summary>
        internal unsafe int SetUnsignedIntCellValue(int cellAddress, int value)
        {
            byte* data = stackalloc byte[4];
            for (int i = 0; i < 4; i++)
            {
                data[i] = (byte)(value >> (8 * i));
            }
            CourierValue courierValue = new CourierValue();
            courierValue.type = CFWDataType.CFW_TYPE_VALUE_UDWORD;
            courierValue.size = 4;
            courierValue.data = data;
            return ACourierFileDll.CFWSetOnlineValue(cellAddress, &courierValue, 1);
        }

        /// <summary>
        /// The configuration bank can be switched on devices with the IEC 61850 option.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual unsafe bool IsSclCommandsSupported()
        {
            return ACourierFileDll.CFWIsIEC61850Protocol(ACourierFileDll.CFWGetOnlineRelayModelName());
        }

        private unsafe int GetCyberSecurityVersion()
        {
            int csVersion = 0;
            if (ACourierFileDll.CFWExtractCSVersion(&csVersion) != 0)
            {
                return 0;
            }
            return csVersion;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual bool IsCyberSecurityDevice()
        {
            return GetCyberSecurityVersion() > 0;
        }

        /// <summary>
        /// Edition 2 of the cyber security, whose passwords the device keeps itself.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        internal bool IsCyberSecurityBrickIntegratedDevice()
        {
            return GetCyberSecurityVersion() == 2;
        }

        /// <summary>
        /// The control inputs are there when the first of them can be read.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual bool IsControlInputsAvailable()
        {
            string name = string.Empty;
            int value = 0;
            return GetUnsignedIntCellNameAndValue(CONTROL_INPUT_1, ref name, ref value) == 0;
        }

        /// <summary>
        /// Lists the setting groups the device offers, as commands that activate them.
        /// </summary>
        protected virtual unsafe void LoadAndFillGroupsList()
        {
            int count = ACourierFileDll.CFWOnlineGroupsCount();
            mSettingsAndPSLGroupsCount = Math.Max(count, 0);
            for (int i = 0; i < count; i++)
            {
                char* pName = stackalloc char[ACourierFileDll.m_iMaxDataLen + 1];
                pName[0] = '\0';
                ACourierFileDll.CFWOnlineGroupName(pName, i);
                base.Groups.Add(new ADeviceCommandGroup(this, new string(pName), ACourierFileDll.CFWOnlineGroupId(i), this.Connection));
            }
        }

        /// <summary>
        /// Reads the active group from the device and marks it among the groups.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        internal unsafe bool SetGroupActiveStatus()
        {
            int iGroupId = 0;
            if (ACourierFileDll.CFWReadActiveGroup(&iGroupId) != 0)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::SetGroupActiveStatus(): " +
                    "CFWReadActiveGroup() failed.");
                return false;
            }
            foreach (ICommand command in base.Groups)
            {
                ADeviceCommandGroup group = command as ADeviceCommandGroup;
                if (group != null && group.SetActive(iGroupId))
                {
                    m_pActiveGroup = group;
                }
            }
            return true;
        }

        /// <summary>
        /// Reads the cells of the device that can be reset and lists a reset command for each.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual unsafe bool LoadResetCells()
        {
            char* pModel = ACourierFileDll.CFWGetOnlineRelayModelName();
            if (ACourierFileDll.CFWReadOnlineResetCells(pModel, null) != 0)
            {
                return false;
            }
            int count = ACourierFileDll.CFWGetResetableCellsCount();
            for (int i = 0; i < count; i++)
            {
                int iColumn = 0;
                int iRow = 0;
                char* pName = stackalloc char[ACourierFileDll.m_iMaxDataLen + 1];
                char* pValue = stackalloc char[ACourierFileDll.m_iMaxDataLen + 1];
                pName[0] = '\0';
                pValue[0] = '\0';
                if (ACourierFileDll.CFWGetResetableCell(i, &iColumn, &iRow, pName, pValue) != 0)
                {
                    continue;
                }
                ADeviceCommandResetCell command = new ADeviceCommandResetCell(this, new string(pName), this.Connection);
                command.ResetCellID = i;
                command.RealColumn = iColumn;
                command.RealRow = iRow;
                command.CellValue = new string(pValue);
                base.Commands.Add(command);
            }
            return true;
        }
    }
}
