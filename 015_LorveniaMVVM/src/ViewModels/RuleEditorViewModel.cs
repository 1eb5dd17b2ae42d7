using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Data;
using AutoMapper;
using Lorvenia.Data.DeviceModels;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.ViewModels.CollectionFilters;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.Rules.Parser;
using Lorvenia.SettingConverter.SettingFiles;

namespace Lorvenia.MVVM.ViewModels
{
    /// <summary>
    /// Edits the rules of one setting rule subset: one row per rule, wrapped for the grid, shown
    /// through a view the mapping page's filter applies to.
    /// </summary>
    public class RuleEditorViewModel : WindowBehaviour, ISettingRuleEditorViewModel
    {
        private readonly IWindowService _windowService;
        private readonly IResourceService _resourceService;
        private readonly IMapper _mapper;
        private SettingRuleSubset _current;

        public RuleEditorViewModel(IWindowService windowService, IResourceService resourceService, IMapper mapper)
        {
            _windowService = windowService;
            _resourceService = resourceService;
            _mapper = mapper;
        }

        public SettingRuleSubset Current
        {
            get => _current;
            set
            {
                _current = value;
                Rules = new ObservableCollection<RuleWrapper>((value?.Rules ?? Enumerable.Empty<SettingRule>())
                    .Select(x => new RuleWrapper(_windowService, _resourceService, _mapper) { Current = x, ViewModel = this }));
                RulesCollectionView = new ListCollectionView(Rules);
                OnPropertyChanged(nameof(Current));
                OnPropertyChanged(nameof(RulesCollectionView));
            }
        }

        public ObservableCollection<RuleWrapper> Rules { get; private set; }

        public ListCollectionView RulesCollectionView { get; private set; }

        public ConversionTemplate Template { get; set; }

        public SettingFile SettingFile { get; set; }

        public SettingFile P5File { get; set; }

        public ObservableCollection<GenericGroup> SourceGroups { get; set; }

        public ObservableCollection<GenericGroup> P5Tabs { get; set; }

        public SettingFileManager SettingFileManager { get; set; }

        public ExpressionParser ExpressionParser => new ExpressionParser(SettingFileManager);

        public Action<bool> SetModifiedState { get; set; }

        public Action DisableFiltering { get; set; }

        /// <summary>
        /// Shows only the rules whose condition, result and report message hold the filter's texts.
        /// </summary>
        public void SetFilter(SettingsFilterModel filter)
        {
            if (RulesCollectionView == null)
            {
                return;
            }
            RulesCollectionView.Filter = filter == null || filter.IsEmpty() ? null : new Predicate<object>(x => x is RuleWrapper rule
                && SettingsCollectionFilter.Matches(rule.Current.ConditionExpression?.ToFormattedString(OperandFormat.Generic), filter.Condition)
                && SettingsCollectionFilter.Matches(rule.Current.ResultExpression?.ToFormattedString(OperandFormat.Generic), filter.Result)
                && SettingsCollectionFilter.Matches(rule.Current.Comment, filter.ReportMessage));
        }
    }
}
