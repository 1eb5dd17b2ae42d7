using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Settings;
using Studio.Data.Library;
using Studio.Data.Library.Device.Command;
using Studio.Data.Library.Device.Connection;

namespace Facade.Tests
{
    // A Courier driver for the tests: the NonMelrovex driver, answering for Courier with settings
    // files read from a plain text file ("column|row|name|value|unit|min|max|step|type" per line).
    // The real Courier driver loads beside it under the Courier id; without its bridge it offers no
    // feature, so the collection finds this one by protocol and feature.
    public class DriverModule : IDriverModule
    {
        public DriverId Uid => new DriverId(ProtocolTypeEnum.Any);
        public IDriverManager GetManager() => new TestDriverManager();
    }

    public class TestDriverManager : IDriverManager
    {
        private readonly IDriverManager b = Studio.Data.Driver.NonMelrovex.DriverManager.GetInstance();
        public int[] ProtocolTypes => new[] { (int)ProtocolTypeEnum.Courier };
        public int[] GetSupportedFeatures(int protocol) => new[] { 1 };
        public object GetFileWrapper(string path, DataDevice device, FileFolderEnum type, bool fileExits) => new TextSettingsFile(path);

        public ARelayTypeCollection GetRelayTypes(int feature) => b.GetRelayTypes(feature);
        public ReadOnlyCollection<IElementProxyFactory> ProxyFactories => b.ProxyFactories;
        public bool CommunicationLock { get => b.CommunicationLock; set => b.CommunicationLock = value; }
        public bool IsFeatureSupported(DataFileFolder folder, bool isTypeSupported, bool isModelSupported) => b.IsFeatureSupported(folder, isTypeSupported, isModelSupported);
        public bool IsFileSupported(DataFile file, string filePath) => b.IsFileSupported(file, filePath);
        public bool IsDNP3Supported => b.IsDNP3Supported;
        public string GetProtocolName() => "Courier";
        public string GetProtocolName(int protocol) => "Courier";
        public string GetDataModelFullName(DataDevice device) => b.GetDataModelFullName(device);
        public string GetDataModelSupplierName(DataDevice device) => b.GetDataModelSupplierName(device);
        public string GetDataModelFullNameWithoutScan(DataDevice device) => b.GetDataModelFullNameWithoutScan(device);
        public string UILanguage { set => b.UILanguage = value; }
        public string DateFormatInEventLogs { set => b.DateFormatInEventLogs = value; }
        public string StorageDirectory { set => b.StorageDirectory = value; }
        public string DataModelDirectory => b.DataModelDirectory;
        public bool IsBridgeInitialized => b.IsBridgeInitialized;
        public bool GeneralDriver => b.GeneralDriver;
        public void Initialize(ValueType windowHandle) { }
        public void ReInitialize() { }
        public void Shutdown() { }
        public void AnalyzeDeviceFeatures(DataDevice device) { }
        public ReadOnlyCollection<DataFileFolder> PrepareDevicePortFolders(DataDevicePort port) => b.PrepareDevicePortFolders(port);
        public ReadOnlyCollection<DataFileFolder> UpdateDevicePortFolders(DataDevicePort port) => b.UpdateDevicePortFolders(port);
        public AbstractCommandControl GetCommandControl(IConnectionProxy conn) => null;
        public object CreateFile(string path, DataDevice device, FileFolderEnum type, string icdTemplatePath) => null;
        public object CreateFile(string path, DataDevice device, FileFolderEnum type) => null;
        public string[] GetIcdFiles(string path, DataDevice device, FileFolderEnum type) => new string[0];
        public AErrorListWrapper GetErrorListWrapper(AErrorListWrapper.ErrorListSource eSource) => null;
        public bool SetupConnection(IConnectionParameters connParameters, IntPtr connTunnelHandle) => false;
        public string[] GetSpecificExtensions(DataDevice device, FileFolderEnum type) => new string[0];
        public string GetExpectedDataModelFilename(string devicename) => string.Empty;
    }

    public class Setting : ASettingElement, ISetting, IExportableSetting, IImportableSetting
    {
        public Setting(int column, int row, string name, string value, string unit, SettingType type)
        {
            ExportType = type;
            Column = column; Row = row; Name = name; Value = value; Unit = unit;
            GenericId = column * 1000 + row;
            MinValue = MaxValue = StepSize = string.Empty;
        }
        public override bool IsGroup => false;
        public override bool Visible => true;
        public override bool Enabled => true;
        public void ResetInitialValue() { }
        public string DefaultValue { get; set; }
        public bool EnabledFPC => true;
        public string GUID => GenericId.ToString();
        public string InitialValue => Value;
        public ReadOnlyCollection<string> IndexStrings => null;
        public string MaxValue { get; set; }
        public string MinValue { get; set; }
        public bool Modified => false;
        public string StepSize { get; set; }
        public string Unit { get; set; }
        public bool CapeExportable => true;
        public string CapeType => "Setting";
        public string Value { get; set; }
        public string ValuePresentation => Value;
        public ReadOnlyCollection<ISetting> DependentSettings => null;
        public ISetting.tagDataType Type => ISetting.tagDataType.eTextualStringValue;
        public int Row { get; set; }
        public int Column { get; set; }
        public SettingAttributes ExportAttributes => SettingAttributes.None;
        public SettingType ExportType { get; }

        // A selection table setting chooses between Disabled and Enabled.
        private static readonly string[] Choices = { "Disabled", "Enabled" };

        public ExportableParameters ExportParameters()
        {
            var parameters = new ExportableParameters
            {
                Type = ExportType, Name = Name, Column = Column, Row = Row, Value = Value,
                Unit = Unit, Min = MinValue, Max = MaxValue, Step = StepSize, Description = Name
            };
            if (ExportType == SettingType.SelectionTable)
            {
                parameters.Items.AddRange(Choices.Select((c, i) => new Item(i, c)));
                parameters.ValueItems.Add(new ValueItem(Array.IndexOf(Choices, Value)));
            }
            return parameters;
        }

        public bool ImportParameters(ImportableParameters parameters)
        {
            Value = parameters.Value;
            return true;
        }
    }

    public class Group : ASettingsGroup
    {
        public Group(string name, int id) : base(name, 0, id, 0) { GenericId = id; m_IsEnabled = true; }
        public override int Column => 0;
    }

    public class TextSettingsFile : AFileSetting
    {
        private readonly string path;
        public TextSettingsFile(string path) { this.path = path; }
        public Group Settings => (Group)m_pSettings;
        public override int DownloadFast() => 0;
        public override string UserHeaderDescription { get; set; }
        public override int Create() => 0;
        public override string GetLanguageFromFile() => "English";
        public override int Download() => 0;
        public override int Upload() => 0;
        public override void ReleaseDescriptor() { }
        public override bool IsOpened() => m_pSettings != null;

        public override int Read()
        {
            if (!System.IO.File.Exists(path))
                return -1;
            var root = new Group("Settings", 0);
            var group = new Group("Protection", 1);
            root.AddChild(group);
            foreach (string[] f in System.IO.File.ReadAllLines(path).Select(l => l.Split('|')))
                group.AddChild(new Setting(int.Parse(f[0]), int.Parse(f[1]), f[2], f[3], f[4], (SettingType)Enum.Parse(typeof(SettingType), f[8])) { MinValue = f[5], MaxValue = f[6], StepSize = f[7] });
            m_pSettings = root;
            return 0;
        }

        public override int Write()
        {
            var group = (ASettingsGroup)Settings.GetChild(0);
            var lines = Enumerable.Range(0, group.Count).Select(i => (Setting)group.GetChild(i))
                .Select(s => string.Join("|", s.Column, s.Row, s.Name, s.Value, s.Unit, s.MinValue, s.MaxValue, s.StepSize, s.ExportType));
            System.IO.File.WriteAllLines(path, lines);
            return 0;
        }
    }
}
