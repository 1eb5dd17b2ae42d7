/*
 * Backs the screen where a conversion template's setting rule sets and their rule subsets are
 * edited, filtered and reordered. Assigning Template fills RuleSets and selects the first rule
 * set. Selecting a rule set copies its subsets into RuleSubsetIteration, selects the first subset
 * and resolves an editor view model for that subset from the Unity container. A CollectionChanged
 * handler writes changes to the subset list back into the selected rule set, and edits set
 * IsModified. SetFilter gathers the filter texts from the view into a SettingsFilterModel and
 * applies it to both collection views and to the subset editor. The add, remove and move commands
 * do not run while a filter is set; they offer to clear it instead.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO.Compression;
using System.Linq;
using System.Windows.Data;
using System.Windows.Input;
using Lorvenia.Data;
using Lorvenia.Data.Extensions;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Interface.Enums;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Interface.Views;
using Lorvenia.MVVM.Utils;
using Lorvenia.MVVM.ViewModels.Base;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.SettingFiles;
using AutoMapper;
using Converter = Lorvenia.SettingConverter.Converter;
using GenericGroup = Lorvenia.Data.DeviceModels.GenericGroup;
using GenericParameter = Lorvenia.Data.DeviceModels.GenericParameter;
using Unity;
using Lorvenia.MVVM.ViewModels.CollectionFilters;

namespace Lorvenia.MVVM.ViewModels
{
    /// <summary>
    /// View model for mapping settings. It keeps a list of rule sets, each holding ordered rule
    /// subsets, and tracks one selected rule set and one selected subset, each with its own
    /// collection view.
    /// </summary>
    public class SettingsMappingViewModel : MappingViewModelBase, ISettingsMappingViewModel
    {
        /// <summary>
        /// Filter that was last applied. SetFilter replaces it, and each new subset editor receives
        /// it so the editor shows the same filtering as the lists here.
        /// </summary>
        private SettingsFilterModel _filter;
        private SettingRuleSet _currentSettingSelected;
        private string _textAffected;
        private string _notesFilterText;
        /// <summary>
        /// This flag, _mappingAvailable and _mappingBlocked act as a three-way state. Setting any
        /// one of them to true through its property clears the other two.
        /// </summary>
        private bool _loadingConversionTemplate;
        private bool _mappingAvailable;
        private bool _mappingBlocked;
        private string _settingFileTypeText;
        private bool _isFileSigned;
        private string _settingRuleHitPolicyText;
        private SettingRuleSubset _currentRuleSubset;
        /// <summary>
        /// Backing list that the add, remove, move and copy handlers change directly. The RuleSets
        /// getter only hands out copies, so changes made to those copies are not kept.
        /// </summary>
        private ObservableCollection<SettingRuleSet> _ruleSets;
        /// <summary>
        /// Working copy of the selected rule set's subsets. The view binds to it, and the
        /// CollectionChanged handler hooked up in its setter copies it back into the rule set.
        /// </summary>
        private ObservableCollection<SettingRuleSubset> _ruleSubsetIteration;
        private ISettingRuleEditorViewModel _currentSubsetViewModel;
        private string _textDescription;

        public ICommand AddSettingCommand { get; set; }
        public ICommand RemoveSettingCommand { get; set; }
        public ICommand MoveUpSettingCommand { get; set; }
        public ICommand MoveDownSettingCommand { get; set; }

        public ICommand AddRuleSubsetCommand { get; set; }
        public ICommand RemoveRuleSubsetCommand { get; set; }
        public ICommand MoveUpRuleSubsetCommand { get; set; }
        public ICommand MoveDownRuleSubsetCommand { get; set; }
        public ICommand CopyRulesetCommand { get; set; }
        public ICommand CopyRuleSubsetCommand { get; set; }
        public ICommand EditRulesetCommand { get; set; }

        public ICommand AffectedSettingFilterCommand { get; set; }
        public ICommand NotesFilterCommand { get; set; }
        public ICommand SettingFileTypeTextCommand { get; set; }
        public ICommand DescriptionTextCommand { get; set; }
        public ICommand SettingRuleHitPolicyTextCommand { get; set; }

        public ICommand OkProceedCommand { get; set; }
        public ICommand SettingChangedCommand { get; set; }
        public ICommand SettingSubsetChangedCommand { get; set; }

        public ICommand DescriptionChangedCommand { get; set; }
        public DelegateCommand UpdatedCommand { get; set; }

        /// <summary>
        /// File type that replaces Output and Variable when a setting chosen in the settings dialog
        /// becomes a rule set id.
        /// </summary>
        public SettingFileType DefaultSettingP5FileType { get; } = SettingFileType.Default;

        /// <summary>
        /// Wires each command to its handler. The generic commands receive the filter or
        /// description text from the view. The screen starts with an empty rule set list and with
        /// mapping blocked.
        /// </summary>
        public SettingsMappingViewModel(IMessageBoxService messageBoxService, ISettingsService settingsService, IWindowService windowService, IResourceService resourceService, ILoggingService loggingService, IUnityContainer unityContainer, IMapper mapper) : base(
            messageBoxService, settingsService, windowService, resourceService, loggingService, unityContainer, mapper)
        {
            AddSettingCommand = new DelegateCommand(AddSettingCommandHandler);
            RemoveSettingCommand = new DelegateCommand(RemoveSettingCommandHandler);
            MoveUpSettingCommand = new DelegateCommand(MoveUpSettingCommandHandler);
            MoveDownSettingCommand = new DelegateCommand(MoveDownSettingCommandHandler);

            AddRuleSubsetCommand = new DelegateCommand(AddRuleSetCommandAction);
            RemoveRuleSubsetCommand = new DelegateCommand(RemoveRuleSetCommandAction);
            MoveUpRuleSubsetCommand = new DelegateCommand(MoveUpRuleSubsetCommandAction);
            MoveDownRuleSubsetCommand = new DelegateCommand(MoveDownRuleSubsetCommandAction);

            AffectedSettingFilterCommand = new DelegateCommand<string>(AffectedSettingFilterCommandHandler);
            SettingFileTypeTextCommand = new DelegateCommand<string>(SettingFileTypeTextHandler);
            DescriptionTextCommand = new DelegateCommand<string>(DescriptionTextCommandAction);

            OkProceedCommand = new DelegateCommand(ProceedMappingHandler);

            SettingRuleHitPolicyTextCommand = new DelegateCommand<string>(SettingRuleHitPolicyTextHandler);
            EditRulesetCommand = new DelegateCommand(EditRulesetCommandAction);
            CopyRulesetCommand = new DelegateCommand(CopyRulesetCommandAction);
            CopyRuleSubsetCommand = new DelegateCommand(CopyRuleSubsetCommandAction);

            NotesFilterCommand = new DelegateCommand<string>(NotesFilterCommandHandler);
            DescriptionChangedCommand = new DelegateCommand(DescriptionChangedAction);
            // Lets the view flag the document as changed without any other effect.
            UpdatedCommand = new DelegateCommand(() => IsModified = true);
            // The RuleSets setter also creates the default collection view, so
            // RulesetsCollectionView exists before any filter is applied.
            RuleSets = new ObservableCollection<SettingRuleSet>();
            // Through the MappingBlocked setter this also clears LoadingConversionTemplate and
            // MappingAvailable.
            MappingBlocked = true;
            _filter = new SettingsFilterModel();
        }

        /// <summary>
        /// After a subset description is edited, any subset left with a blank description gets its
        /// numbered default name back. This needs a selected rule set.
        /// </summary>
        private void DescriptionChangedAction()
        {
            SetDefaultRulesetNumbers(CurrentSettingSelected.RuleSubsets);
        }

        /// <summary>
        /// Default views over the rule set list and the subset list. Their Filter property is how
        /// the handlers below tell whether filtering is active.
        /// </summary>
        public ICollectionView RulesetsCollectionView { get; set; }
        public ICollectionView RuleSubsetsCollectionView { get; set; }

        /// <summary>
        /// Reopens the settings dialog, preset to the selected rule set's setting, and rebinds the
        /// rule set to whatever setting the user picks. The subsets are left unchanged.
        /// </summary>
        private void EditRulesetCommandAction()
        {
            // Refreshes the template's variables before they are mapped, so the dialog lists the
            // current ones.
            Template.RefreshVariables();
            var opts = new SettingsViewOptions()
            {
                Mode = SettingsViewMode.SettingsAndVariables,
                DisplayFullName = CurrentSettingSelected.FullName,
                Id = CurrentSettingSelected.Id.ItemFullName,
                Property = CurrentSettingSelected.Id.ItemProperty,
                CustomTitle = ResourceService.Get("EditSetting"),
                VariablesGroup = Mapper.Map<List<GenericGroup>>(Template.Root.Groups)
            };
            var settingsDialog = WindowService.ShowDialog<ISettingsView, ISettingsViewModel>(SourceGroups, P5Tabs, SettingFile, P5File, opts);
            if (!settingsDialog.Canceled)
            {
                var gp = settingsDialog.ReturnValue as GenericParameter;
                // The dialog returns the file type as text, and it must match a SettingFileType
                // name for the parse to succeed.
                var filetype = (SettingFileType)Enum.Parse(typeof(SettingFileType), gp.IdSettingFileType);
                if (filetype.IsOneOf(SettingFileType.Output, SettingFileType.Variable))
                {
                    filetype = DefaultSettingP5FileType;
                }
                var id = new ItemId(filetype, gp.IdSettingFullName, gp.IdSettingName, gp.IdSettingProperty);
                // The prefix follows the source chosen in the dialog: the input file, the P5 file,
                // or the template itself when neither is selected.
                string prefix = string.Empty;
                if (settingsDialog.IsInputSelected)
                {
                    prefix = SettingFile.FilePrefix;
                }
                else if (settingsDialog.IsP5Selected)
                {
                    prefix = P5File.FilePrefix;
                }
                else
                {
                    prefix = Template.FilePrefix;

                }
                CurrentSettingSelected.Id = id;
                // Without a file manager, a new Setting is built from the id and display name.
                // With one, the setting is looked up by id instead, and the prefix is not used.
                CurrentSettingSelected.Setting = CurrentSettingSelected?.FileManager == null ? new Setting(id, prefix, gp.FullDisplayName, true) : CurrentSettingSelected.Setting = CurrentSettingSelected.FileManager.GetSetting(id);
                CurrentSettingSelected.FullName = CurrentSettingSelected.Setting.FullDisplayName;
                IsModified = true;
                // Refreshes the view so the list shows the new full name, because changing the
                // property does not re-sort or re-filter the view.
                RulesetsCollectionView?.Refresh();
            }
        }

        /// <summary>
        /// Stores the description filter text and applies the filter again straight away. The
        /// description filter also counts as a change to the document.
        /// </summary>
        private void DescriptionTextCommandAction(string text)
        {
            TextDescription = text;
            SetFilter(_filter);
            IsModified = true;
        }

        /// <summary>
        /// The copy is a mapped object placed right after the original and then selected. If no
        /// subset is selected, nothing is copied.
        /// </summary>
        private void CopyRuleSubsetCommandAction()
        {
            if (CurrentRuleSubset == null) return;
            var newRoleSubSet = Mapper.Map<SettingRuleSubset>(CurrentRuleSubset);

            var index = RuleSubsetIteration.IndexOf(CurrentRuleSubset);
            RuleSubsetIteration.Insert(index + 1, newRoleSubSet);

            OnPropertyChanged(nameof(RuleSubsetIteration));

            CurrentRuleSubset = newRoleSubSet;
            IsModified = true;
        }

        private void CopyRulesetCommandAction()
        {
            // The copy goes right after the selected rule set and then becomes the selection. If
            // the selection is not in the list, IndexOf returns -1, so the copy is inserted at
            // index 0.
            if (CurrentSettingSelected == null) return;
            var newRuleset = Mapper.Map<SettingRuleSet>(CurrentSettingSelected);
            // Searching the copy that RuleSets returns finds the same index as searching
            // _ruleSets, because both hold the same references.
            var index = RuleSets.IndexOf(CurrentSettingSelected) + 1;
            _ruleSets.Insert(index, newRuleset);

            OnPropertyChanged(nameof(RuleSets));

            // Selecting the copy rebuilds RuleSubsetIteration and the subset editor from the
            // copy's own subsets.
            CurrentSettingSelected = newRuleset;
            IsModified = true;
        }

        /// <summary>
        /// Moves the selected subset one place toward the end. For example, with five subsets,
        /// index 2 moves to 3, and a subset at index 4 stays where it is.
        /// </summary>
        private void MoveDownRuleSubsetCommandAction()
        {
            if (RulesetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }

            var indexRuleSubSet = _ruleSubsetIteration.IndexOf(CurrentRuleSubset);
            if (indexRuleSubSet >= 0 && indexRuleSubSet < _ruleSubsetIteration.Count - 1)
            {
                var newIndex = indexRuleSubSet + 1;
                // Move raises CollectionChanged, which rewrites the selected rule set's
                // RuleSubsets in the new order.
                _ruleSubsetIteration.Move(indexRuleSubSet, newIndex);
                IsModified = true;
                // Assigning the same subset again makes the setter raise a change with null and
                // then with the subset, and it also builds a new editor. This makes the view
                // select the moved item again.
                CurrentRuleSubset = CurrentRuleSubset;
                OnPropertyChanged(nameof(RuleSubsetIteration));
            }
        }

        /// <summary>
        /// Moves the selected subset one place toward the start. Index 0, or -1 when nothing is
        /// selected, is left as it is.
        /// </summary>
        private void MoveUpRuleSubsetCommandAction()
        {
            if (RuleSubsetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }

            var indexRuleSubSet = _ruleSubsetIteration.IndexOf(CurrentRuleSubset);
            if (indexRuleSubSet > 0)
            {
                var newIndex = indexRuleSubSet - 1;
                _ruleSubsetIteration.Move(indexRuleSubSet, newIndex);
                IsModified = true;
                CurrentRuleSubset = CurrentRuleSubset;
                OnPropertyChanged(nameof(RuleSets));
            }
        }

        /// <summary>
        /// Resolves a new editor for one subset and gives it the same file, tab, group and template
        /// context that this view model holds. The file manager comes from Converter only when
        /// Converter is a Converter instance; otherwise it is null.
        /// </summary>
        private ISettingRuleEditorViewModel BuildRuleSubsetViewModel(SettingRuleSubset ruleTable)
        {
            var converter = Converter as Converter;
            var settingRuleEditorViewModel = UnityContainer.Resolve<ISettingRuleEditorViewModel>();
            settingRuleEditorViewModel.SettingFile = SettingFile;
            settingRuleEditorViewModel.P5File = P5File;
            settingRuleEditorViewModel.SourceGroups = SourceGroups;
            settingRuleEditorViewModel.P5Tabs = P5Tabs;
            settingRuleEditorViewModel.Template = Template;
            settingRuleEditorViewModel.Current = ruleTable;
            settingRuleEditorViewModel.SettingFileManager = converter?.FileManager;

            // The editor starts with the filter that is active here, so its rule list matches the
            // filtered subset list.
            settingRuleEditorViewModel.SetFilter(_filter);
            // When the editor asks to drop filtering, all filters here are cleared, without
            // reading the local filter texts again.
            settingRuleEditorViewModel.DisableFiltering = () =>
                                                        {
                                                            this.SetFilter(null, true);
                                                        };
            return settingRuleEditorViewModel;
        }

        /// <summary>
        /// Editor for the selected subset. The CurrentRuleSubset setter replaces it each time the
        /// selection changes.
        /// </summary>
        public ISettingRuleEditorViewModel CurrentSubsetViewModel
        {
            get { return _currentSubsetViewModel; }
            set
            {
                _currentSubsetViewModel = value;
                if (value != null)
                {
                    // Sends the editor's modified state into IsModified, so rule edits inside the
                    // editor mark this document as changed.
                    _currentSubsetViewModel.SetModifiedState = modified => IsModified = modified;
                }

                OnPropertyChanged(nameof(CurrentSubsetViewModel));
            }
        }

        /// <summary>
        /// Gives each subset with a blank description a default name, built from
        /// DefaultRulesubsetPattern and its 1-based position. For example, a blank third subset
        /// gets the pattern formatted with 3. Descriptions that are already set are left unchanged.
        /// </summary>
        private void SetDefaultRulesetNumbers(IList<SettingRuleSubset> list)
        {
            for (var i = 0; i < list.Count; i++)
            {
                var item = list[i];
                if (string.IsNullOrEmpty(item.Description))
                {
                    item.Description = string.Format(DefaultRulesubsetPattern, i + 1);
                }
            }
        }

        /// <summary>
        /// Replacing the list also replaces RuleSubsetsCollectionView. The new view keeps the
        /// filter of the old view, so filtering survives a change of rule set.
        /// </summary>
        public ObservableCollection<SettingRuleSubset> RuleSubsetIteration
        {
            get { return _ruleSubsetIteration; }
            set
            {
                _ruleSubsetIteration = value;
                if (value != null)
                {
                    var view = CollectionViewSource.GetDefaultView(value);
                    view.Filter = RuleSubsetsCollectionView?.Filter;
                    RuleSubsetsCollectionView = view;

                    // Each change, whether add, remove or move, clears the selected rule set's
                    // RuleSubsets and refills it from this list. The order here therefore becomes
                    // the rule set's order. The handler reads CurrentSettingSelected when it runs,
                    // not when it is attached.
                    value.CollectionChanged += (sender, args) =>
                    {
                        CurrentSettingSelected.RuleSubsets.Clear();
                        CurrentSettingSelected.RuleSubsets.AddRange(value.ToList());
                    };
                }
                else
                {
                    // With no list there is no subset view. SetFilter depends on this view
                    // existing, so callers pass an empty list instead of null.
                    RuleSubsetsCollectionView = null;
                }
                OnPropertyChanged(nameof(RuleSubsetsCollectionView));
            }
        }

        /// <summary>
        /// Selecting a subset builds a new editor for it, and clearing the selection clears the
        /// editor.
        /// </summary>
        public SettingRuleSubset CurrentRuleSubset
        {
            get { return _currentRuleSubset; }
            set
            {
                // If the value is the one already selected, the selection is first set to null and
                // reported. Then the normal path reports the value again, which forces the view to
                // refresh its selection.
                if (_currentRuleSubset == value)
                {
                    _currentRuleSubset = null;
                    OnPropertyChanged(nameof(CurrentRuleSubset));
                }

                _currentRuleSubset = value;
                if (value != null)
                {
                    var viewModel = BuildRuleSubsetViewModel(value);
                    CurrentSubsetViewModel = viewModel;
                }
                else
                {
                    CurrentSubsetViewModel = null;
                }

                OnPropertyChanged(nameof(CurrentRuleSubset));
            }
        }

        /// <summary>
        /// Returns a List copy of the rule sets, taken at the moment of the call.
        /// </summary>
        public object GetSettingRuleSets()
        {
            return RuleSets.ToList();
        }

        /// <summary>
        /// Only clears the signed flag; nothing else happens when the user goes ahead.
        /// </summary>
        private void ProceedMappingHandler()
        {
            IsFileSigned = false;
        }

        public string SettingFileTypeText
        {
            get { return _settingFileTypeText; }
            set
            {
                _settingFileTypeText = value;
                OnPropertyChanged(nameof(SettingFileTypeText));
            }
        }

        public string SettingRuleHitPolicyText
        {
            get { return _settingRuleHitPolicyText; }
            set
            {
                _settingRuleHitPolicyText = value;
                OnPropertyChanged(nameof(SettingRuleHitPolicyText));
            }
        }

        public string TextDescription
        {
            get { return _textDescription; }
            set
            {
                _textDescription = value;
                OnPropertyChanged(nameof(TextDescription));
            }
        }

        public string TextAffected
        {
            get { return _textAffected; }
            set
            {
                _textAffected = value;
                OnPropertyChanged(nameof(TextAffected));
            }
        }

        public string NotesFilterText
        {
            get { return _notesFilterText; }
            set
            {
                _notesFilterText = value;
                OnPropertyChanged(nameof(NotesFilterText));
            }
        }

        /// <summary>
        /// Writes the backing field without raising PropertyChanged, because the text comes from
        /// the view. SetFilter then reads it back through the property.
        /// </summary>
        private void SettingFileTypeTextHandler(string filterText)
        {
            _settingFileTypeText = filterText;
            SetFilter(_filter);
        }

        private void SettingRuleHitPolicyTextHandler(string filterText)
        {
            _settingRuleHitPolicyText = filterText;
            SetFilter(_filter);
        }

        /// <summary>
        /// Setting this to true clears MappingBlocked and MappingAvailable. Setting it to false
        /// changes nothing else.
        /// </summary>
        public bool LoadingConversionTemplate
        {
            get { return _loadingConversionTemplate; }
            set
            {
                _loadingConversionTemplate = value;
                OnPropertyChanged(nameof(LoadingConversionTemplate));
                if (value == true)
                {
                    MappingBlocked = false;
                    MappingAvailable = false;
                }
            }
        }

        public bool IsFileSigned
        {
            get { return _isFileSigned; }
            set
            {
                _isFileSigned = value;
                OnPropertyChanged(nameof(IsFileSigned));
            }
        }

        /// <summary>
        /// Setting this to true clears LoadingConversionTemplate and MappingAvailable. The cascade
        /// stops there, because those setters only act when they receive true.
        /// </summary>
        public bool MappingBlocked
        {
            get { return _mappingBlocked; }
            set
            {
                _mappingBlocked = value;
                OnPropertyChanged(nameof(MappingBlocked));
                if (value == true)
                {
                    LoadingConversionTemplate = false;
                    MappingAvailable = false;
                }
            }
        }

        /// <summary>
        /// A new template replaces the rule set list with a copy of its SettingRuleSets and selects
        /// the first entry. If the template has no rule sets, the previous selection stays.
        /// </summary>
        public override ConversionTemplate Template
        {
            get { return base.Template; }
            set
            {
                base.Template = value;
                RuleSets = new ObservableCollection<SettingRuleSet>(value.SettingRuleSets);
                if (RuleSets.Any())
                {
                    CurrentSettingSelected = RuleSets.First();
                }
            }
        }

        /// <summary>
        /// Setting this to true clears LoadingConversionTemplate and MappingBlocked.
        /// </summary>
        public bool MappingAvailable
        {
            get { return _mappingAvailable; }
            set
            {
                _mappingAvailable = value;
                OnPropertyChanged(nameof(MappingAvailable));
                if (value == true)
                {
                    LoadingConversionTemplate = false;
                    MappingBlocked = false;
                }
            }
        }

        private void NotesFilterCommandHandler(string text)
        {
            _notesFilterText = text;
            SetFilter(_filter);
        }

        private void AffectedSettingFilterCommandHandler(string filterText)
        {
            _textAffected = filterText;
            SetFilter(_filter);
        }

        /// <summary>
        /// Asks for confirmation and then removes the selected subset. It is removed from both the
        /// rule set and the working list, and the second removal also resyncs the rule set through
        /// CollectionChanged.
        /// </summary>
        private void RemoveRuleSetCommandAction()
        {
            if (RuleSubsetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }

            // The Yes/No question uses the shared "RUSure" text. Any answer other than Yes leaves
            // the subsets unchanged.
            var options = MessageBoxService.GetDefaultOptions();
            options.ActionOption = ActionOption.YesNo;
            options.ActionType = ActionType.Question;
            options.Content = ResourceService.Get("RUSure");
            options.Title = ResourceService.Get("LabelQuestion");
            var result = MessageBoxService.Show(options);
            if (result == ActionResult.Yes)
            {
                CurrentSettingSelected.RuleSubsets.Remove(CurrentRuleSubset);
                RuleSubsetIteration.Remove(CurrentRuleSubset);
                OnPropertyChanged(nameof(RuleSubsetIteration));
                IsModified = true;
            }
        }

        /// <summary>
        /// Appends a default subset with one default rule to the selected rule set, numbers it,
        /// selects it, and opens it in an editor.
        /// </summary>
        private void AddRuleSetCommandAction()
        {
            if (RuleSubsetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }
            if (CurrentSettingSelected == null) return;

            var newSettingRuleSet = DefaultObject.SettingRuleSubset;

            newSettingRuleSet.Rules.Add(DefaultObject.SettingRule);
            var ruleSetViewModel = BuildRuleSubsetViewModel(newSettingRuleSet);

            // Adding to the working list right after this also raises CollectionChanged, which
            // clears and refills RuleSubsets from the list. The subset therefore appears only
            // once.
            CurrentSettingSelected.RuleSubsets.Add(newSettingRuleSet);
            RuleSubsetIteration.Add(newSettingRuleSet);
            SetDefaultRulesetNumbers(RuleSubsetIteration);
            OnPropertyChanged(nameof(RuleSubsetIteration));
            // The setter builds its own editor, and the next line replaces it with the editor that
            // was built above.
            CurrentRuleSubset = newSettingRuleSet;
            CurrentSubsetViewModel = ruleSetViewModel;
            IsModified = true;
        }

        private void MoveDownSettingCommandHandler()
        {
            if (RulesetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }

            var indexSettingSelected = _ruleSets.IndexOf(CurrentSettingSelected);
            // A selection missing from the list gives -1, and nothing is moved.
            if (indexSettingSelected >= 0 && indexSettingSelected < _ruleSets.Count - 1)
            {
                var newIndex = indexSettingSelected + 1;
                _ruleSets.Move(indexSettingSelected, newIndex);
                IsModified = true;
                // Reassigning the same rule set resets the selection and rebuilds the subset list
                // and editor. As a result, the first subset of the moved rule set is selected.
                CurrentSettingSelected = CurrentSettingSelected;
                OnPropertyChanged(nameof(RuleSets));
            }
        }

        /// <summary>
        /// Moves the selected rule set one place toward the start. The first entry, or a missing
        /// selection (-1), is not moved.
        /// </summary>
        private void MoveUpSettingCommandHandler()
        {
            if (RulesetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }

            var indexSettingSelected = _ruleSets.IndexOf(CurrentSettingSelected);
            if (indexSettingSelected > 0)
            {
                var newIndex = indexSettingSelected - 1;
                _ruleSets.Move(indexSettingSelected, newIndex);
                IsModified = true;
                CurrentSettingSelected = CurrentSettingSelected;
                OnPropertyChanged(nameof(RuleSets));
            }
        }

        /// <summary>
        /// Asks for confirmation and then removes the selected rule set from the backing list. The
        /// selection is not changed here.
        /// </summary>
        private void RemoveSettingCommandHandler()
        {
            if (RulesetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }

            var options = MessageBoxService.GetDefaultOptions();
            options.ActionOption = ActionOption.YesNo;
            options.ActionType = ActionType.Question;
            options.Content = ResourceService.Get("RUSure");
            options.Title = ResourceService.Get("LabelQuestion");
            var result = MessageBoxService.Show(options);
            if (result == ActionResult.Yes)
            {
                _ruleSets.Remove(CurrentSettingSelected);
                OnPropertyChanged(nameof(RuleSets));
                IsModified = true;
            }
        }

        /// <summary>
        /// Selecting a rule set copies its subsets into a new working list, numbers blank
        /// descriptions, and selects the first subset, which may be null. Clearing the selection
        /// leaves an empty working list, so a subset view still exists.
        /// </summary>
        public SettingRuleSet CurrentSettingSelected
        {
            get { return _currentSettingSelected; }
            set
            {
                if (_currentSettingSelected == value)
                {
                    _currentSettingSelected = null;
                    OnPropertyChanged(nameof(CurrentSettingSelected));
                }

                _currentSettingSelected = value;
                if (value != null)
                {
                    var ruleSet = new ObservableCollection<SettingRuleSubset>(value.RuleSubsets);
                    RuleSubsetIteration = ruleSet;
                    SetDefaultRulesetNumbers(RuleSubsetIteration);
                    CurrentRuleSubset = RuleSubsetIteration.FirstOrDefault();
                }
                else
                {
                    RuleSubsetIteration = new ObservableCollection<SettingRuleSubset>();
                }

                OnPropertyChanged(nameof(CurrentSettingSelected));
                OnPropertyChanged(nameof(IsSettingSelected));
                OnPropertyChanged(nameof(IsSelectedWithoutFiltering));
                // The allowed file types depend on the selection, so the view is told to read them
                // again.
                OnPropertyChanged(nameof(CurrentFileTypes));
            }
        }

        /// <summary>
        /// Choices for the file type column. With no selection, every SettingFileType name is
        /// offered. An Output or Input setting offers only its own type, and any other type offers
        /// Output and Default.
        /// </summary>
        public IEnumerable<string> CurrentFileTypes
        {
            get
            {
                if (CurrentSettingSelected == null)
                {
                    return Enum.GetNames(typeof(SettingFileType));
                }

                if (CurrentSettingSelected.Id.ItemSource == SettingFileType.Output)
                {
                    return new[] { SettingFileType.Output.ToString() };
                }
                if (CurrentSettingSelected.Id.ItemSource == SettingFileType.Input)
                {
                    return new[] { SettingFileType.Input.ToString() };
                }

                return new[] { SettingFileType.Output.ToString(), SettingFileType.Default.ToString() };
            }
        }

        public IEnumerable<string> RuleHitPolicyValues => Enum.GetNames(typeof(RuleHitPolicy));


        public bool IsSettingSelected => CurrentSettingSelected != null;

        public ObservableCollection<SettingRuleSet> RuleSets
        {
            get
            {
                if (_ruleSets == null)
                {
                    return null;
                }
                // Each read returns a new collection holding the same rule set objects. Adding to
                // it, removing from it, or subscribing to its changes does not affect the stored
                // list.
                return new ObservableCollection<SettingRuleSet>(_ruleSets.AsQueryable().ToList());
            }
            set
            {
                _ruleSets = value;

                if (value != null)
                {
                    foreach (var item in value)
                    {
                        // Subsets with blank descriptions in every incoming rule set get numbered
                        // default names before the list is shown.
                        SetDefaultRulesetNumbers(item.RuleSubsets);
                    }
                }

                OnPropertyChanged(nameof(RuleSets));
                var view = CollectionViewSource.GetDefaultView(value);
                // The view created for the new list keeps the filter of the previous view, if
                // there was one.
                view.Filter = RulesetsCollectionView?.Filter;
                RulesetsCollectionView = view;
                OnPropertyChanged(nameof(RulesetsCollectionView));
            }
        }

        /// <summary>
        /// True only when a rule set is selected and both the affected-setting and notes filters
        /// are blank. The description, file type and hit policy filters are not checked here.
        /// </summary>
        public bool IsSelectedWithoutFiltering => CurrentSettingSelected != null && (string.IsNullOrWhiteSpace(_textAffected) && string.IsNullOrWhiteSpace(_notesFilterText));

        public dynamic RuleSelected { get; set; }

        /// <summary>
        /// Lets the user pick a setting in the dialog, creates a rule set for it with the default
        /// hit policy, selects it, and gives it one default subset.
        /// </summary>
        private void AddSettingCommandHandler()
        {

            if (RulesetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }

            Template.RefreshVariables();
            var groups = Mapper.Map<List<GenericGroup>>(Template.Root.Groups);
            var opts = new SettingsViewOptions()
            {
                Mode = SettingsViewMode.SettingsAndVariables,
                VariablesGroup = groups
            };
            var settingsDialog = WindowService.ShowDialog<ISettingsView, ISettingsViewModel>(SourceGroups, P5Tabs, SettingFile, P5File, opts);
            if (!settingsDialog.Canceled)
            {
                var gp = settingsDialog.ReturnValue as GenericParameter;
                // As when editing, Output and Variable types are replaced by the default file type
                // before the id is built.
                var filetype = (SettingFileType)Enum.Parse(typeof(SettingFileType), gp.IdSettingFileType);
                if (filetype.IsOneOf(SettingFileType.Output, SettingFileType.Variable))
                {
                    filetype = DefaultSettingP5FileType;
                }
                var id = new ItemId(filetype, gp.IdSettingFullName, gp.IdSettingName, gp.IdSettingProperty);
                string prefix = string.Empty;
                if (settingsDialog.IsInputSelected)
                {
                    prefix = SettingFile.FilePrefix;
                }
                else if (settingsDialog.IsP5Selected)
                {
                    prefix = P5File.FilePrefix;
                }
                else
                {
                    prefix = Template.FilePrefix;

                }
                // The display name serves both as the setting's display name and as the rule set's
                // full name. The hit policy starts at the enum's default value.
                var newSettingRuleSet = new SettingRuleSet(id, new Setting(id, prefix, gp.FullDisplayName, true), gp.FullDisplayName, default(RuleHitPolicy), string.Empty, null);
                _ruleSets.Add(newSettingRuleSet);
                OnPropertyChanged(nameof(RuleSets));
                CurrentSettingSelected = newSettingRuleSet;

                // Runs the add-subset command so a new rule set never starts without a subset. It
                // goes through the same filter check and numbering as a manual add.
                AddRuleSetCommandAction();//create new by default

                IsModified = true;

            }
        }

        /// <summary>
        /// Yes/Cancel question about clearing the filter. Cancel returns false and changes nothing;
        /// Yes clears all filtering and returns true. Callers in this class return after asking, so
        /// the user has to run the command again once the filter is cleared.
        /// </summary>
        public bool AskDisableFiltering()
        {
            var options = MessageBoxService.GetDefaultOptions();
            options.ActionOption = ActionOption.YesCancel;
            options.ActionType = ActionType.Question;
            options.Content = ResourceService.Get("QuestionDisableFilter");
            options.Title = ResourceService.Get("LabelQuestion");
            var result = MessageBoxService.Show(options);
            if (result == ActionResult.Cancel)
            {
                return false;
            }
            SetFilter(null, true);
            return true;
        }

        /// <summary>
        /// Makes the given filter the current one, or an empty filter when null is passed. Unless
        /// ignoreLocal is set, the filter is then overwritten with the five text filters held here.
        /// It is then applied to both views and to the open subset editor. Passing null with
        /// ignoreLocal true clears every filter.
        /// </summary>
        public void SetFilter(SettingsFilterModel filter, bool ignoreLocal = false)
        {
            filter = filter ?? new SettingsFilterModel();
            _filter = filter;
            if (!ignoreLocal)
            {
                _filter.Description = TextDescription;
                _filter.FileType = SettingFileTypeText;
                _filter.HitRule = SettingRuleHitPolicyText;
                _filter.Notes = NotesFilterText;
                _filter.AffectedSetting = TextAffected;
            }

            var collectionFilter = new SettingsCollectionFilter(filter);
            // A non-empty filter sets a separate predicate on each view and passes the filter to
            // the subset editor. An empty filter removes both predicates and clears the editor's
            // filter.
            if (!_filter.IsEmpty())
            {
                RulesetsCollectionView.SetFilterSafe(collectionFilter.RulesetsFilter);
                RuleSubsetsCollectionView.SetFilterSafe(collectionFilter.RuleSubsetsFilterLocal);
                CurrentSubsetViewModel?.SetFilter(_filter);
            }
            else
            {
                RulesetsCollectionView.DisableFilterSafe();
                RuleSubsetsCollectionView.DisableFilterSafe();
                CurrentSubsetViewModel?.SetFilter(null);
            }
            // If no rule set or subset is selected after filtering, the first visible item in each
            // view is selected, when there is one.
            if (CurrentSettingSelected == null)
            {
                CurrentSettingSelected = RulesetsCollectionView.FirstOrDefault<SettingRuleSet>();
            }

            if (CurrentRuleSubset == null)
            {
                CurrentRuleSubset = RuleSubsetsCollectionView.FirstOrDefault<SettingRuleSubset>();
            }
        }
    }
}
