/*
 * Builds the list of target models for converting a Modbus settings file and runs the conversion.
 * The presenter keeps the file proxy and lazily builds one AModbusFile from the current device and
 * proxy, which it caches in mFile. That file supplies the compatible models shown in the list and
 * performs the conversion. BuildDatamodelsList must run first, because Convert relies on the Tag
 * of each list entry and on the stored Proxy.
 */
using System.IO;
using System.Collections.ObjectModel;
using Studio.Data.Library;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Modbus;
using Studio.View.Module.Document;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.Modbus.Dialogs
{
    /// <summary>
    /// Presenter object
    /// </summary>
    class DialogConvertSettingsFilePresenter : DialogConvertSettingsFilePresenterBase
    {
        /// <summary>
        /// Cached Modbus file built on first access to ModbusFile and shared by list building and
        /// conversion.
        /// </summary>
        AModbusFile mFile = null;
        
        #region Constructors

        public DialogConvertSettingsFilePresenter(IDialogConvertSettingsFile view)
            : base(view)
        {

        }

        /// <summary>
        /// Disposes the cached Modbus file when the presenter is finalized.
        /// </summary>
        ~DialogConvertSettingsFilePresenter()
        {
            if (mFile != null)
            {
                mFile.Dispose();
                mFile = null;
            }
        }
        #endregion

        #region Overloaded presenter functions

        /// <summary>
        /// Joins the model name and FileExt, so a model named M1 gives M1 followed by the
        /// extension; a null entry gives an empty string.
        /// </summary>
        public override string GenerateFileName(DataModelStruct dms)
        {
            string strName = string.Empty;
            if (dms != null)
            {
                strName = string.Format(@"{0}{1}", dms.model, FileExt);
            }

            return strName;
        }

        /// <summary>
        /// Stores the proxy before any check so that later calls such as Convert can use it even
        /// when list building stops early.
        /// </summary>
        public override void BuildDatamodelsList(IFileProxy proxy)
        {
            this.Proxy = proxy;

            if (Proxy == null || DataFacade == null)
            {
                return;
            }

            IDriverManager dm = DataFacade.Drivers.GetManager(Proxy.ProtocolType);
            if (dm == null)
            {
                return;
            }

            ReadOnlyCollection<ARelayType> restrictedRelayTypes =
                        new ReadOnlyCollection<ARelayType>(dm.GetRelayTypes(Studio.Data.Driver.File.Common.GlobalConstants.TypeStructureRequest.ConcreteTypes));

            // The list is cleared only after the driver manager is found, so an early return
            // leaves the previous entries in place.
            DataModelsList.Clear();


            ACompatibleModels compatibleModelsLst = null;
            AModbusFile modbusFile = ModbusFile;

            if (modbusFile == null)
            {
                return;
            }

            // A null list from the file ends the method with the list already emptied.
            compatibleModelsLst = modbusFile.GetCompatibleModelsList();

            if (compatibleModelsLst == null)
            {
                return;
            }

            // then fill the models list
            foreach (ACompatibleModelItem acm in compatibleModelsLst)
            {
                DataModelStruct dms = new DataModelStruct();
                dms.type = modbusFile.Type;
                dms.model = acm.mModelName;
                // The compatible-model item is stored in Tag because Convert hands it back to the
                // file's ConvertTo.
                dms.Tag = acm;
                DataModelsList.Add(dms);
            }
        }

        /// <summary>
        /// Lists every model of every concrete relay type from the data facade, without setting Tag
        /// on the entries.
        /// </summary>
        public void BuildDatamodelsList2(IFileProxy proxy)
        {
            this.Proxy = proxy;

            if (Proxy == null || DataFacade == null)
            {
                return;
            }

            IDriverManager dm = DataFacade.Drivers.GetManager(Proxy.ProtocolType);
            if (dm == null)
            {
                return;
            }

            ReadOnlyCollection<ARelayType> restrictedRelayTypes =
                        new ReadOnlyCollection<ARelayType>(dm.GetRelayTypes(Studio.Data.Driver.File.Common.GlobalConstants.TypeStructureRequest.ConcreteTypes));

            DataModelsList.Clear();

            foreach (ARelayType relayType in restrictedRelayTypes)
            {
                ARelayModelCollection models = DataFacade.GetModels(restrictedRelayTypes, relayType.Name);
                if (models != null)
                {
                    foreach (ARelayModel model in models)
                    {
                        DataModelStruct dms = new DataModelStruct();
                        dms.type = relayType.Name;
                        dms.model = model.Name;
                        DataModelsList.Add(dms);
                    }
                }
            }
        }

        /// <summary>
        /// Converts the source file to the chosen model and records whether a log was produced
        /// beside the destination file.
        /// </summary>
        public override void Convert(DataModelStruct dmStruct, string strDstFilePath, bool addUserNotes)
        {
            // Reset first so that any early return reports no log.
            mWasLogGenerated = false;

            if (dmStruct == null)
            {
                return;
            }

            DataModelStruct modelStruct = dmStruct;

            if (Proxy != null)
            {
                // For a destination of out.dat the log path is out.dat.txt.
                LogFilePath = strDstFilePath + ".txt";

                // Delete the old log file
                string filePath = LogFilePath;
                try
                {
                    if (System.IO.File.Exists(filePath))
                    {
                        // The old log is removed so that a log found after ConvertTo can only come
                        // from this conversion.
                        System.IO.File.Delete(filePath);
                    }
                }
                catch
                {
                    // no big deal
                }

                AModbusFile modbusFile = ModbusFile;
                if (modbusFile == null)
                {
                    return;
                }

                // An entry without a compatible-model Tag passes null here.
                modbusFile.ConvertTo(modelStruct.Tag as ACompatibleModelItem, strDstFilePath);

                try
                {
                    mWasLogGenerated = System.IO.File.Exists(filePath);
                }
                catch
                {
                    // no big deal
                }
            }
        }

        /// <summary>
        /// Builds the file on first access; while Device or Proxy is null it returns null and tries
        /// again on the next access.
        /// </summary>
        public AModbusFile ModbusFile
        {
            get
            {
                if (mFile == null)
                {
                    mFile = GetModbusFileInstance();
                }
                return mFile;
            }
        }
        private AModbusFile GetModbusFileInstance()
        {
            if (Device == null || Proxy == null)
            {
                return null;
            }
            AModbusFile modbusFile = new AModbusFile();

            modbusFile.Model = Device.Model;
            modbusFile.Type = Device.Type;
            // The file's location is split into the directory of the proxy path and the proxy
            // name.
            modbusFile.FilePath = Path.GetDirectoryName(Proxy.Path);
            modbusFile.FileName = Proxy.Name;

            return modbusFile;
        }

        #endregion
    }
}
