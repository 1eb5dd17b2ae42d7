/*
 * Presents one SettingRule to the rule editor as bindable properties and rewrites its condition
 * and result expressions when they are edited. The condition is held as a tree: a Condition node
 * whose child is a multary operation such as And or Or, optionally wrapped in a Not, whose
 * children are Subcondition nodes, one per variable column. Negation and Operand read this shape.
 * Each edit splits the subconditions out with GetSplitConditionExpression, changes that list, then
 * rebuilds the whole tree with ExpressionFactory and assigns it back to Current. Editing goes
 * through modal editor dialogs opened by the window service, with context taken from ViewModel.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows.Input;
using AutoMapper;
using Lorvenia.Data.DeviceModels;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Consts;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Interface.Views;
using Lorvenia.MVVM.ViewModels.Startup;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Operations;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.SettingFiles;
using Lorvenia.MVVM.Base;

namespace Lorvenia.MVVM
{
    public class RuleWrapper : WindowBehaviour
    {
        private readonly IWindowService _windowService;
        private readonly IResourceService _resourceService;
        private readonly IMapper _mapper;

        /// <summary>
        /// Editor view model that supplies the variable columns, source and P5 groups, files,
        /// expression parser and rules view used by the dialogs. Most members dereference it
        /// without a null check, so it must be set before they run.
        /// </summary>
        private ISettingRuleEditorViewModel _viewModel;

        public ICommand EditResultExpressionCommand { get; set; }
        /// <summary>
        /// The wrapped rule. Every condition rewrite replaces its ConditionExpression with a
        /// freshly built tree rather than changing nodes in place.
        /// </summary>
        public SettingRule Current { get; set; }

        public object RuleSelected { get; set; }

        public ISettingRuleEditorViewModel ViewModel
        {
            get
            {
                return _viewModel;
            }
            set
            {
                _viewModel = value;
            }
        }

        /// <summary>
        /// True only when the editor's current item has at least one variable id.
        /// RemoveSubcondition and AddEmptySubcondition raise its change notification after
        /// rebuilding the condition.
        /// </summary>
        public bool OperationsEnabled 
        { 
           get
            {
                if (_viewModel.Current.VariableIds.Count == 0)
                {
                    return false;
                }
                return true;
            }
        }

        /// <summary>
        /// Formatted with the Generic format for display. EditResultExpressionCommandHandler raises
        /// its change notification after the dialog closes.
        /// </summary>
        public string ResultExpression
        {
            get
            {
                return Current.ResultExpression.ToFormattedString(OperandFormat.Generic);
            }
        }

        /// <summary>
        /// Builds a new collection from the current tree on every read, so adding to or removing
        /// from the returned collection does not change the rule.
        /// </summary>
        public ObservableCollection<IOperand> ConditionExpressionList
        {
            get
            {
                return GetSplitConditionExpression((IOperation)Current.ConditionExpression);
            }
        }

        /// <summary>
        /// Offset of the first condition column within the column index that EditSubcondition
        /// receives. With 2 variables, indexes 3 and 4 map to subconditions 0 and 1.
        /// </summary>
        private int ConditionColumnStartIndex = 3;

        /// <summary>
        /// Prefix and suffix that ParseSubcondition strips from a formatted Subcondition node to
        /// get the inner expression text.
        /// </summary>
        private string subconditionPatternStart = "subcondition(";

        private string subconditionPatternEnd = ")";


        /// <summary>
        /// Takes only services; Current and ViewModel are assigned afterwards through their
        /// properties.
        /// </summary>
        public RuleWrapper(IWindowService windowService, IResourceService resourceService, IMapper mapper)
        {
            // Set commands
            this._windowService = windowService;
            this._resourceService = resourceService;
            this._mapper = mapper;
            EditResultExpressionCommand = new DelegateCommand<object>(EditResultExpressionCommandHandler);
        }

        /// <summary>
        /// True when the child of the Condition node is a Not node. Operand,
        /// GetSplitConditionExpression and the rebuild methods use this to decide whether to step
        /// one level deeper to reach the multary operation.
        /// </summary>
        public bool Negation
        {
            get
            {
                if (Current.ConditionExpression != null)
                {
                    if (((IOperation)Current.ConditionExpression).GetOperand(0).Type == OperandType.Not)
                    {
                        return true;
                    }
                    return false;
                }
                return false;
            }
            // Each assignment adds or removes exactly one Not level without comparing against the
            // current value: true wraps the Condition's child in Not, false takes the child of the
            // existing Not. Either way the tree is re-rooted in a new Condition node.
            set
            {
                // get first operand
                IOperand condition1 = ((IOperation)Current.ConditionExpression).GetOperand(0);

                // switch if state changed
                if(value)
                {
                    // Create new negated operand
                    IBoolScalarOperand cond = ExpressionFactory.CreateUnaryOperation(OperandType.Not, condition1) as IBoolScalarOperand;

                    // Add actual expression
                    Current.ConditionExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Condition, cond) as IBoolScalarOperand;
                }
                else
                {
                    // get actual operand
                    condition1 = ((IOperation)condition1).GetOperand(0);

                    // Add actual expression
                    Current.ConditionExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Condition, condition1) as IBoolScalarOperand;
                }

                // Operand's getter depends on whether a Not sits in the path, so its binding is
                // refreshed.
                OnPropertyChanged("Operand");
            }
        }

        /// <summary>
        /// Returns the type of the multary operation under Condition, skipping the Not node when
        /// negated. For example, Condition(Not(Or(...))) yields Or.
        /// </summary>
        public OperandType Operand
        {
            get
            {
                IOperand condition1 = ((IOperation)Current.ConditionExpression).GetOperand(0);

                if(Negation)
                {
                    // get actual operand
                    condition1 = ((IOperation)condition1).GetOperand(0);
                }

                return condition1.Type;
            }
            // Changes the operation type while keeping its children. All operands of the existing
            // operation are copied in order into a new operation of the given type, the Not is
            // re-added if present, and a new Condition root is assigned.
            set
            {
                IOperand condition1 = ((IOperation)Current.ConditionExpression).GetOperand(0);

                if (Negation)
                {
                    // get actual operand
                    condition1 = ((IOperation)condition1).GetOperand(0);
                }

                // Get count of operands
                int countOperands = ((IOperation)condition1).GetOperandCount();

                // cast to conditional expression
                ObservableCollection<IOperand> operads = new ObservableCollection<IOperand>();

                // Parse subconditions
                for (int i = 0; i < countOperands; i++)
                {
                    IOperand operand = ((IOperation)condition1).GetOperand(i);
                    operads.Add(operand);
                }

                // Create new operation
                IBoolScalarOperand cond = ExpressionFactory.CreateMultaryOperation(value, operads) as IBoolScalarOperand;

                // add negation
                if (Negation)
                {
                    // Negation still reflects the old tree here because
                    // Current.ConditionExpression is replaced only afterwards. Reassigning it
                    // first would drop the Not.
                    cond = ExpressionFactory.CreateUnaryOperation(OperandType.Not, cond) as IBoolScalarOperand;
                }

                // Add actual expression
                Current.ConditionExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Condition, cond) as IBoolScalarOperand;
            }
        }

        public string Comment
        {
            get
            {
                return Current.Comment;
            }
            set
            {
                Current.Comment = value;
            }
        }

        /// <summary>
        /// Exposes the rule's integer ValueIndex as text.
        /// </summary>
        public string ResultIndex
        {
            get
            {
                return Current.ValueIndex.ToString();
            }
            set
            {
                int num = Current.ValueIndex;
                // int.TryParse sets num to 0 when the text is not a valid integer, so such input
                // stores 0 rather than keeping the previous index.
                int.TryParse(value, out num);
                Current.ValueIndex = num;
            }
        }

        /// <summary>
        /// Gives one display string per subcondition, in the same order as ConditionExpressionList,
        /// so list positions line up with condition columns.
        /// </summary>
        public ObservableCollection<string> ConditionExpressionStringList
        {
            get
            {
                ObservableCollection<string> resultStrings = new ObservableCollection<string>();

                foreach (var operand in ConditionExpressionList)
                {
                    string tmpString = string.Empty; 
                    
                    // Any exception while formatting or stripping one entry leaves an empty string
                    // in its place, keeping the list length equal to the subcondition count.
                    try
                    {
                        tmpString = ParseSubcondition(operand.ToFormattedString(OperandFormat.Generic));
                    }
                    catch { }

                    resultStrings.Add(tmpString);
                }

                return resultStrings;
            }
        }

        public RuleType Type
        {
            get
            {
                return Current.Type;
            }
            set
            {
                Current.Type = value;
            }
        }

        /// <summary>
        /// Normalizes a tree whose Condition child is neither And nor Or (and not negated) into
        /// Condition(And(...)), moving the Condition node's own operands under a new And. For
        /// example, Condition(Subcondition(x)) becomes Condition(And(Subcondition(x))), the shape
        /// GetSplitConditionExpression reads.
        /// </summary>
        public void FixOperands()
        {
            if(!Negation && Operand != OperandType.And && Operand != OperandType.Or)
            {
                var condition = (IOperation)Current.ConditionExpression;

                // Get count of operands
                int countOperands = condition.GetOperandCount();

                // cast to conditional expression
                ObservableCollection<IOperand> operatns = new ObservableCollection<IOperand>();

                // Parse subconditions
                for (int i = 0; i < countOperands; i++)
                {
                    IOperand operand = condition.GetOperand(i);
                    operatns.Add(operand);
                }

                // Create new operation
                IBoolScalarOperand cond = ExpressionFactory.CreateMultaryOperation(OperandType.And, operatns) as IBoolScalarOperand;

                // Add actual expression
                Current.ConditionExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Condition, cond) as IBoolScalarOperand;
            } 

        }

        /// <summary>
        /// Returns the text between "subcondition(" and the trailing ")" when both are present,
        /// otherwise the input unchanged.
        /// </summary>
        private string ParseSubcondition(string subcondition)
        {
            string result = subcondition;

            // try to get subcondition string
            int ind = result.IndexOf(subconditionPatternStart);

            if (ind >= 0 && result.EndsWith(subconditionPatternEnd))
            {
                // The length is counted from the whole string, so the pattern is expected at the
                // start. For "subcondition(a>1)" (17 characters) this is Substring(13, 3), giving
                // "a>1".
                result = result.Substring(ind + subconditionPatternStart.Length, subcondition.Length - 1 - subconditionPatternStart.Length);
            }

            return result;
        }

        /// <summary>
        /// Handler for EditResultExpressionCommand. Its parameter is not used, and the rule edited
        /// is always Current.
        /// </summary>
        private void EditResultExpressionCommandHandler(object selectedRule)
        {
            // Variables are refreshed before the template's groups are mapped below, so the dialog
            // lists the current set.
            ViewModel.Template.RefreshVariables();

            // prepare parameter
            EditorStartupParameter param = new EditorStartupParameter();
            param.EditorType = EditorType.Value;
            param.SourceGroups = _viewModel.SourceGroups;
            param.P5Groups = _viewModel.P5Tabs;
            param.SettingFile = _viewModel.SettingFile;
            param.P5File = _viewModel.P5File;
            param.Text = Current.ResultExpression.ToString();
            param.SettingFileManager = _viewModel.SettingFileManager;

            // parse conditions
            param.VariablesGroup = _mapper.Map<List<GenericGroup>>(((SettingFile)ViewModel.Template).Root.Groups);

            // open dialog
            IEditorViewModel editor = _windowService.ShowDialog<IEditorView, IEditorViewModel>(param);

            // Not canceled
            if (editor.Canceled == false)
            {
                // The edited text is parsed as a result expression and wrapped in a Result node,
                // just as conditions are wrapped in a Condition node.
                IOperand result = this._viewModel.ExpressionParser.ParseResultExpression(editor.Text.Trim());

                Current.ResultExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Result, result) as IScalarOperand;

                // The rules view may be null. When present, the pending edit is committed and the
                // view refreshed so the grid shows the new expression.
                _viewModel.RulesCollectionView?.CommitEdit();
                _viewModel.RulesCollectionView?.Refresh();

                _viewModel.SetModifiedState(true);
            }

            //Refresh output expression
            OnPropertyChanged("ResultExpression");
        }

        /// <summary>
        /// Removes the subcondition at a zero-based position. An index outside the list makes
        /// RemoveAt throw before the rule is touched.
        /// </summary>
        public void RemoveSubcondition(int index)
        {
            // Parse subconditions
            ObservableCollection<IOperand> operads = GetSplitConditionExpression((IOperation)Current.ConditionExpression);

            operads.RemoveAt(index);

            // The operation is never left without children: removing the last subcondition
            // replaces it with a single false one.
            if(operads.Count == 0)
            {
                // Is still empty, set as false for now
                operads.Add(ExpressionFactory.CreateUnaryOperation(OperandType.Subcondition, ExpressionFactory.CreateBoolValue("false")));
            }

            // Create new operation
            IBoolScalarOperand cond = ExpressionFactory.CreateMultaryOperation(this.Operand, operads) as IBoolScalarOperand;

            // add negation
            if (Negation && _viewModel.Current.VariableIds.Count != 0)
            {
                // The Not is kept only while the editor's current item still has variable columns;
                // with none, the rebuilt condition is not negated. Operand and Negation are read
                // from the old tree because Current is replaced only below.
                cond = ExpressionFactory.CreateUnaryOperation(OperandType.Not, cond) as IBoolScalarOperand;
            }

            // Add new expression
            Current.ConditionExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Condition, cond) as IBoolScalarOperand;

            OnPropertyChanged("OperationsEnabled");
        }

        /// <summary>
        /// Appends a false Subcondition after the existing ones. variablesCount only decides
        /// whether the existing subconditions are kept.
        /// </summary>
        public void AddEmptySubcondition(int variablesCount)
        {
            // Parse subconditions
            ObservableCollection<IOperand> operads = new ObservableCollection<IOperand>();
            // With no variable columns the existing subconditions are discarded, and the rule
            // starts again from a single false subcondition. As in RemoveSubcondition, the
            // negation is reapplied, and Operand and Negation read the old tree before it is
            // replaced.
            if (variablesCount != 0)
            {
                operads = GetSplitConditionExpression((IOperation)Current.ConditionExpression);
            }

            // The new subcondition is the literal false until it is replaced through
            // EditSubcondition.
            operads.Add(ExpressionFactory.CreateUnaryOperation(OperandType.Subcondition, ExpressionFactory.CreateBoolValue("false")));

            // Create new operation
            IBoolScalarOperand cond = ExpressionFactory.CreateMultaryOperation(this.Operand, operads) as IBoolScalarOperand;

            // add negation
            if (Negation && _viewModel.Current.VariableIds.Count != 0)
            {
                cond = ExpressionFactory.CreateUnaryOperation(OperandType.Not, cond) as IBoolScalarOperand;
            }

            // Add new expression
            Current.ConditionExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Condition, cond) as IBoolScalarOperand;

            OnPropertyChanged("OperationsEnabled");
        }

        /// <summary>
        /// Opens the condition editor for a grid column and writes the result into the matching
        /// subcondition. Returns true only when the dialog was confirmed and the subcondition was
        /// replaced. Columns outside the condition range, positions past the last subcondition and
        /// cancellation all return false.
        /// </summary>
        public bool EditSubcondition(int index, int variableCount)
        {
            // With ConditionColumnStartIndex 3 and variableCount 2, index 4 passes and maps to
            // subcondition 1, while index 2 or 5 returns false.
            if (index >= ConditionColumnStartIndex && index < ConditionColumnStartIndex + variableCount)
            {
                // it is a condition column
                int activeCondColumn = (index - ConditionColumnStartIndex);
                if (activeCondColumn < ConditionExpressionStringList.Count)
                {
                    // it is a condition
                    ViewModel.Template.RefreshVariables();

                    // prepare parameter
                    EditorStartupParameter param = new EditorStartupParameter();
                    param.EditorType = EditorType.Condition;
                    param.SourceGroups = _viewModel.SourceGroups;
                    param.P5Groups = _viewModel.P5Tabs;
                    param.SettingFile = _viewModel.SettingFile;
                    param.P5File = _viewModel.P5File;
                    // The dialog starts from the unformatted ToString text with the subcondition
                    // wrapper stripped. The variable id at the same position is passed as
                    // ConditionSetting, so VariableIds and the subcondition list are indexed in
                    // step.
                    param.Text = ParseSubcondition(ConditionExpressionList[activeCondColumn].ToString());
                    param.SettingFileManager = _viewModel.SettingFileManager;

                    param.ConditionSetting = _viewModel.Current.VariableIds[activeCondColumn];

                    // parse conditions
                    param.VariablesGroup = _mapper.Map<List<GenericGroup>>(((SettingFile)ViewModel.Template).Root.Groups);

                    // open dialog
                    IEditorViewModel editor = _windowService.ShowDialog<IEditorView, IEditorViewModel>(param);

                    // Not canceled
                    if (editor.Canceled == false)
                    {
                        // Parse subconditions
                        ObservableCollection<IOperand> operads = GetSplitConditionExpression((IOperation)Current.ConditionExpression);

                        // check if operand can be directly replaced
                        if (operads.Count > activeCondColumn || ((operads.Count == 1) && (activeCondColumn == 0)))
                        {
                            // The tree is split again after the dialog closes, and the parsed text
                            // replaces only the chosen position. Operand and the negation are then
                            // carried over from the old tree before Current is reassigned.
                            IOperand expr = _viewModel.ExpressionParser.ParseConditionExpression(editor.Text.Trim());

                            // Replace expression
                            IOperand condition = ExpressionFactory.CreateUnaryOperation(OperandType.Subcondition, expr);

                            // Add actual expression
                            operads[activeCondColumn] = condition;

                            // Create new operation
                            IBoolScalarOperand cond = ExpressionFactory.CreateMultaryOperation(this.Operand, operads) as IBoolScalarOperand;

                            // add negation
                            if (Negation)
                            {
                                cond = ExpressionFactory.CreateUnaryOperation(OperandType.Not, cond) as IBoolScalarOperand;
                            }

                            // Add new expression
                            Current.ConditionExpression = ExpressionFactory.CreateUnaryOperation(OperandType.Condition, cond) as IBoolScalarOperand;

                            OnPropertyChanged("ConditionExpressionStringList");

                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Returns the Subcondition children of the multary operation under the given Condition
        /// node, stepping through a Not when negated. Children of any other type are skipped, so
        /// the result can be shorter than the operation's operand count.
        /// </summary>
        private ObservableCollection<IOperand> GetSplitConditionExpression(IOperation condition)
        {
            ObservableCollection<IOperand> result = new ObservableCollection<IOperand>();

            // assumed: first operand is always "AND"
            // Get count of operands
            int countOperands = condition.GetOperandCount();

            // cast to conditional expression
            IOperation condEx = condition.GetOperand(0) as IOperation;
            // Negation is read from Current rather than from the condition argument, so the
            // argument is expected to be Current.ConditionExpression, as it is at each call here.
            if (Negation)
            {
                condEx = condEx.GetOperand(0) as IOperation;
            }
            countOperands = condEx.GetOperandCount();
            if (countOperands > 0)
            {
                // Parse subconditions
                for (int i = 0; i < countOperands; i++)
                {
                    if (condEx.GetOperand(i).Type == OperandType.Subcondition)
                    {
                        IOperand operand = condEx.GetOperand(i);
                        result.Add(operand);
                    }
                }
            }

            return result;
        }
    }
}
