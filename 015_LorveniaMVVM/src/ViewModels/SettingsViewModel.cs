/*
 * Backs a picker dialog where the user chooses a setting and one of its properties from one of
 * three trees (source groups, P5 tabs or variables), or writes a free-text advanced condition
 * instead. Initialize takes the trees, the two setting files, a list of unavailable paths and a
 * SettingsViewOptions; each tree is flattened into an id dictionary and wrapped in a filterable
 * tree of collection views. Choosing a tree item rebuilds SettingProperties from the matching
 * setting file, or from the variable's own setting, and may reselect a remembered property name.
 * OK closes the dialog only when a usable choice exists, and ReturnValue then hands back either
 * the condition text or the chosen parameter, tagged with its file type and property name.
 */
using AutoMapper;
using Lorvenia.Data.DeviceModels;
using Lorvenia.Data.Extensions;
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.SettingFiles;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Data;
using System.Windows.Input;

namespace Lorvenia.MVVM.ViewModels
{
    public class SettingsViewModel : WindowBehaviour, ISettingsViewModel, IInitializable
    {
        /// <summary>
        /// Used twice: as the attribute name appended to the setting id in
        /// RefreshSettingProperties, and as the property name moved to the top of the property
        /// list.
        /// </summary>
        private const string DefaultValue = "Value";
        private readonly IMessengerService _messengerService;
        private readonly IResourceService _resourceService;
        private readonly IMapper _mapper;
        private ObservableCollection<GenericGroup> _p5Tabs;
        private ObservableCollection<GenericGroup> _sourceGroups;
        private ObservableCollection<P5Parameter> _p5Parameters;
        private bool _isInputSelected = true;
        private bool _isP5Selected;
        private object _currentP5Item;
        private object _currentSettingItem;
        private IList<string> _unavailablePaths;
        /// <summary>
        /// Flattened views of the P5 and source trees, built by GetFlatIds whenever P5Tabs or
        /// SourceGroups is set. MarkUnavailablePaths looks paths up in them, and Initialize matches
        /// their keys against a preselected id.
        /// </summary>
        private IDictionary<string, GenericParameter> _flatP5Parameters;
        private IDictionary<string, GenericParameter> _flatSepamParamters;
        private string _filterText;
        private bool _isAdvancedSelected;
        private string _advancedConditionText;
        private bool _isAdvancedConditionVisible;
        private SettingProperty _settingSelectedProperty;
        private string _customTitle;
        private ICollectionView _sourceView;
        private ICollectionView _p5TabsView;
        private IEnumerable<SettingProperty> _settingProperties;
        private SettingFile _p5File;
        private SettingFile _settingFile;
        /// <summary>
        /// Name of the property to reselect whenever the property list is rebuilt. It is set by
        /// ItemChangedCommand and by the Property option in Initialize.
        /// </summary>
        private string _forcedSetting;
        private ICollectionView _variablesView;
        private bool _variablesSelected;
        private bool _variablesVisible;
        private object _currentVariable;
        private IDictionary<string, GenericParameter> _flatVariables;

        public ICommand OkCommand { get; set; }
        public ICommand CancelCommand { get; set; }
        public ICommand ApplyFilterCommand { get; set; }
        public ICommand SetP5Selected { get; set; }
        public ICommand ItemChangedCommand { get; set; }
        /// <summary>
        /// False only after OK closes the dialog with a valid choice; Close, Cancel and OK all set
        /// it.
        /// </summary>
        public bool Canceled { get; set; }

        /// <summary>
        /// A non-blank custom title wins, then the condition label while the advanced condition is
        /// visible, and otherwise the pick-setting label.
        /// </summary>
        public string Title
        {
            get
            {
                if (!string.IsNullOrWhiteSpace(_customTitle))
                {
                    return _customTitle;
                }

                if (IsAdvancedConditionVisible)
                {
                    return _resourceService.Get("LabelCreateCondition");
                }

                return _resourceService.Get("LabelPickSetting");
            }
        }

        public SettingProperty SettingSelectedProperty
        {
            get => _settingSelectedProperty;
            // A property whose item source is Output is changed in place to Sepam. The object
            // itself is modified, so every other list that holds it sees the change.
            set
            {
                _settingSelectedProperty = value;
                if (value?.Id.ItemSource == SettingFileType.Output)
                {
                    _settingSelectedProperty.Id.ItemSource = SettingFileType.Sepam;
                }

                OnPropertyChanged(nameof(SettingSelectedProperty));
            }
        }

        public SettingsViewModel(IMessengerService messengerService, IResourceService resourceService, IMapper mapper)
        {
            _messengerService = messengerService;
            _resourceService = resourceService;
            _mapper = mapper;
            OkCommand = new DelegateCommand<IClosable>(OkCommandHandler);
            CancelCommand = new DelegateCommand<IClosable>(CancelCommandHandler);
            ApplyFilterCommand = new DelegateCommand<string>(ApplyFilterCommandHandler);
            ItemChangedCommand = new DelegateCommand<SettingProperty>(PropertyChangedCommand);
        }


        /// <summary>
        /// Only remembers the chosen property name. RefreshSettingProperties uses it to reselect
        /// the same property after the user moves to another setting that has it.
        /// </summary>
        private void PropertyChangedCommand(SettingProperty item)
        {
            if (item != null)
                _forcedSetting = item.Name;
        }
        /// <summary>
        /// The P5 view is refreshed only while the P5 tab is active. The variables view is
        /// refreshed when variables are selected, and the source view in every other case, so with
        /// P5 active both the P5 and source views are refreshed.
        /// </summary>
        private void ApplyFilterCommandHandler(string text)
        {
            FilterText = text;

            if (IsP5Selected)
            {
                P5TabsView.Refresh();
            }

            if (VariablesSelected)
            {
                VariablesView.Refresh();
            }
            else
            {
                SourceView.Refresh();
            }
        }

        /// <summary>
        /// Any close that does not go through OK counts as a cancel.
        /// </summary>
        protected override void Close(IClosable parameter)
        {
            Canceled = true;
            base.Close(parameter);
        }

        /// <summary>
        /// Calls base.Close directly, so the override above is skipped and the flag is set here
        /// instead.
        /// </summary>
        private void CancelCommandHandler(IClosable obj)
        {
            Canceled = true;
            base.Close(obj);
        }

        /// <summary>
        /// OK does nothing while no usable parameter is selected. This includes a disabled one,
        /// because IsParameterSelected reports its Enabled flag, and one with no property
        /// selected, whose name ReturnValue reads.
        /// </summary>
        private void OkCommandHandler(IClosable obj)
        {
            // base.Close is called rather than Close, because the override would set Canceled back
            // to true.
            if (IsParameterSelected && (IsAdvancedConditionSelected || SettingSelectedProperty != null))
            {
                Canceled = false;
                base.Close(obj);
            }

        }

        /// <summary>
        /// True when an enabled tree parameter is chosen, and false when the advanced condition is
        /// chosen, because IsParameterSelected is always true in that mode.
        /// </summary>
        public bool IsSettingOrP5Selected => IsParameterSelected && !IsAdvancedConditionSelected;


        public ObservableCollection<GenericGroup> P5Tabs
        {
            get => _p5Tabs;
            set
            {
                _p5Tabs = value;
                // The flattened dictionary must exist before UnavailablePaths is set.
                // MarkUnavailablePaths returns at once when both dictionaries are null and is not
                // run again when the trees arrive later.
                _flatP5Parameters =
                    ((ICollection<GenericGroup>)_p5Tabs).GetFlatIds();
                OnPropertyChanged(nameof(P5Tabs));
                P5TabsView = ConvertToCollectionView(new ObservableCollection<object>(P5Tabs));
            }
        }

        public ObservableCollection<GenericGroup> SourceGroups
        {
            get => _sourceGroups;
            set
            {
                _sourceGroups = value;
                _flatSepamParamters =
                    ((ICollection<GenericGroup>)_sourceGroups).GetFlatIds();
                OnPropertyChanged(nameof(SourceGroups));
                // A new view replaces the old one on every assignment, so any earlier Refresh or
                // expansion state on it is dropped.
                SourceView = ConvertToCollectionView(new ObservableCollection<object>(value));
            }
        }

        /// <summary>
        /// Raises no change notification. RefreshSettingProperties reads it when a source item is
        /// chosen, so it must be set before that happens.
        /// </summary>
        public SettingFile SettingFile
        {
            get => _settingFile;
            set => _settingFile = value;
        }

        public SettingFile P5File
        {
            get => _p5File;
            set => _p5File = value;
        }


        public ICollectionView P5TabsView
        {
            get => _p5TabsView;
            set
            {
                _p5TabsView = value;
                OnPropertyChanged("P5TabsView");
            }
        }

        public ICollectionView VariablesView
        {
            get => _variablesView;
            set
            {
                _variablesView = value;
                OnPropertyChanged("VariablesView");
            }
        }
        public ICollectionView SourceView
        {
            get => _sourceView;
            set
            {
                _sourceView = value;
                OnPropertyChanged("SourceView");
            }
        }


        /// <summary>
        /// Copies a tree into nested views. Each group becomes a TreeTab with its name and a
        /// recursively built child view, and leaves stay as they are. A group's AllChildren must be
        /// an ObservableCollection&lt;object&gt; for the cast to succeed. Null input gives a null
        /// view.
        /// </summary>
        private ICollectionView ConvertToCollectionView(ObservableCollection<object> collection)
        {
            if (collection == null)
            {
                return null;
            }

            ObservableCollection<object> cList = new ObservableCollection<object>();
            foreach (object o in collection)
            {
                if (o is GenericGroup g)
                {
                    TreeTab t = new TreeTab
                    {
                        Name = ((TemplateGroup<GenericParameter>)g).Name,
                        AllChildren = ConvertToCollectionView((ObservableCollection<object>)g.AllChildren),
                    };
                    cList.Add(t);
                }
                else
                {
                    cList.Add(o);
                }
            }

            // The view comes from a new list, so each call yields its own view. Every level shares
            // FilterView, so refreshing a level filters that level's items.
            ICollectionView cv = CollectionViewSource.GetDefaultView(cList);
            cv.Filter = FilterView;
            return cv;
        }

        /// <summary>
        /// Raises change notifications for the three views but does not refresh them. Filtering
        /// happens only when ApplyFilterCommandHandler or a tab selection calls Refresh.
        /// </summary>
        public string FilterText
        {
            get => _filterText;
            set
            {
                _filterText = value;
                OnPropertyChanged("FilterText");
                OnPropertyChanged("SourceView");
                OnPropertyChanged("P5TabsView");
                OnPropertyChanged("VariablesView");
            }
        }

        /// <summary>
        /// A blank filter lets every item through, and an item that is neither a tab nor a
        /// parameter always passes. A tab passes if any descendant passes, checked depth first, and
        /// it stops at the first match.
        /// </summary>
        private bool FilterView(object item)
        {
            bool res = true;
            if (!string.IsNullOrWhiteSpace(FilterText))
            {
                if (item is TreeTab treeTab)
                {
                    foreach (object x in treeTab.AllChildren.Cast<object>())
                    {
                        if (FilterView(x))
                        {
                            // A matching tab is expanded but never collapsed here, so tabs opened
                            // by an earlier filter stay open after the filter changes.
                            treeTab.IsExpanded = true;
                            return true;
                        }
                    }

                    res = false;
                }
                else
                {
                    if (item is GenericParameter parameter)
                    {
                        // Case-insensitive substring test on four names. For example, the filter
                        // "volt" matches a parameter whose DisplayName is "Voltage" even when its
                        // Name and id do not contain it.
                        res = parameter.Name
                                  .IndexOf(FilterText, StringComparison.InvariantCultureIgnoreCase) >= 0 ||
                              parameter.DisplayName.IndexOf(FilterText, StringComparison.InvariantCultureIgnoreCase) >=
                              0 ||
                              parameter.IdSettingFullName.IndexOf(FilterText,
                                  StringComparison.InvariantCultureIgnoreCase) >= 0 ||
                              parameter.FullDisplayName.IndexOf(FilterText, StringComparison.InvariantCultureIgnoreCase) >=
                              0;
                    }
                }
            }

            return res;
        }

        public ObservableCollection<P5Parameter> P5Parameters
        {
            get => _p5Parameters;
            set
            {
                _p5Parameters = value;
                OnPropertyChanged("P5Parameters");
            }
        }

        /// <summary>
        /// Defaults to true, so the source tree is the active one unless another selection is made.
        /// </summary>
        public bool IsInputSelected
        {
            get => _isInputSelected;
            set
            {
                _isInputSelected = value;
                OnPropertyChanged(nameof(IsInputSelected));
                OnPropertyChanged(nameof(IsParameterSelected));
                OnPropertyChanged(nameof(IsSettingOrP5Selected));
                OnPropertyChanged(nameof(SelectedSettingName));
                if (value) SourceView?.Refresh();
            }
        }
        /// <summary>
        /// Notifies the other selection flags because IsParameterSelected and IsSettingOrP5Selected
        /// depend on this value first.
        /// </summary>
        public bool IsAdvancedConditionSelected
        {
            get => _isAdvancedSelected;
            set
            {
                _isAdvancedSelected = value;
                OnPropertyChanged(nameof(IsAdvancedConditionSelected));
                OnPropertyChanged(nameof(IsParameterSelected));
                OnPropertyChanged(nameof(IsInputSelected));
                OnPropertyChanged(nameof(IsP5Selected));
                OnPropertyChanged(nameof(IsSettingOrP5Selected));
            }
        }

        public string AdvancedConditionText
        {
            get => _advancedConditionText;
            set
            {
                _advancedConditionText = value;
                OnPropertyChanged(nameof(AdvancedConditionText));
            }
        }

        public bool IsP5Selected
        {
            get => _isP5Selected;
            set
            {
                _isP5Selected = value;
                OnPropertyChanged(nameof(IsP5Selected));
                OnPropertyChanged(nameof(IsParameterSelected));
                OnPropertyChanged(nameof(IsSettingOrP5Selected));
                OnPropertyChanged(nameof(SelectedSettingName));
                if (value)
                {
                    P5TabsView?.Refresh();
                }
            }
        }

        /// <summary>
        /// Setting the list re-marks both trees at once and re-notifies the group bindings, so the
        /// views pick up the new Enabled flags.
        /// </summary>
        public IList<string> UnavailablePaths
        {
            get => _unavailablePaths;
            set
            {
                _unavailablePaths = value;
                MarkUnavailablePaths();
                OnPropertyChanged(nameof(SourceGroups));
                OnPropertyChanged(nameof(P5Tabs));
            }
        }

        /// <summary>
        /// Every parameter in both flattened trees is first re-enabled, and then each listed path
        /// is disabled. A path found in the P5 tree is disabled only there, and the source tree is
        /// checked only when P5 has no entry. Variables are never marked.
        /// </summary>
        private void MarkUnavailablePaths()
        {
            if (_flatP5Parameters == null && _flatSepamParamters == null)
            {
                return;
            }

            // The reset makes each call replace the previous marking instead of adding to it.
            foreach (KeyValuePair<string, GenericParameter> x in _flatP5Parameters ?? new Dictionary<string, GenericParameter>())
            {
                x.Value.Enabled = true;
            }
            foreach (KeyValuePair<string, GenericParameter> x in _flatSepamParamters ?? new Dictionary<string, GenericParameter>())
            {
                x.Value.Enabled = true;
            }

            foreach (string path in UnavailablePaths)
            {
                if (_flatP5Parameters != null && _flatP5Parameters.TryGetValue(path, out GenericParameter p5Parameter))
                {
                    p5Parameter.Enabled = false;
                }
                else if (_flatSepamParamters != null && _flatSepamParamters.TryGetValue(path, out GenericParameter sepamParameter))
                {
                    sepamParameter.Enabled = false;
                }
            }
        }

        /// <summary>
        /// The properties are rebuilt only while the P5 tab is active, so a selection made in a
        /// hidden tree does not replace the list.
        /// </summary>
        public object CurrentP5Item
        {
            get => _currentP5Item;
            set
            {
                _currentP5Item = value;
                OnPropertyChanged(nameof(CurrentP5Item));
                OnPropertyChanged(nameof(IsParameterSelected));
                OnPropertyChanged(nameof(SelectedSettingName));
                OnPropertyChanged(nameof(IsSettingOrP5Selected));
                if (value != null && IsP5Selected)
                    RefreshSettingProperties();
            }
        }

        /// <summary>
        /// The refresh is skipped while P5 is active, even though the input flag may also be true.
        /// </summary>
        public object CurrentSettingItem
        {
            get => _currentSettingItem;
            set
            {
                _currentSettingItem = value;
                OnPropertyChanged(nameof(CurrentSettingItem));
                OnPropertyChanged(nameof(IsParameterSelected));
                OnPropertyChanged(nameof(SelectedSettingName));
                OnPropertyChanged(nameof(IsSettingOrP5Selected));
                if (value != null && !IsP5Selected)
                    RefreshSettingProperties();
            }
        }

        /// <summary>
        /// Rebuilds properties only while variables are selected.
        /// </summary>
        public object CurrentVariable
        {
            get => _currentVariable;
            set
            {
                _currentVariable = value;
                OnPropertyChanged(nameof(CurrentVariable));
                OnPropertyChanged(nameof(IsParameterSelected));
                OnPropertyChanged(nameof(SelectedSettingName));
                OnPropertyChanged(nameof(IsSettingOrP5Selected));
                if (value != null && VariablesSelected)
                    RefreshSettingProperties();
            }
        }

        /// <summary>
        /// Checks P5, then input, then variables, and returns the Enabled flag of the first chosen
        /// parameter. A group node or no selection gives false, and the advanced condition gives
        /// true regardless of tree state.
        /// </summary>
        public bool IsParameterSelected
        {
            get
            {
                if (IsAdvancedConditionSelected)
                {
                    return true;
                }


                if (IsP5Selected && CurrentP5Item is GenericParameter p5Parameter)
                {
                    return p5Parameter.Enabled;
                }

                if (IsInputSelected && CurrentSettingItem is GenericParameter sepamParameter)
                {
                    return sepamParameter.Enabled;
                }
                if (VariablesSelected && CurrentVariable is GenericParameter variableParameter)
                {
                    return variableParameter.Enabled;
                }

                return false;
            }
        }

        /// <summary>
        /// With no usable parameter, which includes a disabled one, the list is emptied. Otherwise
        /// the list is rebuilt from the setting that the current id addresses.
        /// </summary>
        public void RefreshSettingProperties()
        {
            if (IsParameterSelected)
            {
                // The empty first argument adds nothing. For example, the id "Protection/Relay1"
                // becomes "Protection/Relay1/@Value".
                string searchId = string.Format("{0}{1}/@{2}", "", this.SelectedSettingFullName, DefaultValue);
                IItemId settingId = ItemId.ParseSettingIdentifier(searchId);
                // If the id does not parse, SettingProperties is left unchanged rather than
                // cleared.
                if (settingId != null)
                {
                    List<SettingProperty> sp = new List<SettingProperty>();

                    // Each branch whose flag and item match replaces sp, so when several flags are
                    // true the last matching branch decides the list. Only selectable properties
                    // are kept, sorted by name in descending order.
                    if (IsP5Selected
                        && CurrentP5Item is GenericParameter genericParameterP5)
                        sp = P5File.GetSetting(settingId)
                            .Properties.Where(x => x.Selectable)
                            .OrderByDescending(x => x.Name)
                            .ToList();
                    if (IsInputSelected
                        && CurrentSettingItem is GenericParameter genericParameterSepam)
                        sp = SettingFile.GetSetting(settingId)
                            .Properties.Where(x => x.Selectable)
                            .OrderByDescending(x => x.Name)
                            .ToList();
                    if (VariablesSelected && CurrentVariable is GenericParameter genericParameterVariableView)
                    {
                        // A variable carries its setting in Bag. When Bag holds no Setting, the
                        // list stays empty.
                        if (genericParameterVariableView.Bag is Setting tmpSetting)
                            sp = tmpSetting.Properties.Where(x => x.Selectable).OrderByDescending(x => x.Name)
                                .ToList();
                    }

                    // Move default value to first position
                    SettingProperty value = sp.FirstOrDefault(x =>
                        string.Equals(x.Name, DefaultValue, StringComparison.InvariantCultureIgnoreCase));
                    // Example: the names "Alpha", "Value" and "Zeta" sort to "Zeta", "Value",
                    // "Alpha", and the move here turns them into "Value", "Zeta", "Alpha".
                    if (value != null)
                    {
                        sp.Remove(value);
                        sp.Insert(0, value);
                    }

                    SettingProperties = sp;
                    // Reselects the remembered property by name, ignoring case. If the new list
                    // has no such name, the previous SettingSelectedProperty is left as it was.
                    if (!string.IsNullOrWhiteSpace(_forcedSetting))
                    {
                        SettingProperty tmpSettingSelectedProperty = SettingProperties.FirstOrDefault(x => string.Equals(x.Name, _forcedSetting, StringComparison.InvariantCultureIgnoreCase));
                        if (tmpSettingSelectedProperty != null)
                        {
                            SettingSelectedProperty = tmpSettingSelectedProperty;
                        }
                    }
                }
            }
            else
            {
                // Clearing the list keeps the property picker from showing properties of a
                // disabled or non-parameter selection.
                SettingProperties = new List<SettingProperty>();
            }
        }

        public IEnumerable<SettingProperty> SettingProperties
        {
            get => _settingProperties;
            set
            {
                _settingProperties = value;
                OnPropertyChanged(nameof(SettingProperties));
            }
        }

        /// <summary>
        /// The shown label comes from IdSettingFullName, using the same P5, input, variables order
        /// as IsParameterSelected, and is empty when nothing applies.
        /// </summary>
        public string SelectedSettingName
        {
            get
            {
                if (IsP5Selected && CurrentP5Item is GenericParameter genericParameterP5)
                    return genericParameterP5.IdSettingFullName;
                if (IsInputSelected && CurrentSettingItem is GenericParameter genericParameterSepam)
                    return genericParameterSepam.IdSettingFullName;
                if (VariablesSelected && CurrentVariable is GenericParameter genericParameterVariable)
                    return genericParameterVariable.IdSettingFullName;
                return string.Empty;
            }
        }

        /// <summary>
        /// The Id used to build the search id. It follows the same order and gives an empty string
        /// when no parameter is chosen.
        /// </summary>
        public string SelectedSettingFullName
        {
            get
            {
                if (IsP5Selected && CurrentP5Item is GenericParameter genericParameterP5)
                    return genericParameterP5.Id;
                if (IsInputSelected && CurrentSettingItem is GenericParameter genericParameterSepam)
                    return genericParameterSepam.Id;
                if (VariablesSelected && CurrentVariable is GenericParameter genericParameterVariable)
                    return genericParameterVariable.Id;
                return string.Empty;
            }
        }
        /// <summary>
        /// Unlike the other selection flags, this one does not notify IsParameterSelected or
        /// SelectedSettingName.
        /// </summary>
        public bool VariablesSelected
        {
            get => _variablesSelected;
            set
            {
                _variablesSelected = value;
                OnPropertyChanged("VariablesSelected");
                if (value)
                {
                    VariablesView?.Refresh();
                }
            }
        }
        public bool VariablesVisible
        {
            get => _variablesVisible;
            set
            {
                _variablesVisible = value;
                OnPropertyChanged(nameof(VariablesVisible));
            }
        }

        /// <summary>
        /// Requires SettingSelectedProperty to be non-null for tree selections, which the OK
        /// handler ensures. Reading it modifies the chosen parameter in place.
        /// </summary>
        public object ReturnValue
        {
            get
            {
                if (IsAdvancedConditionSelected)
                {
                    return AdvancedConditionText;
                }

                if (IsP5Selected && CurrentP5Item is GenericParameter p5GenericParameter)
                {
                    // Tags the parameter with the lower-cased enum name, for example "output"
                    // here, "sepam" for the source tree and "variable" for variables.
                    p5GenericParameter.SettingFileType = SettingFileType.Output.ToString().ToLowerInvariant();
                    p5GenericParameter.IdSettingProperty = SettingSelectedProperty.Name;
                    return p5GenericParameter;
                }

                if (IsInputSelected && CurrentSettingItem is GenericParameter sepamGenericParameter)
                {
                    sepamGenericParameter.SettingFileType = SettingFileType.Sepam.ToString().ToLowerInvariant();
                    sepamGenericParameter.IdSettingProperty = SettingSelectedProperty.Name;
                    return sepamGenericParameter;
                }

                // This branch does not check VariablesSelected, so any chosen variable is returned
                // when neither of the tree branches above applies.
                if (CurrentVariable is GenericParameter variableParameter)
                {
                    variableParameter.SettingFileType = SettingFileType.Variable.ToString().ToLowerInvariant();
                    variableParameter.IdSettingProperty = SettingSelectedProperty.Name;
                    return variableParameter;
                }

                return null;
            }
        }

        /// <summary>
        /// Arguments are positional: source groups, P5 groups, source file, P5 file and unavailable
        /// paths. A missing argument or one of the wrong type is skipped. Options may sit at any
        /// position and are found by type, and a null array changes nothing.
        /// </summary>
        public void Initialize(params object[] parameters)
        {
            if (parameters != null)
            {
                if (parameters.Length >= 1)
                {
                    if (parameters[0] is ObservableCollection<GenericGroup> settingList)
                    {
                        SourceGroups = settingList;
                    }
                }

                if (parameters.Length >= 2)
                {
                    if (parameters[1] is ObservableCollection<GenericGroup> p5List)
                    {
                        P5Tabs = p5List;
                    }
                }

                if (parameters.Length >= 3)
                {
                    if (parameters[2] is SettingFile sepamCfg)
                    {
                        SettingFile = sepamCfg;
                    }
                }

                if (parameters.Length >= 4)
                {
                    if (parameters[3] is SettingFile p5Cfg)
                    {
                        P5File = p5Cfg;
                    }
                }

                if (parameters.Length >= 5)
                {
                    if (parameters[4] is IList<string> unavailablePaths)
                    {
                        UnavailablePaths = unavailablePaths;
                    }
                }

                // Advanced mode is shown only when options exist with Mode set to Advanced, and
                // preselected only when AdvancedSelected is also set.
                SettingsViewOptions options = parameters.OfType<SettingsViewOptions>().FirstOrDefault();
                IsAdvancedConditionVisible = options?.Mode == SettingsViewMode.Advanced;
                // Always enabled once Initialize runs with a non-null array, whether or not a
                // variables group was supplied.
                VariablesVisible = true;
                if (options != null && IsAdvancedConditionVisible && options.AdvancedSelected)
                {
                    IsAdvancedConditionSelected = true;
                }

                // The variables tree gets the same flattening and filtered-view treatment as the
                // other trees, but it is built only from the options.
                if (options?.VariablesGroup != null)
                {
                    ObservableCollection<GenericGroup> _variablesList = new ObservableCollection<GenericGroup>(options.VariablesGroup);
                    _flatVariables = ((ICollection<GenericGroup>)_variablesList).GetFlatIds();
                    VariablesView = ConvertToCollectionView(new ObservableCollection<object>(_variablesList));
                }

                if (!string.IsNullOrWhiteSpace(options?.CustomTitle))
                {
                    _customTitle = options.CustomTitle;
                    OnPropertyChanged(nameof(Title));
                }

                // Preselects an existing setting. The filter text is set to the display name or
                // the id, and each tree is then searched. An id matches when either string
                // contains the other, and only the first match in dictionary order is taken. A
                // tree that was not supplied is skipped. Variables are matched on the exact
                // setting id without the property part.
                if (!string.IsNullOrWhiteSpace(options?.Id))
                {
                    if (!string.IsNullOrWhiteSpace(options.DisplayFullName))
                    {
                        FilterText = options.DisplayFullName;
                    }
                    else
                    {
                        FilterText = options.Id;
                    }

                    foreach (KeyValuePair<string, GenericParameter> kv in _flatP5Parameters ?? new Dictionary<string, GenericParameter>())
                    {
                        if (kv.Key.Contains(options.Id) || options.Id.Contains(kv.Key))
                        {
                            // The tab flag is set before the item, so the CurrentP5Item setter
                            // sees P5 as active and rebuilds the properties.
                            IsP5Selected = true;
                            CurrentP5Item = kv.Value;
                            kv.Value.IsSelected = true;
                            break;
                        }
                    }

                    if (_flatVariables != null)
                        foreach (KeyValuePair<string, GenericParameter> kv in _flatVariables)
                        {
                            if (kv.Value.Bag is Setting settingBag 
                                && string.Equals(settingBag.Id.ToString(), options.IdNoProperty))
                            {
                                VariablesSelected = true;
                                CurrentVariable = kv.Value;
                                kv.Value.IsSelected = true;
                                break;
                            }
                        }

                    // A source match does not set a flag and relies on IsInputSelected, which
                    // starts as true. If P5 was matched above, its setter skips the refresh.
                    foreach (KeyValuePair<string, GenericParameter> kv in _flatSepamParamters ?? new Dictionary<string, GenericParameter>())
                    {
                        if (kv.Key.Contains(options.Id) || options.Id.Contains(kv.Key))
                        {
                            CurrentSettingItem = kv.Value;
                            kv.Value.IsSelected = true;
                            break;
                        }
                    }

                    // This is assigned after the selections above, so the refreshes they triggered
                    // did not use it. It takes effect on the next RefreshSettingProperties.
                    _forcedSetting = options.Property;
                }
            }
        }

        /// <summary>
        /// Notifies Title too, because the condition label depends on this flag.
        /// </summary>
        public bool IsAdvancedConditionVisible
        {
            get => _isAdvancedConditionVisible;
            set
            {
                _isAdvancedConditionVisible = value;
                OnPropertyChanged(nameof(IsAdvancedConditionVisible));
                OnPropertyChanged(nameof(Title));
            }
        }
    }
}
