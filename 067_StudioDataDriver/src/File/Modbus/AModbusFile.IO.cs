using System;
using System.Diagnostics;
using System.IO;
using Studio.Data.Driver.Modbus;
using Melrovex.Globalization;

namespace Studio.Data.Driver.File.Modbus
{
    /// <summary>
    /// Loading, creating and transferring the settings through the Modbus bridge, and the tree of
    /// menus and cells built from the loaded settings.
    /// </summary>
    public partial class AModbusFile
    {
        /// <summary>
        /// Loads the file into the bridge and builds its settings tree; with readRestricted the
        /// file takes one of the limited read slots.
        /// </summary>
        public int Read(bool readRestricted)
        {
            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                return (int)Error.LibraryNotInitialized;
            }
            if (!IsReadPermited(readRestricted))
            {
                return (int)Error.MaxReadFilesAchieved;
            }
            int iRet = Open();
            if (iRet != (int)Error.Ok)
            {
                return iRet;
            }
            return CreateStructure();
        }

        /// <summary>
        /// Loads FilePath\FileName into the bridge: the descriptor, its device and model names and
        /// the header comment.
        /// </summary>
        public unsafe int Open()
        {
            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                return (int)Error.LibraryNotInitialized;
            }
            ReleaseDescriptor();
            int dataId = -1;
            int iRet = -1;
            sbyte* pFilePath = Module1.ToAnsiPath(Path.Combine(FilePath, FileName));
            try
            {
                EnterMonitorSection();
                iRet = AModbusDll.ModbusSettingsLoad(pFilePath, &dataId, null);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::Open(): " + ex.Message);
            }
            finally
            {
                Module1.@delete((void*)pFilePath, 1u);
                ExitMonitorSection();
            }
            if (iRet != 0)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::Open(): ModbusSettingsLoad() failed [" + iRet + "].");
                return (int)Error.ReadSettings;
            }
            return Opened(dataId);
        }

        /// <summary>
        /// New settings of the file's type and model.
        /// </summary>
        public override unsafe int Create()
        {
            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                return (int)Error.LibraryNotInitialized;
            }
            if (string.IsNullOrEmpty(Type) || string.IsNullOrEmpty(Model))
            {
                return (int)Error.InvalidInputParams;
            }
            ReleaseDescriptor();
            int dataId = -1;
            int iRet = -1;
            sbyte* pType = Module1.ToAnsiString(Type);
            sbyte* pModel = Module1.ToAnsiString(Model);
            try
            {
                EnterMonitorSection();
                iRet = AModbusDll.ModbusSettingsCreate(pType, pModel, &dataId);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::Create(): " + ex.Message);
            }
            finally
            {
                Module1.FreeAnsiString(pType);
                Module1.FreeAnsiString(pModel);
                ExitMonitorSection();
            }
            if (iRet != 0)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::Create(): ModbusSettingsCreate() failed [" + iRet + "].");
                return (int)Error.NoDatamodelInstalled;
            }
            iRet = Opened(dataId);
            return iRet != (int)Error.Ok ? iRet : CreateStructure();
        }

        /// <summary>
        /// Extracts all the settings of the device, saves them under FilePath\FileName and builds
        /// their tree.
        /// </summary>
        public override unsafe int Download()
        {
            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                return (int)Error.LibraryNotInitialized;
            }
            ReleaseDescriptor();
            int dataId = -1;
            int iRet = -1;
            try
            {
                EnterMonitorSection();
                AModbusDll.ModbusInitModelId(ModelID);
                iRet = AModbusDll.ModbusDeviceExtractSettings(&dataId, null, ModbusBool.EnumType.bFalse);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::Download(): " + ex.Message);
            }
            finally
            {
                ExitMonitorSection();
            }
            if (IsProccessCanceled())
            {
                return (int)Error.OperationCancelled;
            }
            if (iRet != 0)
            {
                LogToModbusLog(iRet);
                return (int)Error.ExtractingSettings;
            }
            iRet = Opened(dataId);
            if (iRet != (int)Error.Ok)
            {
                return iRet;
            }
            iRet = Write();
            return iRet != (int)Error.Ok ? iRet : CreateStructure();
        }

        /// <summary>
        /// Sends the loaded settings to the device.
        /// </summary>
        public override unsafe int Upload()
        {
            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                return (int)Error.LibraryNotInitialized;
            }
            if (IsOpened() == false)
            {
                return (int)Error.NotOpened;
            }
            int iRet = -1;
            try
            {
                EnterMonitorSection();
                iRet = AModbusDll.ModbusDeviceExportSettings(FileId, null, ModbusBool.EnumType.bFalse);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::Upload(): " + ex.Message);
            }
            finally
            {
                ExitMonitorSection();
            }
            if (IsProccessCanceled())
            {
                return (int)Error.OperationCancelled;
            }
            if (iRet != 0)
            {
                LogToModbusLog(iRet);
                return (int)Error.WriteSettings;
            }
            return (int)Error.Ok;
        }

        /// <summary>
        /// Extracts the given settings from the device into the opened settings and marks the
        /// ones whose value changed.
        /// </summary>
        public override unsafe int ExtractSettingsBlock(ASettingElement[] elements)
        {
            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                return (int)Error.LibraryNotInitialized;
            }
            if (IsOpened() == false)
            {
                return (int)Error.NotOpened;
            }
            EnumSettings_AndSaveOriginalValues(elements);
            EnumSettings_AndSetupForceExchange(elements, true);
            int iRet = -1;
            int dataId = FileId;
            try
            {
                EnterMonitorSection();
                iRet = AModbusDll.ModbusDeviceExtractSettings_FromOpened(&dataId, null, ModbusBool.EnumType.bTrue);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::ExtractSettingsBlock(): " + ex.Message);
            }
            finally
            {
                ExitMonitorSection();
            }
            EnumSettings_AndSetupForceExchange(elements, false);
            if (iRet != 0)
            {
                LogToModbusLog(iRet);
                return (int)Error.ExtractingSettings;
            }
            EnumSettings_AndSetupModify(elements);
            return (int)Error.Ok;
        }

        /// <summary>
        /// Sends the given settings of the opened settings to the device.
        /// </summary>
        public override unsafe int SendSettingsBlock(ASettingElement[] elements, string telegramDirectory)
        {
            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                return (int)Error.LibraryNotInitialized;
            }
            if (IsOpened() == false)
            {
                return (int)Error.NotOpened;
            }
            EnumSettings_AndSetupForceExchange(elements, true);
            int iRet = -1;
            try
            {
                EnterMonitorSection();
                iRet = AModbusDll.ModbusDeviceExportSettings(FileId, null, ModbusBool.EnumType.bTrue);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::SendSettingsBlock(): " + ex.Message);
            }
            finally
            {
                ExitMonitorSection();
            }
            EnumSettings_AndSetupForceExchange(elements, false);
            if (iRet != 0)
            {
                LogToModbusLog(iRet);
                return (int)Error.WriteSettings;
            }
            return (int)Error.Ok;
        }

        /// <summary>
        /// The models the opened settings can be converted to; the file is opened when needed.
        /// </summary>
        public unsafe ACompatibleModels GetCompatibleModelsList()
        {
            mCompatibleModelsList.Clear();
            if (IsOpened() == false && Open() != (int)Error.Ok)
            {
                return mCompatibleModelsList;
            }
            try
            {
                EnterMonitorSection();
                ModbusConvertModelItem item = new ModbusConvertModelItem();
                ModbusBool.EnumType first = ModbusBool.EnumType.bTrue;
                while (AModbusDll.ModbusConvertModelsNextItem(FileId, &item, first) == 0)
                {
                    ACompatibleModelItem model = new ACompatibleModelItem();
                    model.mIdx = item.Idx;
                    model.mModelName = new string(item.pstrModelName);
                    mCompatibleModelsList.Add(model);
                    first = ModbusBool.EnumType.bFalse;
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::GetCompatibleModelsList(): " + ex.Message);
            }
            finally
            {
                ExitMonitorSection();
            }
            return mCompatibleModelsList;
        }

        /// <summary>
        /// Takes the descriptor of loaded settings: its device and model names, the header comment
        /// and the number of parameter groups.
        /// </summary>
        private unsafe int Opened(int dataId)
        {
            m_FileId = dataId;
            try
            {
                EnterMonitorSection();
                Type = new string(AModbusDll.ModbusSettingsGetDeviceName(FileId));
                Model = new string(AModbusDll.ModbusSettingsGetModelName(FileId));
                int groupAmount = 0;
                if (AModbusDll.ModbusCopyParameterGroupAmount(FileId, &groupAmount) == 0)
                {
                    mGroupAmount = groupAmount;
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::Opened(): " + ex.Message);
                return (int)Error.InternalError;
            }
            finally
            {
                ExitMonitorSection();
            }
            return FileHeaderDescriptionLoad();
        }

        /// <summary>
        /// Builds the settings tree: a group for each menu of the root menu.
        /// </summary>
        private unsafe int CreateStructure()
        {
            m_pSettings.Clear();
            ModbusMenuIterator* pRoot = null;
            if (AModbusDll.ModbusMenuIterCreateRoot(FileId, &pRoot) != 0)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::CreateStructure(): ModbusMenuIterCreateRoot() failed.");
                return (int)Error.ReadSettings;
            }
            int iRet = (int)Error.Ok;
            int groupId = 0;
            for (AModbusDll.ModbusMenuIterToFirst(pRoot); AModbusDll.ModbusMenuIterAtEnd(pRoot) == 0; AModbusDll.ModbusMenuIterNext(pRoot))
            {
                AModbusSettingsGroup group = new AModbusSettingsGroup(new string(AModbusDll.ModbusMenuGetIterOptionText(pRoot)), FileId, groupId++, -1);
                iRet = CreateItemsAndSubMenus(group, pRoot);
                m_pSettings.AddChild(group);
                if (iRet != (int)Error.Ok)
                {
                    break;
                }
            }
            AModbusDll.ModbusMenuIterDestroy(pRoot);
            return iRet;
        }

        /// <summary>
        /// Adds the cells of the iterator's menu to the group.
        /// </summary>
        private unsafe int CreateMenuItems(ASettingsGroup pParent, ModbusMenuIterator* pMenuIter)
        {
            ModbusMenuCellIterator* pCellIter = null;
            if (AModbusDll.ModbusMenuCreateCellIter(pMenuIter, &pCellIter) != 0)
            {
                return (int)Error.InternalError;
            }
            for (AModbusDll.ModbusMenuCellIterToFirst(pCellIter); AModbusDll.ModbusMenuCellIterAtEnd(pCellIter) == 0; AModbusDll.ModbusMenuCellIterNext(pCellIter))
            {
                int cellId = -1;
                AModbusDll.ModbusMenuCellIterGetIdent(pCellIter, &cellId);
                pParent.AddChild(new AModbusSetting(FileId, cellId, new string(AModbusDll.ModbusMenuCellIterGetText(pCellIter))));
            }
            AModbusDll.ModbusMenuCellIterDestroy(pCellIter);
            return (int)Error.Ok;
        }

        /// <summary>
        /// Adds a group for each submenu of the iterator's menu, with its cells and submenus.
        /// </summary>
        private unsafe void CreateSubMenus(ASettingsGroup pParent, ModbusMenuIterator* pMenuIter)
        {
            ModbusMenuIterator* pSubIter = null;
            if (AModbusDll.ModbusMenuCreateSubiter(pMenuIter, &pSubIter) != 0)
            {
                return;
            }
            int groupId = 0;
            for (AModbusDll.ModbusMenuIterToFirst(pSubIter); AModbusDll.ModbusMenuIterAtEnd(pSubIter) == 0; AModbusDll.ModbusMenuIterNext(pSubIter))
            {
                AModbusSettingsGroup group = new AModbusSettingsGroup(new string(AModbusDll.ModbusMenuGetIterOptionText(pSubIter)), FileId, groupId++, -1);
                CreateItemsAndSubMenus(group, pSubIter);
                pParent.AddChild(group);
            }
            AModbusDll.ModbusMenuIterDestroy(pSubIter);
        }
    }
}
