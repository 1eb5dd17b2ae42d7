/*
 * A DataGrid that rebuilds one generated column per condition variable of the current rule set
 * each time its items source changes. The variables come from either a RuleEditorViewModel or a
 * MatrixRuleEditorViewModel data context. Generated columns are recognized by their Grid headers,
 * removed, and inserted again from a fixed index. Each one shows the row's condition expression
 * for its index through a ConditionExpressionConverter. Each header shows the variable's formatted
 * name and has remove and edit buttons bound to commands on the DataContext of the nearest
 * DataGrid. The total width of the removed columns is shared among the new ones.
 */
using Lorvenia.MVVM.ViewModels;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.SettingFiles;
using Lorvenia.UI.Converters;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Lorvenia.UI.Properties;

namespace Lorvenia.UI.UserControls
{
    public class RuleEditorDataGrid : DataGrid
    {
        /// <summary>
        /// Pack URI prefix for the icon images; the icon file names are appended to it.
        /// </summary>
        public const string AssetsPath = "pack://application:,,,/Lorvenia.UI;component/Assets/";
        public const string IconMinus = "minus20_circle.png";
        public const string IconEdit = "pencil20.png";
        /// <summary>
        /// Pixel size of the remove button; the edit button is one pixel larger.
        /// </summary>
        public const int IconSize = 17;

        /// <summary>
        /// These binding paths resolve against the nearest ancestor DataGrid, so the commands must
        /// be on that grid's DataContext.
        /// </summary>
        public string RemoveConditionBindingKey { get; set; } = "DataContext.RemoveConditionCommand";
        public string EditConditionBindingKey { get; set; } = "DataContext.EditConditionHeaderCommand";
        /// <summary>
        /// Property path on each row item; the converter gets this list and the column number as
        /// its parameter.
        /// </summary>
        public string ConditionExpressionList { get; set; } = "ConditionExpressionStringList";

        /// <summary>
        /// Insertion position for generated columns, used only when the grid already has columns.
        /// </summary>
        private int conditionColumnIndex = 3;
        /// <summary>
        /// Stays 0 until a rebuild finds existing columns. It is then clamped to the number of
        /// columns left, so Insert never goes past the end.
        /// </summary>
        private int startColumnIndex;

        public List<ConditionExpressionConverter> Converters { get; set; }

        /// <summary>
        /// Total width of the generated columns removed in a rebuild, used to size their
        /// replacements. It is reset to 0 once columns are generated.
        /// </summary>
        private double _reservedWidth;

        protected override void OnItemsSourceChanged(IEnumerable oldValue, IEnumerable newValue)
        {
            // A new list on every change drops the converters of the columns about to be removed.
            Converters = new List<ConditionExpressionConverter>();
            // With no columns at all, insertion starts at 0 instead of the condition index.
            if (Columns.Count() != 0)
            {
                startColumnIndex = conditionColumnIndex;
            }
            // Generated columns are recognized by a header whose exact type is Grid, which is what
            // CreateConditionColumn builds.
            List<DataGridColumn> columns = Columns.Where(x => x.Header != null && x.Header.GetType() == typeof(Grid)).ToList();
            double width = columns.Sum(x => x.ActualWidth);
            // The first nonzero total is kept until generation uses it. For example, removed
            // widths of 200 and 300 give 500, so three new columns get about 166.7 pixels each.
            if (width != 0 && _reservedWidth == 0)
            {
                _reservedWidth = width;
            }
            foreach (DataGridColumn item in columns)
            {
                Columns.Remove(item);
            }
            // Example: with a start index of 3 but only 2 columns left after removal, insertion
            // starts at 2.
            startColumnIndex = Math.Min(startColumnIndex, Columns.Count);
            RuleEditorViewModel rulesViewModel = DataContext as RuleEditorViewModel;
            // Without a current rule set no columns are generated, and the reserved width is kept
            // for a later rebuild.
            if (rulesViewModel != null && rulesViewModel.Current != null)
            {
                Lorvenia.SettingConverter.Rules.Parser.ExpressionParser exprParser = rulesViewModel.ExpressionParser;
                DataGridTemplateColumn newColumn = null;
                int i = 0;
                // With no reserved width, each column is 250 pixels. With no variable ids the
                // division gives infinity, but the loop then adds no columns.
                double conditioncolumnWidth = _reservedWidth > 0 ? _reservedWidth / rulesViewModel.Current.VariableIds.Count : 250;
                foreach (var item in rulesViewModel.Current.VariableIds)
                {
                    newColumn = new DataGridTemplateColumn();
                    newColumn.Header = CreateConditionColumn(item, rulesViewModel.SettingFileManager, i);
                    newColumn.Width = new DataGridLength(conditioncolumnWidth, DataGridLengthUnitType.Pixel);
                    // The column index is passed as the converter parameter, so each column shows
                    // its own entry from the row's list. OneWay is used because the TextBlock only
                    // displays the value.
                    Binding bind = new Binding(ConditionExpressionList)
                    {
                        Converter = new ConditionExpressionConverter()
                        {
                            Parser = exprParser
                        },
                        ConverterParameter = i,
                        Mode = BindingMode.OneWay
                    };
                    FrameworkElementFactory element = new FrameworkElementFactory(typeof(TextBlock));

                    element.SetBinding(TextBlock.TextProperty, bind);
                    // The same text is used as the tooltip, so a trimmed expression can still be
                    // read in full.
                    element.SetBinding(TextBlock.ToolTipProperty, bind);
                    element.SetValue(TextBlock.TextWrappingProperty, TextWrapping.Wrap);
                    element.SetValue(TextBlock.TextTrimmingProperty, TextTrimming.CharacterEllipsis);

                    DataTemplate template = new DataTemplate();
                    template.VisualTree = element;


                    newColumn.CellTemplate = template;
                    // Inserting at the start index plus i keeps the generated columns together and
                    // in variable order.
                    Columns.Insert(startColumnIndex + i, newColumn);
                    i++;
                }
                // Cleared so that the next rebuild measures the widths of the columns it removes.
                _reservedWidth = 0;
            }

            // Same steps as the rule-editor case, except that each converter is also kept in
            // Converters.
            MatrixRuleEditorViewModel matrixRulesViewModel = DataContext as MatrixRuleEditorViewModel;
            if (matrixRulesViewModel != null && matrixRulesViewModel.Current != null)
            {
                Lorvenia.SettingConverter.Rules.Parser.ExpressionParser exprParser = matrixRulesViewModel.ExpressionParser;
                DataGridTemplateColumn newColumn = null;
                int i = 0;
                double conditioncolumnWidth = _reservedWidth > 0 ? _reservedWidth / matrixRulesViewModel.Current.VariableIds.Count : 250;
                foreach (var item in matrixRulesViewModel.Current.VariableIds)
                {
                    newColumn = new DataGridTemplateColumn();
                    newColumn.Header = CreateConditionColumn(item, matrixRulesViewModel.SettingFileManager, i);
                    newColumn.Width = new DataGridLength(conditioncolumnWidth, DataGridLengthUnitType.Pixel);

                    ConditionExpressionConverter converter = new ConditionExpressionConverter();
                    converter.Parser = exprParser;
                    Converters.Add(converter);
                    Binding bind = new Binding(ConditionExpressionList)
                    {
                        Converter = converter,
                        ConverterParameter = i,
                        Mode = BindingMode.OneWay
                    };
                    FrameworkElementFactory element = new FrameworkElementFactory(typeof(TextBlock));

                    element.SetBinding(TextBlock.TextProperty, bind);
                    element.SetBinding(TextBlock.ToolTipProperty, bind);
                    element.SetValue(TextBlock.TextWrappingProperty, TextWrapping.Wrap);
                    element.SetValue(TextBlock.TextTrimmingProperty, TextTrimming.CharacterEllipsis);

                    DataTemplate template = new DataTemplate();
                    template.VisualTree = element;


                    newColumn.CellTemplate = template;

                    Columns.Insert(startColumnIndex + i, newColumn);
                    i++;
                }
                _reservedWidth = 0;
            }
            // The base handler runs only after the generated columns are in place.
            base.OnItemsSourceChanged(oldValue, newValue);
        }

        /// <summary>
        /// Builds a two-column header Grid with wrapped text on the left and stacked remove and
        /// edit buttons in an auto-width column on the right. If the id parses and the manager
        /// finds a setting, the text is the setting's preview string, a colon and the parsed
        /// property. Otherwise the raw id is shown.
        /// </summary>
        private object CreateConditionColumn(string columnHeader, Lorvenia.SettingConverter.SettingFiles.ISettingFileManager settingFileManager, int columnNo)
        {
            Grid grid = new Grid();
            grid.ColumnDefinitions.Add(new ColumnDefinition());
            grid.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(1, GridUnitType.Auto) });
            // The tooltip stays as the raw id unless a setting is found.
            grid.ToolTip = columnHeader;
            grid.VerticalAlignment = VerticalAlignment.Center;

            string newColumnHeader = columnHeader;
            // These stay empty when the id is empty, cannot be parsed or names no setting, and
            // they are passed on empty in the command parameter.
            string fullName = string.Empty;
            string property = string.Empty;
            if (!string.IsNullOrEmpty(columnHeader))
            {
                IItemId id = ItemId.ParseSettingIdentifier(columnHeader);
                if (id != null)
                {
                    property = id.ItemProperty;
                    Setting val = settingFileManager.GetSetting(id);
                    if (val != null)
                    {
                        string text = val.ToFormattedString(OperandFormat.Preview);
                        fullName = val.FullDisplayName;
                        // For example, preview text X and property Y give "X : Y".
                        newColumnHeader = text + ' ' + ':' + ' ' + property;
                        grid.ToolTip = newColumnHeader;
                    }
                }
            }

            TextBlock textHeader = new TextBlock()
            {
                Text = newColumnHeader,
                TextWrapping = TextWrapping.Wrap,
                Margin = new Thickness(0, 5, 0, 0)
            };

            Button remButton = new Button()
            {
                Height = IconSize,
                Width = IconSize,
                Margin = new Thickness(0, 0, 0, 0),
                BorderThickness = new Thickness(0, 0, 0, 0),
                Background = Brushes.Transparent
            };
            // FindAncestor at level 1 finds the nearest DataGrid above the header, and the command
            // is read from that grid's DataContext.
            Binding bindRem = new Binding(RemoveConditionBindingKey)
            {
                RelativeSource = new RelativeSource(
                        RelativeSourceMode.FindAncestor,
                        typeof(DataGrid), 1)
            };

            remButton.SetBinding(Button.CommandProperty, bindRem);
            // Both buttons share this one dictionary. It holds the condition index as text, the
            // raw id, the full display name and the property.
            Dictionary<string, string> cmdParameterSet = new Dictionary<string, string>();
            cmdParameterSet.Add("ConditionIndex", columnNo.ToString());
            cmdParameterSet.Add("Id", columnHeader);
            cmdParameterSet.Add("Fullname", fullName);
            cmdParameterSet.Add("Property", property);
            remButton.CommandParameter = cmdParameterSet;

            // The icons load from the Assets folder of the Lorvenia.UI assembly through a pack
            // URI.
            Image iconMinus = new Image
            {
                Source = new BitmapImage(new Uri(AssetsPath + IconMinus)),
                Margin = new Thickness(0),
            };
            remButton.Content = iconMinus;
            remButton.ToolTip = Properties.Resources.LabelRemoveCondition;

            Button editButton = new Button()
            {
                Height = IconSize+1,
                Width = IconSize+1,
                Margin = new Thickness(0, 5, 0, 0),
                BorderThickness = new Thickness(0, 0, 0, 0),
                Background = Brushes.Transparent
            };
            // Reuses the remove binding's RelativeSource, so both commands come from the same
            // ancestor.
            Binding bindEdit = new Binding(EditConditionBindingKey)
            {
                RelativeSource = bindRem.RelativeSource
            };

            editButton.SetBinding(Button.CommandProperty, bindEdit);

            editButton.CommandParameter = cmdParameterSet;

            Image iconEdit = new Image
            {
                Source = new BitmapImage(new Uri(AssetsPath + IconEdit)),
                Margin = new Thickness(0),
            };
            editButton.Content = iconEdit;
            editButton.ToolTip = Properties.Resources.LabelEdit;

            StackPanel conditionSp = new StackPanel() { Margin = new Thickness(3, 5, 3, 5), VerticalAlignment=VerticalAlignment.Center };
            conditionSp.Children.Add(remButton);
            conditionSp.Children.Add(editButton);
            // The buttons go in the auto-width column; the text panel stays in column 0 by
            // default.
            Grid.SetColumn(conditionSp, 1);

            StackPanel sp = new StackPanel() { VerticalAlignment = VerticalAlignment.Top, Margin = new Thickness(0) };
            sp.Children.Add(textHeader);

            grid.Children.Add(sp);
            grid.Children.Add(conditionSp);

            return grid;
        }
    }
}
