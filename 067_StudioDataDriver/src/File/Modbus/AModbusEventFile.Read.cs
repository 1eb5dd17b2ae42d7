using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using Studio.Data.Driver.Modbus;

namespace Studio.Data.Driver.File.Modbus
{
    /// <summary>
    /// Loading an events file through the bridge into the events collection.
    /// </summary>
    public partial class AModbusEventFile
    {
        /// <summary>
        /// Loads FilePath\FileName: the relay's version and identity, and each event with its
        /// header and lines. With readRestricted the file takes one of the limited read slots.
        /// </summary>
        public unsafe Int32 Read(Boolean readRestricted)
        {
            if (!DriverManager.GetInstance().ModbusBridgeInitialized)
            {
                return (Int32)AModbusEventFile.Error.LibraryNotInitialized;
            }
            if (!this.IsReadPermited(readRestricted))
            {
                return (Int32)AModbusEventFile.Error.MaxReadFilesAchieved;
            }
            this.ReleaseDescriptor();
            this.Clear();

            Int32 iRetVal = -1;
            Int32 eventsId = -1;
            IntPtr pFilePath = Marshal.StringToHGlobalAnsi(Path.Combine(this.FilePath, this.FileName));
            try
            {
                iRetVal = AModbusDll.ModbusEventsLoad((sbyte*)pFilePath.ToPointer(), &eventsId);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusEventFile::Read(): " + exc.Message);
            }
            finally
            {
                Marshal.FreeHGlobal(pFilePath);
            }
            if (MODBUS_OK != iRetVal)
            {
                return (Int32)AModbusEventFile.Error.ReadFailed;
            }
            this.m_FileId = eventsId;

            global::ModbusEventsDescription desc;
            if (MODBUS_OK != AModbusDll.ModbusEventsGetDesc(this.FileId, &desc))
            {
                return (Int32)AModbusEventFile.Error.BuildingCollectionFailed;
            }
            this.m_strVersion = new string(desc.pstrVersion);
            this.m_strRelayIdent = new string(desc.pstrRelayIdent);
            for (uint i = 0; i < desc.EventsCount; i++)
            {
                global::ModbusEventsItemDescription itemDesc;
                if (MODBUS_OK != AModbusDll.ModbusEventsGetItemDescAt(this.FileId, i, &itemDesc))
                {
                    return (Int32)AModbusEventFile.Error.BuildingCollectionFailed;
                }
                AModbusEvent pEvent = new AModbusEvent(i);
                pEvent.Header = new string(itemDesc.pstrHeader);
                this.AddEventLines(pEvent, &itemDesc);
                this.m_pEventsCollection.Add(pEvent);
            }
            return (Int32)AModbusEventFile.Error.OK;
        }
    }
}
