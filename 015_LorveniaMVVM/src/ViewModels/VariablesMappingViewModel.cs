/*
 * A view model that edits the variables of a conversion template. Assigning Template maps each
 * template variable to a VariableWrapper, places them in the Variables collection and creates a
 * default view for binding. Add, copy, remove and move each change both Variables and
 * Template.Variables at the same positions, then call Template.RefreshVariables and mark the model
 * modified. The three text commands build a combined name, value and notes filter on the view.
 * Moving is refused while that filter is set.
 */
using Lorvenia.MVVM.Consts;
using Lorvenia.MVVM.Interface.Enums;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.ViewModels.Startup;
using Lorvenia.MVVM.ViewModels.Base;
using Lorvenia.MVVM.Wrappers;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Input;
using AutoMapper;
using Lorvenia.MVVM.Validators;
using Unity;
using System.Windows.Data;

namespace Lorvenia.MVVM.ViewModels
{
    public class VariablesMappingViewModel : MappingViewModelBase, IVariablesMappingViewModel
    {
        /// <summary>
        /// Appended to the current name to form the name of a copy.
        /// </summary>
        const string CopyPattern = "_Copy";
        /// <summary>
        /// Format for the counter added after CopyPattern when the plain copy name is taken.
        /// </summary>
        private const string CopyPatternIndex = "{0}";

        #region Fields

        /// <summary>
        /// Wrappers in the same order as Template.Variables. Index-based inserts and moves rely on
        /// the two lists staying in step.
        /// </summary>
        private ObservableCollection<VariableWrapper> _variables;
        private VariableWrapper _currentVariable;
        private ICollectionView _variablesView;
        private string _nameText;
        private string _valueText;
        private string _notesText;

        #endregion Fields

        #region Constructors

        public VariablesMappingViewModel(IMessageBoxService messageBoxService, ISettingsService settingsService, IWindowService windowService,
            IResourceService resourceService, ILoggingService loggingService, IUnityContainer unityContainer, IMapper mapper)
            : base(messageBoxService, settingsService, windowService, resourceService, loggingService, unityContainer, mapper)
        {
            AddVariableCommand = new Commands.DelegateCommand(AddVariableAction);
            RemoveVariableCommand = new Commands.DelegateCommand(RemoveVariableAction);
            NameTextCommand = new Commands.DelegateCommand<string>(NameTextAction);
            ValueTextCommand = new Commands.DelegateCommand<string>(ValueTextAction);
            NotesTextCommand = new Commands.DelegateCommand<string>(NotesTextAction);
            // Only marks the model modified; it changes no data itself.
            UpdatedCommand = new Commands.DelegateCommand(() => { this.IsModified = true; });
            CopyCommand = new Commands.DelegateCommand(CopyAction);
            MoveUpCommand = new Commands.DelegateCommand(MoveUpAction);
            MoveDownCommand = new Commands.DelegateCommand(MoveDownAction);
            EditValueCommand = new Commands.DelegateCommand(EditValueAction);
            ValidateNameCommand = new Commands.DelegateCommand<Validators.TextValidation>(Action);
        }

        /// <summary>
        /// Reports valid to the callback when no existing variable has the given name, ignoring
        /// case, and passes the localized message for the clash case. For example, "speed" clashes
        /// with an existing "Speed".
        /// </summary>
        private void Action(TextValidation validation)
        {
            var message = ResourceService.Get("VariableNameAlreadyExists");
            validation.Callback?.Invoke(!Variables.Any(x => String.Equals(x.Name, validation.ToValidate, StringComparison.InvariantCultureIgnoreCase)), message);
        }

        #endregion Constructors

        #region Methods

        private void EditValueAction()
        {
            var startupParameter = new EditorStartupParameter();
            startupParameter.EditorType = EditorType.Variable;
            startupParameter.Text = CurrentVariable.ValueString;
            // The as-cast yields null when Converter is not a SettingConverter.Converter, so the
            // editor then gets no file manager.
            startupParameter.SettingFileManager = (Converter as SettingConverter.Converter)?.FileManager;
            var editorViewModel = WindowService.ShowDialog<Interface.Views.IEditorView, IEditorViewModel>(startupParameter);
            // If canceled, nothing changes. Otherwise the edited text is parsed into an operand
            // and becomes the variable's value.
            if (!editorViewModel.Canceled)
            {
                IOperand operand = ExpressionParser.ParseVariableExpression(editorViewModel.Text);
                CurrentVariable.Value = operand;
                Template.RefreshVariables();
            }
        }

        private void MoveDownAction()
        {
            // Moving is refused while a filter is set. The user is asked to remove the filter and
            // the method returns without moving, so the move must be triggered again.
            if (VariablesView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }

            var index = _variables.IndexOf(CurrentVariable);
            // There must be a following item. For example, with 3 variables, index 2 is last and
            // nothing moves.
            if (index >= 0 && index < _variables.Count - 1)
            {
                var otherIndex = index + 1;

                _variables.Move(index, otherIndex);
                // The same move is mirrored in Template.Variables by removing the bag and
                // reinserting it at the new index, which keeps both lists aligned.
                Template.Variables.Remove(CurrentVariable.Bag);
                Template.Variables.Insert(otherIndex, CurrentVariable.Bag);
                this.IsModified = true;
                // Reassigning the same wrapper goes through the setter's equal-value branch, which
                // raises change notifications so the selection is shown again after the move.
                CurrentVariable = CurrentVariable;
                Template.RefreshVariables();
                OnPropertyChanged(nameof(Variables));
                OnPropertyChanged(nameof(VariablesView));
            }
        }

        private void MoveUpAction()
        {
            if (VariablesView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }

            var index = _variables.IndexOf(CurrentVariable);
            // Index 0 is already first. IndexOf returns -1 when the current variable is not in the
            // list; both cases skip the move.
            if (index > 0)
            {
                var otherIndex = index - 1;

                _variables.Move(index, otherIndex);
                Template.Variables.Remove(CurrentVariable.Bag);
                Template.Variables.Insert(otherIndex, CurrentVariable.Bag);
                this.IsModified = true;
                CurrentVariable = CurrentVariable;
                Template.RefreshVariables();
                OnPropertyChanged(nameof(Variables));
                OnPropertyChanged(nameof(VariablesView));
            }
        }

        private void CopyAction()
        {
            // For example, copying "Speed" tries "Speed_Copy". If that name exists, it tries
            // "Speed_Copy1", then "Speed_Copy2", and so on, comparing names without regard to
            // case.
            var originalName = this.CurrentVariable.Name + CopyPattern;
            var newName = originalName;

            // Find new suffix
            for (var i = 1; i < int.MaxValue; i++)
            {
                if (!Variables.Any(x => String.Equals(newName, x.Name, StringComparison.InvariantCultureIgnoreCase)))
                {
                    break;
                }
                var newExt = String.Format(CopyPatternIndex, i);
                newName = originalName + newExt;
            }

            var newVariable = Template.CreateVariable(newName, CurrentVariable.Notes);
            // The value is copied by parsing the current value text again, giving the copy its own
            // operand.
            newVariable.SetValue(ExpressionParser.ParseVariableExpression(CurrentVariable.ValueString));
            // The new variable is mapped to a ConversionTemplateVariable and then to a wrapper.
            // That wrapper's Bag is what goes into the template list.
            var mappedNewVariable = this.Mapper.Map<SettingConverter.ConversionTemplateVariable>(newVariable);
            var newWrapper = Mapper.Map<VariableWrapper>(mappedNewVariable);
            var index = Variables.IndexOf(CurrentVariable);
            // The copy goes directly after the original in both lists, using the wrapper list's
            // index for both.
            Template.Variables.Insert(index + 1, newWrapper.Bag);
            Variables.Insert(index + 1, newWrapper);
            CurrentVariable = newWrapper;
            Template.RefreshVariables();
            OnPropertyChanged(nameof(Variables));
            this.IsModified = true;
        }

        private void NameTextAction(string text)
        {
            NameText = text;
            SetFilterIfRequired();
            this.VariablesView.Refresh();
        }

        private void ValueTextAction(string text)
        {
            ValueText = text;
            SetFilterIfRequired();
            this.VariablesView.Refresh();
        }

        private void NotesTextAction(string text)
        {
            NotesText = text;
            SetFilterIfRequired();
            this.VariablesView.Refresh();
        }

        /// <summary>
        /// The filter is set when any of the three texts is non-blank and cleared when all are
        /// blank. The Move actions use a non-null filter as their signal to refuse.
        /// </summary>
        private void SetFilterIfRequired()
        {
            if (!String.IsNullOrWhiteSpace(NameText) || !String.IsNullOrWhiteSpace(ValueText) || !String.IsNullOrWhiteSpace(NotesText))
            {
                if (this.VariablesView != null)
                {
                    this.VariablesView.Filter = VariablesCollectionFilter;
                }
            }
            else
            {
                if (this.VariablesView != null)
                {
                    this.VariablesView.Filter = null;
                }
            }
        }

        private void RemoveVariableAction()
        {
            // A variable still referenced by rules is not removed; an error is shown instead.
            if (this.Template.FindItemInRules(CurrentVariable.Bag.Id).Count > 0)
            {
                var messageOptions = this.MessageBoxService.GetDefaultOptions();
                messageOptions.ActionOption = ActionOption.Ok;
                messageOptions.ActionType = ActionType.Error;
                messageOptions.Content = this.ResourceService.Get("PleaseRemoveReferences");
                messageOptions.Title = this.ResourceService.Get("LabelError");
                this.MessageBoxService.Show(messageOptions);
            }
            else
            {
                var messageOptions = this.MessageBoxService.GetDefaultOptions();
                messageOptions.ActionOption = ActionOption.YesNo;
                messageOptions.ActionType = ActionType.Question;
                messageOptions.Content = this.ResourceService.Get("RUSure");
                messageOptions.Title = this.ResourceService.Get("LabelQuestion");
                var actionResult = this.MessageBoxService.Show(messageOptions);
                // Only an explicit Yes removes the variable, from the template first and then from
                // the wrappers.
                if (actionResult == ActionResult.Yes)
                {
                    this.Template.Variables.Remove(CurrentVariable.Bag);
                    this.Variables.Remove(CurrentVariable);
                    OnPropertyChanged(nameof(Variables));
                    OnPropertyChanged(nameof(VariablesView));
                    this.Template.RefreshVariables();
                    this.IsModified = true;
                }
            }
        }

        private void AddVariableAction()
        {
            // The number starts from the count plus one and is raised until the name is not
            // already in use.
            var id = this.Variables.Count + 1;
            // The pattern from resources is formatted with the number. For example, with 3
            // variables, 4 is tried first, then 5 if that name is taken.
            var pattern = this.ResourceService.Get("NewVariablePattern");
            var newName = string.Format(pattern, id);
            while (this.Variables.Any(x => String.Equals(x.Name, newName, StringComparison.InvariantCultureIgnoreCase)))
            {
                id++;
                newName = string.Format(pattern, id);
            }
            // The variable is created with empty notes and appended at the end of both lists, so
            // their order stays matched.
            var newVariable = this.Template.CreateVariable(newName, string.Empty);
            this.Template.Variables.Add(newVariable);
            var newWrapper = this.Mapper.Map<VariableWrapper>(newVariable);
            this.Variables.Add(newWrapper);
            Template.RefreshVariables();
            CurrentVariable = newWrapper;
            this.IsModified = true;
        }
        #endregion Methods

        #region Properties

        public override SettingConverter.ConversionTemplate Template
        {
            get
            {
                return base.Template;
            }
            set
            {
                base.Template = value;
                // A null template leaves the previous Variables and view in place. A non-null one
                // rebuilds the wrappers and gets a new default view with no filter, while
                // NameText, ValueText and NotesText keep their values.
                if (value != null)
                {
                    var variables = Mapper.Map<List<VariableWrapper>>(Template.Variables);
                    this.Variables = new ObservableCollection<VariableWrapper>(variables);
                    var view = CollectionViewSource.GetDefaultView(this.Variables);
                    this.VariablesView = view;
                }
            }
        }

        /// <summary>
        /// Variables for binding in the variable mapping view.
        /// </summary>
        public ObservableCollection<VariableWrapper> Variables
        {
            get
            {
                return _variables;
            }
            set
            {
                _variables = value;
                OnPropertyChanged("Variables");
            }
        }

        public ICollectionView VariablesView
        {
            get
            {
                return _variablesView;
            }
            set
            {
                _variablesView = value;
                OnPropertyChanged(nameof(VariablesView));
            }
        }

        /// <summary>
        /// An item passes only when each non-blank text is contained in its field, ignoring case,
        /// with a blank text passing that field. For example, NameText "spd" alone keeps "MaxSpd"
        /// and hides "Torque". Items that are not wrappers always pass.
        /// </summary>
        public bool VariablesCollectionFilter(object item)
        {
            if (item is VariableWrapper variable)
            {
                var nameCheck = true;
                if (!string.IsNullOrWhiteSpace(NameText))
                {
                    nameCheck = variable.Name.IndexOf(NameText, StringComparison.InvariantCultureIgnoreCase) >= 0;
                }
                var valueCheck = true;
                if (!string.IsNullOrWhiteSpace(ValueText))
                {
                    valueCheck = variable.ValueString.IndexOf(ValueText, StringComparison.InvariantCultureIgnoreCase) >= 0;
                }
                var notesCheck = true;
                if (!string.IsNullOrWhiteSpace(NotesText))
                {
                    notesCheck = variable.Notes.IndexOf(NotesText, StringComparison.InvariantCultureIgnoreCase) >= 0;
                }
                return nameCheck && valueCheck && notesCheck;
            }
            return true;
        }

        /// <summary>
        /// Returns false on Cancel and leaves the filter in place. Any other answer clears the
        /// filter and returns true. The filter texts are kept, so the next text command applies the
        /// filter again.
        /// </summary>
        public bool AskDisableFiltering()
        {
            var messageOptions = this.MessageBoxService.GetDefaultOptions();
            messageOptions.ActionOption = ActionOption.YesCancel;
            messageOptions.ActionType = ActionType.Question;
            messageOptions.Content = this.ResourceService.Get("QuestionDisableFilter");
            messageOptions.Title = this.ResourceService.Get("LabelQuestion");
            var result = this.MessageBoxService.Show(messageOptions);
            if (result == ActionResult.Cancel)
            {
                return false;
            }
            this.VariablesView.Filter = null;
            return true;
        }

        #region Current

        public VariableWrapper CurrentVariable
        {
            get
            {
                return _currentVariable;
            }
            set
            {
                // When the same wrapper is assigned again, it is first set to null with a
                // notification and then restored. Bound controls therefore see a real change and
                // reselect the item.
                if (_currentVariable == value)
                {
                    _currentVariable = null;
                    OnPropertyChanged(nameof(CurrentVariable));
                }
                _currentVariable = value;
                OnPropertyChanged(nameof(CurrentVariable));
            }
        }

        #endregion Current

        public ICommand AddVariableCommand { get; set; }

        public ICommand RemoveVariableCommand { get; set; }

        public ICommand NameTextCommand { get; set; }
        public ICommand ValueTextCommand { get; set; }
        public ICommand NotesTextCommand { get; set; }

        public string NameText
        {
            get
            {
                return _nameText;
            }
            set
            {
                _nameText = value;
                OnPropertyChanged(nameof(NameText));
            }
        }

        public string ValueText
        {
            get
            {
                return _valueText;
            }
            set
            {
                _valueText = value;
                OnPropertyChanged(nameof(ValueText));
            }
        }

        public string NotesText
        {
            get
            {
                return _notesText;
            }
            set
            {
                _notesText = value;
                OnPropertyChanged(nameof(NotesText));
            }
        }
        public ICommand UpdatedCommand { get; set; }

        public ICommand MoveUpCommand { get; set; }

        public ICommand MoveDownCommand { get; set; }

        public ICommand CopyCommand { get; set; }

        public ICommand RestoreValueCommand { get; set; }
        public ICommand EditValueCommand { get; set; }

        public ICommand ValidateNameCommand { get; set; }

        #endregion Properties
    }
}
