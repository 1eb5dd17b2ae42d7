/*
 * Backs an expression editor dialog for condition, variable and value formulas. Initialize
 * receives an EditorStartupParameter carrying the setting groups and files, the editor type and
 * the starting text, and builds the ExpressionParser from its setting file manager. Setting
 * references are put into Text as var(...) from the settings dialog, from a recent-setting
 * identifier or from ConditionSetting. After each change, TranslateToFriendlyName parses the text
 * and shows a formatted version, and falls back to the raw text when parsing fails. Typed text is
 * translated after a 300 ms pause, and OkCommand closes only when Text parses for the current
 * EditorType.
 */
using Lorvenia.Data.DeviceModels;
using Lorvenia.Data.Enums;
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Consts;
using Lorvenia.MVVM.Interface;
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Interface.Views;
using Lorvenia.MVVM.ViewModels.Startup;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Rules.Parser;
using Lorvenia.SettingConverter.SettingFiles;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;
using Window = System.Windows.Window;

namespace Lorvenia.MVVM.ViewModels
{
    public class EditorViewModel : WindowBehaviour, IEditorViewModel, IInitializable
    {
        private readonly IWindowService _windowService;
        private readonly IResourceService _resourceService;

        /// <summary>
        /// These groups and the two setting files below are stored by Initialize and only handed on
        /// to the settings dialog opened by ChooseSettingCommandAction.
        /// </summary>
        private ObservableCollection<GenericGroup> _sourceGroups;
        private SettingFile _settingFile;
        private SettingFile _p5File;
        private string _conditionSetting;

        /// <summary>
        /// CancelCommand and the Close override set it true. Only OkCommandHandler leaves it false.
        /// </summary>
        public bool Canceled { get; set; }

        public List<GenericGroup> VariablesGroup { get; private set; }

        public EditorViewModel(IWindowService windowService, IResourceService resourceService)

        {
            _windowService = windowService;
            _resourceService = resourceService;

            ChooseSettingCommand = new DelegateCommand<Window>(ChooseSettingCommandAction);
            InsertConditionCommand = new DelegateCommand(InsertSettingAction);
            CancelCommand = new DelegateCommand<IClosable>(CancelCommandHandler);
            OkCommand = new DelegateCommand<IClosable>(OkCommandHandler);
            ValidateCommand = new DelegateCommand(ValidateCommandHandler);
            TextChangedCommand = new DelegateCommand<string>(TextChangedCommandHandler);

            RecentSettings = new ObservableCollection<GenericParameter>();
            UseRecentSettingCommand = new DelegateCommand<string>(UseRecentSettingCommandHandler);
        }

        private ObservableCollection<GenericGroup> _p5Groups;

        private ISettingFileManager _settingFileManager;
        private int _position;
        private EditorType _editorType;
        private ValidationStatus _validationStatus;
        private string _text = string.Empty;
        /// <summary>
        /// Wraps a setting reference for insertion into Text. string.Format puts the argument's
        /// string form between the parentheses, so ConditionSetting "Speed" gives "var(Speed)".
        /// </summary>
        private static string _varPattern = "var({0})";
        private string _validationErrors;
        private bool _isRecentlySelected;
        private ObservableCollection<GenericParameter> _recentSettings;
        private string _translatedText;
        private bool _isPreviewSelected = true;
        private GenericParameter _selectedItem;
        private ExpressionParser _parser;
        private string _selectedText;
        /// <summary>
        /// Expects an identifier of the form "type/rest". The part before the first '/' is parsed
        /// case-insensitively as a SettingFileType. The rest, including the '/', serves as both id
        /// and full name, so "output/Gain" gives type Output and "/Gain". Without a '/', IndexOf
        /// returns -1 and Substring throws, and an unrecognised type name makes Enum.Parse throw.
        /// </summary>
        private void UseRecentSettingCommandHandler(string identifier)
        {
            var index = identifier.IndexOf('/');

            var idSettingProp = identifier.Substring(index);
            var settingFullname = idSettingProp;

            var type = identifier.Substring(0, index);



            var stype = (SettingFileType)Enum.Parse(typeof(SettingFileType), type, true);
            if (stype == SettingFileType.Unknown) { stype = SettingFileType.Output; }


            ItemId itemID = new ItemId(stype, idSettingProp, settingFullname, "Value");

            // A non-blank selection is replaced by the reference, and string.Replace swaps every
            // occurrence of the selected text, not only the selected span. Otherwise the reference
            // goes in at Position, which must lie between 0 and Text.Length or Insert throws.
            if (!string.IsNullOrWhiteSpace(TextSelection))
            {
                Text = Text.Replace(TextSelection, string.Format(_varPattern, itemID));
            }
            else
            {

                Text = Text.Insert(Position, string.Format(_varPattern, itemID));
            }


            TranslateToFriendlyName(Text);


        }

        /// <summary>
        /// Debounces translation. Each change stops and restarts one shared 300 ms timer and stores
        /// the newest text in its Tag, so typing "abc" quickly translates only "abc", 300 ms after
        /// the last key. A non-default validation status is reset because the checked text has
        /// changed.
        /// </summary>
        private void TextChangedCommandHandler(string obj)
        {
            Text = obj;

            if (ValidationStatus != ValidationStatus.Default)
            {
                ValidationStatus = ValidationStatus.Default;
            }

            if (_typingTimer == null)
            {
                _typingTimer = new DispatcherTimer();
                _typingTimer.Interval = TimeSpan.FromMilliseconds(300);
                _typingTimer.Tick += HandleTypingTimerTimeout;
            }
            _typingTimer.Stop();
            _typingTimer.Tag = obj;
            _typingTimer.Start();
        }

        /// <summary>
        /// Runs once per pause: it translates the text saved in Tag, then stops the timer so it
        /// does not fire again until the next change restarts it.
        /// </summary>
        private void HandleTypingTimerTimeout(object sender, EventArgs e)
        {
            var timer = sender as DispatcherTimer;
            if (timer == null)
                return;

            var value = timer.Tag as string;

            if (value != null)
                TranslateToFriendlyName(value);

            timer.Stop();
        }

        private void ValidateCommandHandler()
        {
            ValidateExpression();
        }

        /// <summary>
        /// Picks the parser entry point from EditorType: Condition uses the condition grammar,
        /// Variable uses the variable grammar, and every other type, such as Value, uses the result
        /// grammar. Any exception, including one raised because _parser is still null before
        /// Initialize, turns into false with the exception's message.
        /// </summary>
        public bool TryParseExpression(string text, out IOperand operand, out string message)
        {
            try
            {
                IOperand op = null;
                if (EditorType == EditorType.Condition)
                    op = _parser.ParseConditionExpression(text);
                else if (EditorType == EditorType.Variable)
                    op = _parser.ParseVariableExpression(text);
                else
                    op = _parser.ParseResultExpression(text);

                operand = op;
                message = string.Empty;
                return true;
            }
            catch (Exception exception)
            {
                operand = null;
                message = exception.Message;
                return false;
            }
        }

        /// <summary>
        /// Parses Text for the current EditorType. On success the status becomes Success; otherwise
        /// the parser's message goes into ValidationErrors. OkCommandHandler uses the returned
        /// status to decide whether to close.
        /// </summary>
        private ValidationStatus ValidateExpression()
        {
            ValidationStatus = ValidationStatus.Working;

            string message;
            IOperand operand;

            if (TryParseExpression(Text, out operand, out message))
            {
                ValidationStatus = ValidationStatus.Success;
                return ValidationStatus;
            }

            ValidationStatus = ValidationStatus.Working;
            ValidationErrors = message;
            return ValidationStatus;
        }

        /// <summary>
        /// Title resource chosen by EditorType. The EditorType setter raises a change for Name, so
        /// the title follows it.
        /// </summary>
        public string Name
        {
            get
            {
                if (EditorType == EditorType.Condition)
                    return _resourceService.Get("LabelConditionEditor");

                if (EditorType == EditorType.Value || EditorType == EditorType.Variable)
                    return _resourceService.Get("LabelValueEditor");

                return _resourceService.Get("LabelEditor");
            }
        }

        public string ConditionSetting
        {
            get => _conditionSetting;
            set
            {
                _conditionSetting = value;
                OnPropertyChanged(nameof(ConditionSetting));
                OnPropertyChanged(nameof(AnyConditionSetting));
            }
        }

        /// <summary>
        /// Derived from ConditionSetting, whose setter also raises this property's change; a null
        /// or empty setting gives false.
        /// </summary>
        public bool AnyConditionSetting => !string.IsNullOrEmpty(ConditionSetting);

        public string ValidationErrors
        {
            get { return _validationErrors; }
            set
            {
                _validationErrors = value;
                OnPropertyChanged("ValidationErrors");
            }
        }

        public ICommand CancelCommand { get; set; }
        public ICommand OkCommand { get; set; }
        public ICommand ValidateCommand { get; set; }
        public ICommand TextChangedCommand { get; set; }
        public ICommand UseRecentSettingCommand { get; set; }

        private void OkCommandHandler(IClosable obj)
        {
            if (ValidateExpression() == ValidationStatus.Success)
            {
                Canceled = false;
                // Calls base.Close directly, skipping this class's Close override, which would set
                // Canceled back to true.
                base.Close(obj);
            }
        }

        private void CancelCommandHandler(IClosable obj)
        {
            Canceled = true;
            Close(obj);
        }

        /// <summary>
        /// The label follows IsPreviewSelected, whose setter raises FormulaName's change.
        /// IsRecentlySelected does not raise it, but setting it true clears IsPreviewSelected,
        /// whose setter does.
        /// </summary>
        public string FormulaName
        {
            get
            {
                if (IsPreviewSelected)
                {
                    return _resourceService.Get("LabelFormulaPreview");


                }
                return _resourceService.Get("LabelFormula");

            }
        }

        public bool IsPreviewOrRecent
        {
            get => IsPreviewSelected || IsRecentlySelected;
        }

        /// <summary>
        /// Preview and recent are exclusive: setting either one true sets the other false, and that
        /// false assignment triggers nothing further. Setting either one false leaves the other
        /// unchanged, so both can be false.
        /// </summary>
        public bool IsPreviewSelected
        {
            get => _isPreviewSelected;
            set
            {
                _isPreviewSelected = value;
                if (value) { IsRecentlySelected = false; }
                OnPropertyChanged(nameof(IsPreviewSelected));
                OnPropertyChanged(nameof(IsPreviewOrRecent));
                OnPropertyChanged(nameof(FormulaName));
            }
        }
        public bool IsRecentlySelected
        {
            get => _isRecentlySelected;
            set
            {
                _isRecentlySelected = value;
                if (value) { IsPreviewSelected = false; }
                OnPropertyChanged(nameof(IsRecentlySelected));
                OnPropertyChanged(nameof(IsPreviewOrRecent));
            }
        }

        public EditorType EditorType
        {
            get => _editorType;
            set
            {
                _editorType = value;
                OnPropertyChanged(nameof(EditorType));
                OnPropertyChanged(nameof(Name));
            }
        }

        /// <summary>
        /// Sets Canceled before closing, so any close through this method counts as a cancel.
        /// </summary>
        protected override void Close(IClosable parameter)
        {
            Canceled = true;
            base.Close(parameter);
        }

        public ValidationStatus ValidationStatus
        {
            get { return _validationStatus; }
            set
            {
                _validationStatus = value;
                OnPropertyChanged("ValidationStatus");
            }
        }

        public string TranslatedText
        {
            get { return _translatedText; }
            set
            {
                _translatedText = value;
                OnPropertyChanged("TranslatedText");
            }
        }

        public string Text
        {
            get { return _text; }
            set
            {
                _text = value;
                OnPropertyChanged("Text");
            }
        }

        public int Position
        {
            get { return _position; }
            set
            {
                _position = value;
                OnPropertyChanged("Position");
            }
        }

        public ICommand ChooseSettingCommand { get; set; }
        public ICommand InsertConditionCommand { get; set; }
        public ObservableCollection<GenericParameter> RecentSettings
        {
            get { return _recentSettings; }
            set
            {
                _recentSettings = value;
                OnPropertyChanged("RecentSettings");
            }
        }

        public string TextSelection
        {
            get { return _selectedText; }
            set
            {
                _selectedText = value;
                OnPropertyChanged("TextSelection");
            }
        }

        /// <summary>
        /// Inserts var(ConditionSetting) at Position without looking at the selection; a null or
        /// empty ConditionSetting inserts "var()".
        /// </summary>
        private void InsertSettingAction()
        {
            Text = Text.Insert(Position, string.Format(_varPattern, ConditionSetting));
            TranslateToFriendlyName(Text);

            if (ValidationStatus != ValidationStatus.Default)
            {
                ValidationStatus = ValidationStatus.Default;
            }
        }

        /// <summary>
        /// Opens the settings dialog in settings-only mode, owned by the given window, with the
        /// groups and files stored by Initialize. On confirm, the returned GenericParameter is
        /// added to RecentSettings and inserted into Text as a var(...) reference, and the
        /// validation status is reset.
        /// </summary>
        private void ChooseSettingCommandAction(Window owner)
        {
            _windowService.Owner = owner;

            var options = new SettingsViewOptions()
            {
                Mode = SettingsViewMode.SettingsOnly,
                VariablesGroup = VariablesGroup,

            };

            var settingsModel =
                _windowService.ShowDialog<ISettingsView, ISettingsViewModel>(_sourceGroups,
                _p5Groups, _settingFile, _p5File, options);

            if (!settingsModel.Canceled)
            {
                var param = settingsModel.ReturnValue as GenericParameter;
                // Unlike in UseRecentSettingCommandHandler, this parse is case-sensitive, so the
                // type text must match a SettingFileType name exactly; Unknown is again mapped to
                // Output.
                var type = (SettingFileType)Enum.Parse(typeof(SettingFileType), param.IdSettingFileType);
                if (type == SettingFileType.Unknown) { type = SettingFileType.Output; }
                ItemId itemID = new ItemId(type, param.IdSettingFullName, param.IdSettingName, param.IdSettingProperty);
                RecentSettings.Add(param);
                OnPropertyChanged("RecentSettings");

                // Same replace-or-insert rule as in UseRecentSettingCommandHandler.
                if (!string.IsNullOrWhiteSpace(TextSelection))
                {
                    Text = Text.Replace(TextSelection, string.Format(_varPattern, itemID));
                }
                else
                {

                    Text = Text.Insert(Position, string.Format(_varPattern, itemID));
                }

                TranslateToFriendlyName(Text);

                if (ValidationStatus != ValidationStatus.Default)
                {
                    ValidationStatus = ValidationStatus.Default;
                }
            }
        }

        public GenericParameter SelectedItem
        {
            get { return _selectedItem; }
            set
            {
                _selectedItem = value;
                OnPropertyChanged("SelectedItem");
            }
        }

        /// <summary>
        /// Shows the parsed operand in OperandFormat.Generic when the text parses for the current
        /// EditorType; text that does not parse is shown unchanged.
        /// </summary>
        private void TranslateToFriendlyName(string text)
        {
            if (TryParseExpression(text, out IOperand op, out string message))
            {
                TranslatedText = op.ToFormattedString(OperandFormat.Generic);
            }
            else
            {
                TranslatedText = text;
            }
        }

        // IInitializable

        public void Initialize(params object[] parameters)
        {
            // Does nothing unless an EditorStartupParameter is among the parameters. The parser
            // gets the setting file manager cast to SettingFileManager, which yields null for any
            // other implementation.
            EditorStartupParameter editorInit = parameters.OfType<EditorStartupParameter>().FirstOrDefault();
            if (editorInit != null)
            {
                _sourceGroups = editorInit.SourceGroups;

                _settingFileManager = editorInit.SettingFileManager;
                _p5Groups = editorInit.P5Groups;

                _settingFile = editorInit.SettingFile;
                _p5File = editorInit.P5File;

                // Set before the starting text is translated below, so TranslateToFriendlyName
                // parses with the right grammar; the parser is likewise built before that call.
                EditorType = editorInit.EditorType;
                ConditionSetting = editorInit.ConditionSetting;
                VariablesGroup = editorInit.VariablesGroup;

                _parser = new ExpressionParser(_settingFileManager as SettingFileManager);

                if (!string.IsNullOrWhiteSpace(editorInit.Text))
                {
                    Text = editorInit.Text;
                    // Runs only for non-blank starting text, so TranslatedText stays unset when
                    // the editor opens empty.
                    TranslateToFriendlyName(Text);
                }
            }
        }

        /// <summary>
        /// Created on the first text change and reused for every later one.
        /// </summary>
        private DispatcherTimer _typingTimer;
    }
}
