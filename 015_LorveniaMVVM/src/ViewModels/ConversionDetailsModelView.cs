/*
 * Backs a dialog that collects the version, date, description, export path and the input and P5
 * device lists for a conversion template. Initialize takes a DeviceModelsParameter and the
 * ConversionTemplate. ApplyUI then fills the fields from the template, from settings and from the
 * device lists, and picks default device sources. Boolean selection flags choose where each device
 * list comes from, and the custom text properties supply it when a custom source is picked.
 * OkCommand validates, tries to create the export folder, writes the values into Template.Info and
 * closes with Canceled false, while CancelCommand closes with Canceled true. Initialize must run
 * with a template before OkCommand, since both ApplyUI and OnOkCommand read Template.Info.
 */
using Lorvenia.Data.DeviceModels;
using Lorvenia.Data.Enums;
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Interface;
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.FilesData;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Windows.Input;

namespace Lorvenia.MVVM.ViewModels
{
    public class ConversionDetailsModelView : WindowBehaviour, IConversionDetailsModelView, IInitializable
    {
        /// <summary>
        /// Format of the date written into Template.Info.Date on OK: a four-digit year, month and
        /// day joined by hyphens.
        /// </summary>
        private static readonly string ConversionDateFormat = "yyyy-MM-dd";
        /// <summary>
        /// Format substituted for {timestamp} in the export path; the time part uses dots instead
        /// of colons, which keeps the result usable inside a Windows file or folder name.
        /// </summary>
        private static readonly string ConversionFileDateFormat = "yyyy-MM-dd_HH.mm.ss";
        /// <summary>
        /// Placeholders recognised in the DefaultExportLocationPattern setting; ApplyUI replaces
        /// them by exact, case-sensitive matching, so "{ProjectDir}" would stay as written.
        /// </summary>
        private static readonly string ProjectDir = "{projectdir}";
        private static readonly string LocalAppData = "{localappdata}";
        private static readonly string TimeStamp = "{timestamp}";

        private readonly IResourceService _resourceService;
        private readonly ISettingsService _settingsService;
        private readonly ILoggingService _loggingService;
        private readonly Converter _converter;

        public ICommand OkCommand { get; set; }
        public ICommand CancelCommand { get; set; }
        public ICommand BrowseCTCommand { get; set; }

        /// <summary>
        /// Starts true, so any close that does not go through a successful OnOkCommand reports a
        /// cancel; only OnOkCommand sets it false.
        /// </summary>
        public bool Canceled { get; private set; } = true;

        public ConversionDetailsModelView(
            IResourceService resourceService,
            ISettingsService settingsService,
            ILoggingService loggingService,
            IFileExtensions fileExtensions,
            Converter converter)
        {
            _resourceService = resourceService;
            _settingsService = settingsService;
            _loggingService = loggingService;
            _converter = converter;

            OkCommand = new DelegateCommand<IClosable>(OnOkCommand);
            CancelCommand = new DelegateCommand<IClosable>(OnCancelCommand);

            // The save dialog's filter comes from the dictionary extensions, and the chosen path
            // lands in FilePath through BrowseCTAction.
            BrowseCTCommand = new SaveCommand(BrowseCTAction, fileExtensions.DictionaryExtensionsFilter);
        }

        private void BrowseCTAction(string path)
        {
            FilePath = path;
        }

        private string _validationErrors;
        public string ValidationErrors
        {
            get => _validationErrors;
            set
            {
                _validationErrors = value;
                OnPropertyChanged(nameof(ValidationErrors));
            }
        }

        private void OnCancelCommand(IClosable obj)
        {
            // Set explicitly, so the result is a cancel no matter what state came before.
            Canceled = true;
            Close(obj);
        }

        /// <summary>
        /// Turns entries of the form "Name" or "Name (Code)" into devices. For example, " Foo (X1)
        /// " gives name "Foo" and code "X1". An entry that doesn't match the pattern, such as one
        /// with nested or unbalanced parentheses, becomes a device built from the trimmed text
        /// alone. Blank items are skipped.
        /// </summary>
        private static IEnumerable<IDevice> ParseDevices(IEnumerable<string> items)
        {
            var list = new List<IDevice>();

            foreach (var item in items)
            {
                if (string.IsNullOrWhiteSpace(item))
                {
                    continue;
                }

                IDevice device;
                // The pattern accepts text without parentheses, optionally followed by one
                // parenthesised part that must end the entry. "Foo (X1) extra" fails because text
                // follows ")", so it becomes a single device named "Foo (X1) extra".
                var m = Regex.Match(item.Trim(), @"^([^\(\)]+)(?:\(([^\(\)]+)\))?$");

                if (m.Success)
                {
                    // Group 1 always matches when the pattern does, so the name is never null
                    // here, and Trim removes the space left before "(". Code is null when there is
                    // no parenthesised part, so "Foo" gives name "Foo" and code null.
                    string name = m.Groups[1].Success ? m.Groups[1].Value.Trim() : null;
                    string code = m.Groups[2].Success ? m.Groups[2].Value.Trim() : null;
                    device = new Device(name, code);
                }
                else
                {
                    device = new Device(item.Trim());
                }

                list.Add(device);
            }

            return list;
        }

        /// <summary>
        /// Resolves the output device list that OnOkCommand stores. The P5 flags do not clear one
        /// another, so if several are true the first one checked wins: IsFromDefaultP5Selected
        /// gives the file's devices, then IsP5FromFileSelected gives the template's, then comes the
        /// custom text. With no flag set it returns null, so OnOkCommand, which calls ToList on the
        /// result, needs one of them set.
        /// </summary>
        private IEnumerable<IDevice> GetP5Devices()
        {
            if (IsFromDefaultP5Selected)
            {
                return _deviceModels.FileP5Devices;
            }
            if (IsP5FromFileSelected)
            {
                return _deviceModels.ConversionTemplateP5Devices;
            }
            if (IsCustomDefaultSelected)
            {
                // Entries can be separated by newlines or commas, so "A, B\r\nC" gives three
                // devices. Empty segments are dropped here and whitespace-only ones by
                // ParseDevices.
                return ParseDevices(
                    CustomP5Devices.Split(new[] { Environment.NewLine, "," },
                    StringSplitOptions.RemoveEmptyEntries));
            }

            return null;
        }

        /// <summary>
        /// Same scheme for the input list, except that the input flags clear each other through
        /// their setters, so at most one is true. The setting-file flag gives the file's devices,
        /// the default flag gives the template's, the custom flag gives the parsed custom text, and
        /// with none set the method returns null.
        /// </summary>
        private IEnumerable<IDevice> GetInputDevices()
        {
            if (IsInputFromSettingFileSelected)
            {
                return _deviceModels.FileInputDevices;
            }
            if (IsInputFromDefaultSelected)
            {
                return _deviceModels.ConversionTemplateInputDevices;
            }
            if (IsInputCustomSelected)
            {
                return ParseDevices(
                    CustomInputDevices.Split(new[] { Environment.NewLine, "," },
                    StringSplitOptions.RemoveEmptyEntries));
            }

            return null;
        }

        private ValidationStatus _validationStatus;
        public ValidationStatus ValidationStatus
        {
            get => _validationStatus;
            set
            {
                _validationStatus = value;
                OnPropertyChanged("ValidationStatus");
            }
        }

        private string _customInputDevices = string.Empty;
        private string _customP5Devices = string.Empty;
        public string CustomP5Devices
        {
            get => _customP5Devices;
            set
            {
                _customP5Devices = value;
                // Editing the text clears its error flag at once, so the error display goes away
                // while typing; the blank check only runs again in Validate.
                CustomP5HasErrors = false;
                OnPropertyChanged(nameof(CustomP5Devices));
            }
        }

        public string CustomInputDevices
        {
            get => _customInputDevices;
            set
            {
                _customInputDevices = value;
                CustomInputHasErrors = false;
                OnPropertyChanged(nameof(CustomInputDevices));
            }
        }

        /// <summary>
        /// The template object passed to Initialize. OnOkCommand writes the dialog values straight
        /// into its Info, so a caller holding the same object sees them.
        /// </summary>
        public ConversionTemplate Template { get; set; }

        private void OnOkCommand(IClosable obj)
        {
            if (!Validate())
            {
                return;
            }

            // If no directory exists at FilePath, this tries to create FilePath's parent, so
            // "Exports\run\out.xml" creates "Exports\run". Any exception, for example from a null
            // FilePath, is ignored so the dialog still closes.
            if (!Directory.Exists(FilePath))
            {
                try
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(FilePath));
                }
                catch
                {
                    //Ignore exception
                }
            }

            Template.Info.Version = Version;
            // Stored as text in ConversionDateFormat; ApplyUI reads it back with DateTime.Parse.
            Template.Info.Date = Date.ToString(ConversionDateFormat);
            Template.Info.Description = Description;
            // ToList takes the devices resolved from the current flags; for a custom source this
            // runs ParseDevices on the text as it stands now.
            Template.Info.InputDevices = new DeviceSet { Devices = GetInputDevices().ToList() };
            Template.Info.OutputDevices = new DeviceSet { Devices = GetP5Devices().ToList() };

            Canceled = false;
            Close(obj);
        }

        /// <summary>
        /// Flags an error only when a custom source is selected and its text is blank; any other
        /// selection passes. Text such as ", ," passes too and yields an empty device list. Both
        /// flags are computed before returning, so both fields can show errors at the same time.
        /// </summary>
        private bool Validate()
        {
            CustomInputHasErrors = IsInputCustomSelected && string.IsNullOrWhiteSpace(CustomInputDevices);
            CustomP5HasErrors = IsCustomDefaultSelected && string.IsNullOrWhiteSpace(CustomP5Devices);

            return !CustomInputHasErrors && !CustomP5HasErrors;
        }

        private bool _customInputHasErrors;
        public bool CustomInputHasErrors
        {
            get => _customInputHasErrors;
            set
            {
                _customInputHasErrors = value;
                OnPropertyChanged(nameof(CustomInputHasErrors));
            }
        }

        private bool _customP5HasErrors;

        public bool CustomP5HasErrors
        {
            get => _customP5HasErrors;
            set
            {
                _customP5HasErrors = value;
                OnPropertyChanged(nameof(CustomP5HasErrors));
            }
        }

        private bool _exportBlocked;
        public bool ExportBlocked
        {
            get => _exportBlocked;
            set
            {
                _exportBlocked = value;
                OnPropertyChanged(nameof(ExportBlocked));
            }
        }

        private string _version;
        public string Version
        {
            get => _version;
            set
            {
                _version = value;
                OnPropertyChanged(nameof(Version));
            }
        }

        private string _description;
        public string Description
        {
            get => _description;
            set
            {
                _description = value;
                OnPropertyChanged(nameof(Description));
            }
        }

        private DateTime _date;
        public DateTime Date
        {
            get => _date;
            set
            {
                _date = value;
                OnPropertyChanged(nameof(Date));
            }
        }

        private string _inputModels;
        public string InputModels
        {
            get => _inputModels;
            set
            {
                _inputModels = value;
                OnPropertyChanged(nameof(InputModels));
            }
        }

        private bool _isInputFromSettingFileSelected = true;
        public bool IsInputFromSettingFileSelected
        {
            get => _isInputFromSettingFileSelected;
            set
            {
                _isInputFromSettingFileSelected = value;
                OnPropertyChanged(nameof(IsInputFromSettingFileSelected));
                // Setting one input source to true clears the other two. The cleared setters
                // receive false, so the chain stops after one level. Turning a source off does not
                // select another, so all three can end up false.
                if (value)
                {
                    IsInputFromDefaultSelected = false;
                    IsInputCustomSelected = false;
                }
            }
        }

        private string _inputConversionModels;
        public string InputConversionModels
        {
            get => _inputConversionModels;
            set
            {
                _inputConversionModels = value;
                OnPropertyChanged(nameof(InputConversionModels));
            }
        }

        private bool _isInputFromDefaultSelected;
        public bool IsInputFromDefaultSelected
        {
            get => _isInputFromDefaultSelected;
            set
            {
                _isInputFromDefaultSelected = value;
                OnPropertyChanged(nameof(IsInputFromDefaultSelected));
                if (value)
                {
                    IsInputFromSettingFileSelected = false;
                    IsInputCustomSelected = false;
                }
            }
        }

        private bool _isSetConversionTemplate;
        public bool IsSetConversionTemplate
        {
            get => _isSetConversionTemplate;
            set
            {
                _isSetConversionTemplate = value;
                OnPropertyChanged(nameof(IsSetConversionTemplate));
            }
        }

        private string _inputConversionTemplateModels;
        public string InputConversionTemplateModels
        {
            get => _inputConversionTemplateModels;
            set
            {
                _inputConversionTemplateModels = value;
                OnPropertyChanged(nameof(InputConversionTemplateModels));
            }
        }

        private bool _isInputCustomSelected;
        public bool IsInputCustomSelected
        {
            get => _isInputCustomSelected;
            set
            {
                _isInputCustomSelected = value;
                OnPropertyChanged(nameof(IsInputCustomSelected));
                if (value)
                {
                    IsInputFromSettingFileSelected = false;
                    IsInputFromDefaultSelected = false;
                }
                else
                {
                    // Deselecting the custom input runs Validate again, which clears
                    // CustomInputHasErrors because the source is no longer custom; it also
                    // recomputes CustomP5HasErrors from the current P5 state.
                    Validate();
                }
            }
        }

        private string _p5Models;
        public string P5Models
        {
            get => _p5Models;
            set
            {
                _p5Models = value;
                OnPropertyChanged(nameof(P5Models));
            }
        }

        private bool _isFromDefaultP5Selected = true;
        public bool IsFromDefaultP5Selected
        {
            get => _isFromDefaultP5Selected;
            set
            {
                _isFromDefaultP5Selected = value;
                OnPropertyChanged(nameof(IsFromDefaultP5Selected));
            }
        }

        private string _p5ConversionTemplateModels;
        public string P5ConversionTemplateModels
        {
            get => _p5ConversionTemplateModels;
            set
            {
                _p5ConversionTemplateModels = value;
                OnPropertyChanged(nameof(P5ConversionTemplateModels));
            }
        }

        private bool _isP5FromFileSelected;
        public bool IsP5FromFileSelected
        {
            get => _isP5FromFileSelected;
            set
            {
                _isP5FromFileSelected = value;
                OnPropertyChanged(nameof(IsP5FromFileSelected));
            }
        }

        private bool _isCustomDefaultSelected;
        public bool IsCustomDefaultSelected
        {
            get => _isCustomDefaultSelected;
            set
            {
                _isCustomDefaultSelected = value;
                OnPropertyChanged(nameof(IsCustomDefaultSelected));
                // Deselecting the custom P5 source clears CustomP5HasErrors through Validate and
                // also recomputes the input flag. Unlike the input setters, the P5 setters do not
                // clear one another.
                if (!value)
                {
                    Validate();
                }
            }
        }

        private DeviceModelsParameter _deviceModels;
        /// <summary>
        /// With no parameters nothing happens. Otherwise the first DeviceModelsParameter and the
        /// first ConversionTemplate are picked by type, in any order, and a missing one becomes
        /// null. ApplyUI reads Template.Info without a null check, so a template must be passed,
        /// while the device models are optional.
        /// </summary>
        public void Initialize(params object[] parameters)
        {
            if (parameters.Any())
            {
                _deviceModels = parameters.OfType<DeviceModelsParameter>().FirstOrDefault();
                Template = parameters.OfType<ConversionTemplate>().FirstOrDefault();
                ApplyUI();
            }
        }

        private string _filePath;
        public string FilePath
        {
            get => _filePath;
            set
            {
                _filePath = value;
                OnPropertyChanged(nameof(FilePath));
            }
        }

        private void ApplyUI()
        {
            string given, path;

            // A non-blank template version wins. Otherwise the ConversionTemplateVersion setting
            // is used when it holds a string, and if neither applies Version keeps its current
            // value.
            if (!string.IsNullOrWhiteSpace(Template.Info.Version))
            {
                Version = Template.Info.Version;
            }
            else if (_settingsService.Get("ConversionTemplateVersion") is string version)
            {
                Version = version;
            }

            // With a pattern such as "{projectdir}\Exports\{timestamp}", {projectdir} becomes the
            // executable's folder, {localappdata} becomes the local application data folder and
            // {timestamp} becomes the current time in ConversionFileDateFormat. If the setting is
            // missing or not a string, FilePath is left unset.
            path = _settingsService.Get("DefaultExportLocationPattern") as string;

            if (path != null)
            {
                given = Path.GetDirectoryName(Application.ExecutablePath);
                path = path.Replace(ProjectDir, given);

                given = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
                path = path.Replace(LocalAppData, given);

                FilePath = path.Replace(TimeStamp, DateTime.Now.ToString(ConversionFileDateFormat));
            }

            if (!string.IsNullOrWhiteSpace(Template.Info.Description))
            {
                Description = Template.Info.Description;
            }

            // DateTime.Parse uses the current culture and throws on text it cannot read. When the
            // template has no date, Date keeps its current value.
            if (Template.Info.Date != null)
            {
                Date = DateTime.Parse(Template.Info.Date);
            }

            if (_deviceModels != null)
            {
                // The template counts as set only when both its P5 list and its input list are
                // non-empty. Only then are the default selections switched to the template-based
                // sources further down.
                IsSetConversionTemplate = _deviceModels.ConversionTemplateP5Devices.Any() &&
                    _deviceModels.ConversionTemplateInputDevices.Any();

                // string.Join writes the string form of each device on its own line for display.
                InputModels = string.Join(Environment.NewLine, _deviceModels.FileInputDevices);

                if (IsSetConversionTemplate)
                {
                    // Filled only when the template is set, so it stays null otherwise;
                    // P5ConversionTemplateModels below is filled in either case.
                    InputConversionModels = string.Join(Environment.NewLine, _deviceModels.ConversionTemplateInputDevices);
                }

                P5Models = string.Join(Environment.NewLine, _deviceModels.FileP5Devices);
                P5ConversionTemplateModels = string.Join(Environment.NewLine, _deviceModels.ConversionTemplateP5Devices);

                if (IsSetConversionTemplate)
                {
                    // Setting this true also clears IsInputFromSettingFileSelected through its
                    // setter, so the input source moves from the file to the template.
                    IsInputFromDefaultSelected = true;
                    // IsFromDefaultP5Selected is cleared, since GetP5Devices checks it first.
                    IsFromDefaultP5Selected = false;
                    IsP5FromFileSelected = true;
                }
            }
        }
    }
}
