using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Data;
using Lorvenia.Data.DeviceModels;
using Lorvenia.Data.Extensions;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.ViewModels.CollectionFilters;
using Lorvenia.MVVM.Wrappers;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.Rules.Parser;
using Lorvenia.SettingConverter.SettingFiles;
using Lorvenia.SettingConverter.SettingFiles.Matrices;

namespace Lorvenia.MVVM.ViewModels
{
    /// <summary>
    /// Edits the rules of one matrix rule subset: one row per rule, wrapped for the grid, shown
    /// through a view the mapping page's filter applies to.
    /// </summary>
    public class MatrixRuleEditorViewModel : WindowBehaviour, IMatrixRuleEditorViewModel
    {
        private MatrixRuleSubset _current;

        public MatrixRuleSubset Current
        {
            get => _current;
            set
            {
                _current = value;
                Rules = new ObservableCollection<MatrixRuleWrapper>((value?.Rules ?? Enumerable.Empty<MatrixRule>())
                    .Select(x => new MatrixRuleWrapper { Current = x }));
                RulesCollectionView = new ListCollectionView(Rules);
                OnPropertyChanged(nameof(Current));
                OnPropertyChanged(nameof(RulesCollectionView));
            }
        }

        public ObservableCollection<MatrixRuleWrapper> Rules { get; private set; }

        public ListCollectionView RulesCollectionView { get; private set; }

        public ConversionTemplate Template { get; set; }

        public SettingFile SettingFile { get; set; }

        public SettingFile P5File { get; set; }

        public ObservableCollection<GenericGroup> SourceGroups { get; set; }

        public ObservableCollection<GenericGroup> P5Tabs { get; set; }

        public SettingFileManager SettingFileManager { get; set; }

        public ExpressionParser ExpressionParser => new ExpressionParser(SettingFileManager);

        public List<string> MatrixInputs { get; set; }

        public List<string> MatrixOutputs { get; set; }

        public IEnumerable<MatrixConnectionType> ConnectionTypes { get; set; }

        public Action<bool> SetModifiedState { get; set; }

        public Action DisableFiltering { get; set; }

        /// <summary>
        /// Shows only the rules whose connection and condition fit the filter.
        /// </summary>
        public void SetFilter(MatricesFilterModel filter)
        {
            if (RulesCollectionView == null)
            {
                return;
            }
            RulesCollectionView.Filter = filter == null || filter.IsEmpty() ? null : new Predicate<object>(x => x is MatrixRuleWrapper rule
                && (filter.ConnectionTypes == null || filter.ConnectionTypes.Count == 0
                    || (rule.Current.Connection != null && filter.ConnectionTypes.Contains(rule.Current.Connection.Type.GetDescription())))
                && SettingsCollectionFilter.Matches(rule.Current.Connection?.Input, filter.Input)
                && SettingsCollectionFilter.Matches(rule.Current.Connection?.Output, filter.Output)
                && SettingsCollectionFilter.Matches(rule.Current.ConditionExpression?.ToFormattedString(OperandFormat.Generic), filter.Condition)
                && SettingsCollectionFilter.Matches(rule.Current.Comment, filter.ReportMessage));
        }
    }
}
