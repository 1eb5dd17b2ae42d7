/*
 * Edits the matrix rule sets of a conversion template: an ordered list of rule sets, each holding
 * an ordered list of rule subsets, with an editor view model for the selected subset. Setting
 * Template copies the rule sets into MatrixRuleSets and selects the first one. Selecting a rule
 * set rebuilds MatrixRuleSubsetIteration from its RuleSubsets, and that collection writes every
 * change back to the set. Selecting a subset resolves a matrix rule editor from the Unity
 * container and gives it the shared file context. SetFilter drives two collection views and the
 * editor; the commands that move, add or remove entries stop while a view is filtered and ask the
 * user to drop the filter.
 */
using Lorvenia.Data.Extensions;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Interface.Enums;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Utils;
using Lorvenia.MVVM.ViewModels.Base;
using Lorvenia.MVVM.ViewModels.CollectionFilters;
using Lorvenia.MVVM.ViewModels.Startup;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.SettingFiles.Matrices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Data;
using System.Windows.Input;
using AutoMapper;
using Unity;

namespace Lorvenia.MVVM.ViewModels
{
    public class MatrixMappingViewModel : MappingViewModelBase, IMatrixMappingViewModel
    {
        #region Private Fields

        /// <summary>
        /// Starts empty and is replaced by the MatrixRuleSets setter; the move and remove actions
        /// work on this field directly.
        /// </summary>
        private ObservableCollection<MatrixRuleSet> _matrixRuleSets = new ObservableCollection<MatrixRuleSet>();
        private IList<Matrix> _sourceMatrices;
        private IList<Matrix> _p5Matrices;
        private MatrixRuleSet _currentAvailableMatrix;
        private IMatrixRuleEditorViewModel _currentSubsetViewModel;
        private MatrixRuleSubset _currentMatrixRuleSubset;
        /// <summary>
        /// Holds the same subset objects as the selected rule set's RuleSubsets, in a separate
        /// collection; its CollectionChanged handler copies its contents back to the rule set.
        /// </summary>
        private ObservableCollection<Lorvenia.SettingConverter.Rules.MatrixRuleSubset> _matrixRuleSubsetIteration;
        /// <summary>
        /// Stays null until SetFilter first runs, and BuildRuleSubsetViewModel passes it to each
        /// editor as it is.
        /// </summary>
        private MatricesFilterModel _filterModel;
        /// <summary>
        /// Kept apart from the filter model and copied into it by SetFilter unless ignoreLocal is
        /// true.
        /// </summary>
        private string _descriptionText;

        #endregion Private Fields

        #region Commands

        public ICommand PickMatrixCommand { get; set; }
        public ICommand RemoveMatrixCommand { get; set; }
        public ICommand MoveUpMatrixCommand { get; set; }
        public ICommand MoveDownMatrixCommand { get; set; }
        public ICommand AddRuleSubsetCommand { get; set; }
        public ICommand RemoveRuleSubsetCommand { get; set; }
        public ICommand MoveUpRuleSubsetCommand { get; set; }
        public ICommand MoveDownRuleSubsetCommand { get; set; }
        public ICommand CopyRuleSubsetCommand { get; set; }
        public ICommand DescriptionTextCommand { get; set; }
        public ICommand DescriptionChangedCommand { get; set; }
        public ICommand UpdatedCommand { get; set; }

        /// <summary>
        /// Gives the names of the RuleHitPolicy enum members, in declaration order, for binding to
        /// a choice list.
        /// </summary>
        public IEnumerable<string> RuleHitPolicyValues => Enum.GetNames(typeof(RuleHitPolicy));

        #endregion Commands

        #region Public Properties

        public string DescriptionText
        {
            get => _descriptionText;
            // Stores and notifies only; the text reaches the filter through
            // DescriptionChangedAction.
            set
            {
                _descriptionText = value;
                OnPropertyChanged(nameof(DescriptionText));
            }
        }

        /// <summary>
        /// Sets the backing field without a change notification, then reapplies the current filter,
        /// which copies this text into the filter's Description; if no filter was set yet,
        /// SetFilter creates an empty one.
        /// </summary>
        private void DescriptionChangedAction(string text)
        {
            _descriptionText = text;
            SetFilter(_filterModel);
        }
        #endregion Public Properties

        #region Public constructors

        public MatrixMappingViewModel(IUnityContainer container, IWindowService windowService, IResourceService resourceService, ISettingsService settingsService, ILoggingService loggingService, IMessageBoxService messageBoxService, IMapper mapper)
            : base(messageBoxService, settingsService, windowService, resourceService, loggingService, container, mapper)
        {
            PickMatrixCommand = new DelegateCommand(PickMatrixAction);
            RemoveMatrixCommand = new DelegateCommand(RemoveMatrixAction);
            MoveUpMatrixCommand = new DelegateCommand(MoveUpMatrixAction);
            MoveDownMatrixCommand = new DelegateCommand(MoveDownMatrixAction);
            AddRuleSubsetCommand = new DelegateCommand(AddRuleSubsetAction);
            RemoveRuleSubsetCommand = new DelegateCommand(RemoveRuleSubsetCommandAction);
            MoveUpRuleSubsetCommand = new DelegateCommand(MoveUpRuleSubsetCommandAction);
            MoveDownRuleSubsetCommand = new DelegateCommand(MoveDownRuleSubsetCommandAction);
            CopyRuleSubsetCommand = new DelegateCommand(CopyRuleSubsetCommandAction);
            DescriptionTextCommand = new DelegateCommand<string>(DescriptionChangedAction);
            DescriptionChangedCommand = new DelegateCommand(() =>
            {
                // Gives a numbered default description to each subset of the selected rule set
                // whose description is empty; existing descriptions stay as they are.
                SetDefaultRulesetNumbers(CurrentAvailableMatrix.RuleSubsets);
            });
            UpdatedCommand = new DelegateCommand(() =>
            {
                // Only marks the template as changed, for edits the view reports without going
                // through another command.
                IsModified = true;
            });
        }
        #endregion Public constructors

        #region Private Methods

        private void CopyRuleSubsetCommandAction()
        {
            // The copy is made through the mapper, so the new subset is a separate object from the
            // selected one. Inserting it straight after the original fires CollectionChanged,
            // which writes it to the set. With nothing selected, nothing is copied.
            if (CurrentMatrixRuleSubset == null) return;
            var x = Mapper.Map<MatrixRuleSubset>(CurrentMatrixRuleSubset);
            // If the selected subset is not in the iteration, IndexOf gives -1 and the copy goes
            // to index 0.
            var idx = MatrixRuleSubsetIteration.IndexOf(CurrentMatrixRuleSubset);
            MatrixRuleSubsetIteration.Insert(idx + 1, x);
            // Selecting the copy builds a new editor for it in place of the original's editor.
            CurrentMatrixRuleSubset = x;
            OnPropertyChanged(nameof(MatrixRuleSubsetIteration));
            IsModified = true;
        }

        private void MoveDownRuleSubsetCommandAction()
        {
            // With a filter active the move does not run on this call, even when the user agrees
            // to drop the filter, so the command has to be given again.
            if (MatrixRuleSubsetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }
            var idx = _matrixRuleSubsetIteration.IndexOf(CurrentMatrixRuleSubset);
            // Skips when nothing is selected or found (idx -1) and for the last entry: with 3
            // subsets, idx 2 fails idx < 2.
            if (idx >= 0 && idx < _matrixRuleSubsetIteration.Count - 1)
            {
                int next = idx + 1;
                // Move fires CollectionChanged, so the new order is also written to the rule set's
                // RuleSubsets.
                _matrixRuleSubsetIteration.Move(idx, next);
                IsModified = true;
                // Assigning the same value makes the setter notify once with null and once with
                // the subset, so the bound selection is shown again after the move, and it also
                // builds a new editor.
                CurrentMatrixRuleSubset = CurrentMatrixRuleSubset;
                OnPropertyChanged(nameof(MatrixRuleSubsetIteration));
            }
        }

        private void MoveUpRuleSubsetCommandAction()
        {
            if (MatrixRuleSubsetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }
            var idx = _matrixRuleSubsetIteration.IndexOf(CurrentMatrixRuleSubset);
            if (idx > 0)
            {
                int prev = idx - 1;
                _matrixRuleSubsetIteration.Move(idx, prev);
                IsModified = true;
                CurrentMatrixRuleSubset = CurrentMatrixRuleSubset;
                OnPropertyChanged(nameof(MatrixRuleSubsetIteration));
            }
        }

        public MatrixRuleSubset CurrentMatrixRuleSubset
        {
            get => _currentMatrixRuleSubset;
            set
            {
                // Re-assigning the current subset first clears it and raises a notification, so
                // bindings see a change even though the value ends up the same.
                if (_currentMatrixRuleSubset == value)
                {
                    _currentMatrixRuleSubset = null;
                    OnPropertyChanged(nameof(CurrentMatrixRuleSubset));
                }
                _currentMatrixRuleSubset = value;
                if (value != null)
                {
                    // Returns null when no rule set is selected, which leaves
                    // CurrentSubsetViewModel empty.
                    var subsetView = BuildRuleSubsetViewModel(value);
                    CurrentSubsetViewModel = subsetView;
                }
                else
                {
                    CurrentSubsetViewModel = null;
                }
                OnPropertyChanged(nameof(CurrentMatrixRuleSubset));
            }
        }

        /// <summary>
        /// Fills only empty descriptions, with DefaultRulesubsetPattern formatted by the 1-based
        /// position: the third entry, at j = 2, gets the pattern with 3. Filled descriptions are
        /// not renumbered after later moves.
        /// </summary>
        private void SetDefaultRulesetNumbers(IList<MatrixRuleSubset> list)
        {
            for (var j = 0; j < list.Count; j++)
            {
                var rule = list[j];
                if (string.IsNullOrEmpty(rule.Description))
                {
                    rule.Description = string.Format(DefaultRulesubsetPattern, j+1);
                }
            }
        }

        public IMatrixRuleEditorViewModel CurrentSubsetViewModel
        {
            get => _currentSubsetViewModel;
            set
            {
                _currentSubsetViewModel = value;
                OnPropertyChanged(nameof(CurrentSubsetViewModel));
                if (value != null)
                {
                    // Lets the editor push its modified state into IsModified, both true and
                    // false.
                    _currentSubsetViewModel.SetModifiedState = (modified) =>
                    {
                        IsModified = modified;
                    };
                }
            }
        }

        public ObservableCollection<MatrixRuleSubset> MatrixRuleSubsetIteration
        {
            get => _matrixRuleSubsetIteration;
            set
            {
                _matrixRuleSubsetIteration = value;
                // Each new collection gets its own default view.
                var cv = CollectionViewSource.GetDefaultView(value);
                // Copies the filter from the previous view, so an active subset filter stays on
                // when another rule set is selected.
                cv.Filter = MatrixRuleSubsetsCollectionView?.Filter;
                MatrixRuleSubsetsCollectionView = cv;
                // The handler reads CurrentAvailableMatrix when the event fires, and replaces
                // RuleSubsets with a new list of the collection's current contents.
                value.CollectionChanged += (sender, args) =>
                {
                    CurrentAvailableMatrix.RuleSubsets = value.ToList();
                };
                OnPropertyChanged(nameof(MatrixRuleSubsetIteration));
                OnPropertyChanged(nameof(MatrixRuleSubsetsCollectionView));
            }
        }

        /// <summary>
        /// Confirms with a Yes/No box first; any answer but Yes leaves the subsets untouched.
        /// </summary>
        private void RemoveRuleSubsetCommandAction()
        {
            if (MatrixRuleSubsetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }
            var options = MessageBoxService.GetDefaultOptions();
            options.ActionOption = ActionOption.YesNo;
            options.ActionType = ActionType.Question;
            options.Content = ResourceService.Get("RUSure");
            options.Title = ResourceService.Get("LabelQuestion");
            if (MessageBoxService.Show(options) == ActionResult.Yes)
            {
                // The next removal fires CollectionChanged, which overwrites RuleSubsets with the
                // iteration's contents again, so both lists end up the same.
                CurrentAvailableMatrix.RuleSubsets.Remove(CurrentMatrixRuleSubset);
                MatrixRuleSubsetIteration.Remove(CurrentMatrixRuleSubset);
                OnPropertyChanged(nameof(MatrixRuleSubsetIteration));
                IsModified = true;
            }
        }

        private void AddRuleSubsetAction()
        {
            if (MatrixRuleSubsetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }
            // With no rule set selected there is no matrix to take inputs and outputs from, so
            // nothing is added.
            if (CurrentAvailableMatrix == null) return;
            var ruleSubset = DefaultObject.MatrixRuleSubset;
            var rule = DefaultObject.MatrixRule;
            var inputs = CurrentAvailableMatrix.Matrix.GetInputs().ToList();
            var outputs = CurrentAvailableMatrix.Matrix.GetOutputs().ToList();
            // FirstOrDefault gives null for a matrix without inputs or outputs; the rule is still
            // created.
            rule.Connection = new MatrixConnection(inputs.FirstOrDefault(), outputs.FirstOrDefault(), MatrixConnectionType.Connected);
            ruleSubset.Rules.Add(rule);
            // Adding fires CollectionChanged, which stores the new subset in the selected rule
            // set.
            MatrixRuleSubsetIteration.Add(ruleSubset);
            // Numbers the new subset by its position: with two subsets already there, it gets the
            // pattern with 3.
            SetDefaultRulesetNumbers(MatrixRuleSubsetIteration);
            OnPropertyChanged(nameof(MatrixRuleSubsetIteration));
            CurrentMatrixRuleSubset = ruleSubset;
            IsModified = true;
        }

        public object GetMatrixRuleSets()
        {
            // Returns a new list of the rule sets in their current order, so later edits here do
            // not change it.
            return MatrixRuleSets.ToList();
        }

        /// <summary>
        /// True only when the view shows as many rule sets as the collection holds, so no filter is
        /// hiding any of them; SetFilter raises its change.
        /// </summary>
        public bool CanMoveMatrices => MatrixRuleSetsCollectionView.Cast<object>().Count() == MatrixRuleSets.Count;

        public bool CanMoveSubsets => MatrixRuleSubsetsCollectionView.Cast<object>().Count() == MatrixRuleSubsetIteration.Count;

        /// <summary>
        /// A null filter becomes a new filter model. AskDisableFiltering and the editor's
        /// DisableFiltering pass ignoreLocal as true, so the local description text is not copied
        /// into that new model.
        /// </summary>
        public void SetFilter(MatricesFilterModel filter, bool ignoreLocal = false)
        {
            if (filter == null)
            {
                filter = new MatricesFilterModel();
            }
            _filterModel = filter;
            if (!ignoreLocal)
            {
                _filterModel.Description = _descriptionText;
            }
            // An empty filter removes the filters from both views; otherwise both views get the
            // filters built from the model. In both cases the model is passed on to the open
            // editor.
            if (filter.IsEmpty())
            {
                MatrixRuleSetsCollectionView.DisableFilterSafe();
                MatrixRuleSubsetsCollectionView.DisableFilterSafe();
                CurrentSubsetViewModel?.SetFilter(filter);
            }
            else
            {
                var f = new MatrixCollectionFilter(filter);
                MatrixRuleSetsCollectionView.SetFilterSafe(f.MatrixRuleSetsFilter);
                MatrixRuleSubsetsCollectionView.SetFilterSafe(f.MatrixRuleSubsetFilter);
                CurrentSubsetViewModel?.SetFilter(filter);
                // Picking a rule set here also selects the first subset of its unfiltered list, so
                // the next step only runs when nothing was selected that way.
                if (CurrentAvailableMatrix == null)
                {
                    CurrentAvailableMatrix = MatrixRuleSetsCollectionView.FirstOrDefault<MatrixRuleSet>();
                }
                if (CurrentMatrixRuleSubset == null)
                {
                    CurrentMatrixRuleSubset = MatrixRuleSubsetsCollectionView.FirstOrDefault<MatrixRuleSubset>();
                }
            }
            OnPropertyChanged(nameof(CanMoveMatrices));
            OnPropertyChanged(nameof(CanMoveSubsets));
        }

        private void MoveUpMatrixAction()
        {
            // Unlike the other guarded actions, this one carries on with the move when the user
            // agrees to drop the filter, and stops only on Cancel.
            if (MatrixRuleSetsCollectionView?.Filter != null && !AskDisableFiltering()) return;

            var idx = _matrixRuleSets.IndexOf(CurrentAvailableMatrix);
            if (idx > 0)
            {
                int prev = idx - 1;
                _matrixRuleSets.Move(idx, prev);
                IsModified = true;
                // Re-selecting the moved set refreshes the selection, and through the setter
                // rebuilds the subset list and selects its first subset.
                CurrentAvailableMatrix = CurrentAvailableMatrix;
                OnPropertyChanged(nameof(MatrixRuleSets));
                OnPropertyChanged(nameof(MatrixRuleSetsCollectionView));
            }
        }

        private void MoveDownMatrixAction()
        {
            if (MatrixRuleSetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }
            var idx = _matrixRuleSets.IndexOf(CurrentAvailableMatrix);
            // Skips when no set is selected (idx -1) and for the last entry, the same bounds as
            // moving a subset down.
            if (idx >= 0 && idx < _matrixRuleSets.Count - 1)
            {
                int next = idx + 1;
                _matrixRuleSets.Move(idx, next);
                IsModified = true;
                CurrentAvailableMatrix = CurrentAvailableMatrix;
                OnPropertyChanged(nameof(MatrixRuleSets));
                OnPropertyChanged(nameof(MatrixRuleSetsCollectionView));
            }
        }


        private void RemoveMatrixAction()
        {
            if (MatrixRuleSetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }
            // Confirms with a Yes/No box first; only Yes removes the selected rule set.
            var options = MessageBoxService.GetDefaultOptions();
            options.ActionOption = ActionOption.YesNo;
            options.ActionType = ActionType.Question;
            options.Content = ResourceService.Get("RUSure");
            options.Title = ResourceService.Get("LabelQuestion");
            if (MessageBoxService.Show(options) == ActionResult.Yes)
            {
                _matrixRuleSets.Remove(CurrentAvailableMatrix);
                OnPropertyChanged(nameof(MatrixRuleSets));
                IsModified = true;
            }
        }

        /// <summary>
        /// Returns false when the user picks Cancel. Any other answer clears the filters on both
        /// views and in the editor, then returns true.
        /// </summary>
        public bool AskDisableFiltering()
        {
            var options = MessageBoxService.GetDefaultOptions();
            options.ActionOption = ActionOption.OkCancel;
            options.ActionType = ActionType.Question;
            options.Content = ResourceService.Get("QuestionDisableFilter");
            options.Title = ResourceService.Get("LabelQuestion");
            if (MessageBoxService.Show(options) == ActionResult.Cancel) return false;
            SetFilter(null, true);
            return true;
        }

        private void PickMatrixAction()
        {
            if (MatrixRuleSetsCollectionView?.Filter != null)
            {
                AskDisableFiltering();
                return;
            }
            var matrixStartup = new MatrixPickerStartup();
            // Gives the picker both matrix lists and the full names of the matrices that already
            // have a rule set, under BusyMatrices.
            matrixStartup.InputMatrices = Mapper.Map<IList<NamedModel>>(SourceMatrices);
            matrixStartup.P5Matrices = Mapper.Map<IList<NamedModel>>(P5Matrices);
            matrixStartup.BusyMatrices = MatrixRuleSets.Select(x => x.FullName).ToList();

            var matrixPicker = WindowService.ShowDialog<IMatrixPickerView, IMatrixPickerViewModel>(matrixStartup);
            if (!matrixPicker.Canceled)
            {
                var matrix = matrixPicker.ReturnValue.Bag as Matrix;
                // A matrix whose item source is Output or Unknown is given Default as its item
                // source before its rule set is built.
                if (matrix.Id.ItemSource.IsOneOf(SettingFileType.Output, SettingFileType.Unknown))
                {
                    matrix.Id.ItemSource = SettingFileType.Default;
                }
                // New rule sets start with the Multi hit policy, an empty string and null for the
                // last constructor arguments.
                var rule = new MatrixRuleSet(matrix.Id, matrix, matrix.FullDisplayName, RuleHitPolicy.Multi, string.Empty, null);
                MatrixRuleSets.Add(rule);
                IsModified = true;
                CurrentAvailableMatrix = rule;
                // Runs after the new set is selected, so the set starts with one default subset.
                AddRuleSubsetAction();
            }
        }

        public override ConversionTemplate Template
        {
            get => base.Template;
            set
            {
                base.Template = value;
                // Copies the template's rule sets into a new collection, so adding, removing or
                // moving sets changes this collection; GetMatrixRuleSets hands out its contents.
                MatrixRuleSets = new ObservableCollection<MatrixRuleSet>(value.MatrixRuleSets);
                if (MatrixRuleSets.Any())
                {
                    // Selecting the first set builds its subset list and the editor for its first
                    // subset.
                    CurrentAvailableMatrix = MatrixRuleSets.First();
                }
                OnPropertyChanged(nameof(MatrixRuleSets));
            }
        }

        /// <summary>
        /// Passed to the matrix picker as the input list.
        /// </summary>
        public IList<Matrix> SourceMatrices
        {
            get => _sourceMatrices;
            set
            {
                _sourceMatrices = value;
                OnPropertyChanged(nameof(SourceMatrices));
            }
        }

        /// <summary>
        /// Passed to the matrix picker as its P5 list.
        /// </summary>
        public IList<Matrix> P5Matrices
        {
            get => _p5Matrices;
            set
            {
                _p5Matrices = value;
                OnPropertyChanged(nameof(P5Matrices));
            }
        }

        public ObservableCollection<MatrixRuleSet> MatrixRuleSets
        {
            get => _matrixRuleSets;
            set
            {
                _matrixRuleSets = value;
                // Numbers the empty subset descriptions of every rule set as soon as the
                // collection is set.
                if (value != null)
                {
                    foreach (var ruleSet in value)
                    {
                        SetDefaultRulesetNumbers(ruleSet.RuleSubsets);
                    }
                }
                // The new view starts without the previous view's filter, unlike the subset view.
                MatrixRuleSetsCollectionView = CollectionViewSource.GetDefaultView(value);
                OnPropertyChanged(nameof(MatrixRuleSets));
                OnPropertyChanged(nameof(MatrixRuleSetsCollectionView));
             }
        }

        /// <summary>
        /// Plain auto-properties without notification; the setters that replace them raise the
        /// change themselves.
        /// </summary>
        public ICollectionView MatrixRuleSetsCollectionView { get; set; }

        public ICollectionView MatrixRuleSubsetsCollectionView { get; set; }

        public MatrixRuleSet CurrentAvailableMatrix
        {
            get => _currentAvailableMatrix;
            set
            {
                // Same re-notify step as CurrentMatrixRuleSubset: re-assigning the current set
                // clears it, notifies, then sets it again.
                if (_currentAvailableMatrix == value)
                {
                    _currentAvailableMatrix = null;
                    OnPropertyChanged(nameof(CurrentAvailableMatrix));
                }
                _currentAvailableMatrix = value;
                if (value != null)
                {
                    // The set is stored before this line, so the write-back handler and
                    // BuildRuleSubsetViewModel, which needs a selected set, both work with the new
                    // set.
                    MatrixRuleSubsetIteration = new ObservableCollection<MatrixRuleSubset>(value.RuleSubsets);
                    // The iteration holds the same subset objects, so the descriptions filled here
                    // also show in the rule set; changing a description does not fire
                    // CollectionChanged.
                    SetDefaultRulesetNumbers(MatrixRuleSubsetIteration);
                    CurrentMatrixRuleSubset = MatrixRuleSubsetIteration.FirstOrDefault();
                    OnPropertyChanged(nameof(MatrixRuleSubsetIteration));
                }
                else
                {
                    // With no set selected the subset list is empty, but still a real collection
                    // with its own view.
                    MatrixRuleSubsetIteration = new ObservableCollection<MatrixRuleSubset>();
                }
                OnPropertyChanged(nameof(CurrentAvailableMatrix));
            }
        }

        public IEnumerable<string> CurrentFileTypes
        {
            get
            {
                // With no set selected every file type name is offered; an Input set offers only
                // Input, and any other set offers Output and Default.
                if (CurrentAvailableMatrix == null) return Enum.GetNames(typeof(SettingFileType));
                if (CurrentAvailableMatrix.Id.ItemSource == SettingFileType.Input) return new[] { SettingFileType.Input.ToString() };
                return new[] { SettingFileType.Output.ToString(), SettingFileType.Default.ToString() };
            }
        }

        private IMatrixRuleEditorViewModel BuildRuleSubsetViewModel(MatrixRuleSubset ruleTable)
        {
            if (CurrentAvailableMatrix != null)
            {
                // FileManager is passed as null when Converter is not a
                // Lorvenia.SettingConverter.Converter.
                var conv = Converter as Lorvenia.SettingConverter.Converter;
                var matrixRuleEditorViewModel = UnityContainer.Resolve<IMatrixRuleEditorViewModel>();
                matrixRuleEditorViewModel.SettingFile = SettingFile;
                matrixRuleEditorViewModel.P5File = P5File;
                matrixRuleEditorViewModel.Template = Template;
                matrixRuleEditorViewModel.SourceGroups = SourceGroups;
                matrixRuleEditorViewModel.P5Tabs = P5Tabs;
                // The editor works on the subset object itself, so its changes show in the rule
                // set without copying.
                matrixRuleEditorViewModel.Current = ruleTable;
                matrixRuleEditorViewModel.MatrixInputs = CurrentAvailableMatrix.Matrix.GetInputs().ToList();
                matrixRuleEditorViewModel.MatrixOutputs = CurrentAvailableMatrix.Matrix.GetOutputs().ToList();
                matrixRuleEditorViewModel.ConnectionTypes = CurrentAvailableMatrix.Matrix.GetConnectionTypes();
                matrixRuleEditorViewModel.SettingFileManager = conv?.FileManager;
                // Uses the filter model as stored, which is null until SetFilter has run once.
                matrixRuleEditorViewModel.SetFilter(_filterModel);
                // Lets the editor clear all filters through this view model, without copying the
                // local description text back in.
                matrixRuleEditorViewModel.DisableFiltering = () => SetFilter(null, true);
                return matrixRuleEditorViewModel;
            }
            return null;
        }
        #endregion Private Methods
    }
}
