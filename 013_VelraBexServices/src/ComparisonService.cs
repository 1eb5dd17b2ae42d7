/*
 * Builds a side-by-side comparison model of two parameter databases for display.
 * GetComparisonModel seeds the folder list from the described folders and then calls
 * FillComparisonModel. That method first applies the visibility and operation-delay hiding rules
 * to both databases. It then walks the non-hidden groups of the left database and afterwards those
 * of the right, merging each into shared folder, group, table, section, setting-group, IEC 103 and
 * Profibus models looked up by name or position. The left pass fills left values and, where the
 * right database has a matching parameter, right values too. The right pass mainly adds the items
 * the left pass never created, so the two passes must run in that order.
 */
using DataModel.G5;
using DataModel.G5.ArcAEM;
using DataModel.IEC103;
using DataModel.Matrix;
using VelraBex.Common.Utils;
using VelraBex.Infrastructure.Consts;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Enums.Comparison;
using VelraBex.Services.Domain;
using VelraBex.Services.Domain.Comparison;
using VelraBex.Services.Domain.Comparison.IecDataConfig;
using VelraBex.Services.Interfaces;
using RelayCom.Utils;
using RelayCom.VepsetStack;
using RelayCom.VS4Codecs;
using System;
using System.Collections.Generic;
using System.Linq;

namespace VelraBex.Services
{
    /// <summary>
    /// Provide possibility to compare 2 ParameterDB objects.
    /// </summary>
    public class ComparisonService : IComparisonService
    {
        /// <summary>
        /// Injected collaborators. The matrix service parses matrix-type groups and FLAGGED ranges,
        /// the visibility and hiding services run once per database before it is walked.
        /// </summary>
        private IComparisonMatrixService comparisonMatrixService;
        private IVisibilityRulesService visibilityRulesService;
        private IOperationDelayHidingService operationDelayHidingService;
        /// <summary>
        /// Pads IEC 103 row indexes to three digits, so row 7 is shown as "007" and row 12 as
        /// "012".
        /// </summary>
        private const string IndexFormat = "000";

        public ComparisonService(IVisibilityRulesService visibilityRulesService, IOperationDelayHidingService operationDelayHidingService, IComparisonMatrixService matrixService)
        {
            comparisonMatrixService = matrixService;
            this.visibilityRulesService = visibilityRulesService;
            this.operationDelayHidingService = operationDelayHidingService;
        }

        /// <summary>
        /// Folders are created from the descriptions first, so their display names and visibility
        /// come from the descriptions. Folders met later that have no description get their own
        /// name as display name. The two input-signal arrays are handed on to the logic group
        /// models so each side's logic usage can be checked.
        /// </summary>
        public ComparisonModel GetComparisonModel(ParameterDB leftParameters, string leftViewName, ParameterDB rightParameters,
            string rightViewName, IEnumerable<DescriptedFolder> foldersWithDescription,
            string[] leftInputSignalsUsedInLogic, string[] rightInputSignalsUsedInLogic, bool sysMode)
        {
            ComparisonModel comparisonModel = new ComparisonModel();
            // Each described folder becomes one FolderModel; a duplicate folder name here would
            // later make the SingleOrDefault lookup in AddComparisonParameters throw.
            foreach (DescriptedFolder folder in foldersWithDescription)
            {
                FolderModel folderModel = new FolderModel()
                {
                    Name = folder.Name,
                    DisplayName = folder.Description,
                    IsVisibile = DescriptedFolder.IsVisible(folder.Description, sysMode)
                };
                comparisonModel.Folders.Add(folderModel);
            }
            // Filling happens after all described folders exist, so groups land in those folders
            // rather than in auto-created ones.
            FillComparisonModel(leftParameters, rightParameters, comparisonModel, leftInputSignalsUsedInLogic, rightInputSignalsUsedInLogic);
            return comparisonModel;
        }

        /// <summary>
        /// Rules are applied to both databases before either is walked, so flags changed by the
        /// rules are seen both in each pass's own parameters and in the lookups into the other
        /// database. The left pass runs first with firstSide true and marks shared items as Both.
        /// The right pass runs with the databases and signal arrays swapped and firstSide false,
        /// which leaves models created on the left untouched and creates RightOnly models for the
        /// rest.
        /// </summary>
        private void FillComparisonModel(ParameterDB left, ParameterDB right, ComparisonModel comparisonModel, string[] leftInputSignalsUsedInLogic, string[] rightInputSignalsUsedInLogic)
        {
            ApplySomeRulesBeforeComparison(left);
            ApplySomeRulesBeforeComparison(right);
            // Left pass: the first database is the left one, its status is Left, and the right
            // database is used only for lookups by item name.
            AddComparisonParameters(left.GetGroupList().Where(p => !p.IsHidden).ToList(), left, right, true, ComparisonStatus.Left, comparisonModel, leftInputSignalsUsedInLogic, rightInputSignalsUsedInLogic);
            // Right pass: the arguments are mirrored, including the order of the input-signal
            // arrays, so inside AddComparisonParameters "first" always means the side currently
            // being walked.
            AddComparisonParameters(right.GetGroupList().Where(p => !p.IsHidden).ToList(), right, left, false, ComparisonStatus.Right, comparisonModel, rightInputSignalsUsedInLogic, leftInputSignalsUsedInLogic);
        }
        /// <summary>
        /// Runs the visibility-dependency and operation-delay hiding rules on the groups that are
        /// not hidden. It then links every group that has a VS_Parameter into the ConnectedPGroups
        /// list of each of its child parameters. The Contains check keeps that list free of
        /// duplicates when the method runs again on the same database.
        /// </summary>
        private void ApplySomeRulesBeforeComparison(ParameterDB parameterDb)
        {
            List<PGroup> groups = parameterDb.GetGroupList();
            List<PGroup> sourceGroups = groups.Where(p => !p.IsHidden).ToList();
            // The two rule services receive the same filtered list; hidden groups are not passed
            // to either of them.
            visibilityRulesService.ApplyVisibilityDependencyRules(sourceGroups);
            operationDelayHidingService.ApplyOperationDelayHidingForGroupSettings(sourceGroups);
            // This loop covers all groups, hidden ones included, unlike the rule calls above it.
            foreach (PGroup group in groups.Where(g => g.VS_Parameter != null))
            {
                foreach (Parameter parameter in group.VS_Parameter.ChildItems)
                {
                    if (!parameter.ConnectedPGroups.Contains(group))
                    {
                        parameter.ConnectedPGroups.Add(group);
                    }
                }
            }
        }

        /// <summary>
        /// Merges one side's groups into the model. For each group it finds or creates the folder
        /// model and the group model, then chooses how to read the group's parameters by view type.
        /// Matrix and IEC groups are handed off whole, logic groups get extra input-signal
        /// parameters, and mimic groups swap in the mimic parameters. Everything else goes through
        /// an index-driven loop in which literal marker parameters decide how many following
        /// entries form a table, section, setting group or schedule.
        /// </summary>
        private void AddComparisonParameters(List<PGroup> sourceGroups, ParameterDB firstParameters,
            ParameterDB secondParameters, bool firstSide, ComparisonStatus newStatus, ComparisonModel comparisonModel, string[] firstInputSignalsUsedInLogic, string[] secondInputSignalsUsedInLogic)
        {
            foreach (PGroup group in sourceGroups)
            {
                // Folders are matched by the group's Folder string; SingleOrDefault throws if two
                // folder models share that name.
                FolderModel folderModel = comparisonModel.Folders.SingleOrDefault(p => p.Name == group.Folder);
                // A group whose folder was not described gets a folder named after itself, with
                // the folder name reused as display name and visibility left at its default.
                if (folderModel == null)
                {
                    folderModel = new FolderModel()
                    {
                        Name = group.Folder,
                        DisplayName = group.Folder
                    };
                    comparisonModel.Folders.Add(folderModel);
                }
                // Group models are keyed by the group's VS_Parameter item name, so on the right
                // pass a group already created by the left pass is reused and filled further.
                GroupModel groupModel = folderModel.Groups.SingleOrDefault(p => p.Name == group.VS_Parameter.ItemName);
                // Remembered because the logic branch below treats a group created in this pass
                // differently from one reused from the left pass.
                bool isNewGroupModel = groupModel == null;
                if (groupModel == null)
                {
                    // The other database's parameter of the same name is looked up only to supply
                    // the tooltip; it is null when that database lacks the group.
                    Parameter secondParameter = secondParameters.FindParameter(group.VS_Parameter.ItemName);
                    // The concrete model type follows the view type: advanced logic groups keep
                    // both configuration structures and logic groups keep both input-signal
                    // arrays.
                    if (group.ViewType == ParameterFlag.ADVANCED_LOGIC_UI)
                    {
                        groupModel = new AdvancedLogicGroupModel(firstParameters.ConfigurationStructure, secondParameters.ConfigurationStructure);
                    }
                    else if (group.ViewType == ParameterFlag.LOGIC_UI)
                    {
                        groupModel = new LogicGroupModel(firstInputSignalsUsedInLogic, secondInputSignalsUsedInLogic);
                    }
                    else
                    {
                        groupModel = new GroupModel();
                    }
                    groupModel.Name = group.VS_Parameter.ItemName;
                    // The translated description wins over the plain description when it is
                    // present.
                    groupModel.DisplayName = group.VS_Parameter.TranslatedDescription ?? group.VS_Parameter.Description;
                    // The tooltip shows the other side's description, or null when the other side
                    // has no such parameter.
                    groupModel.ToolTip = secondParameter?.TranslatedDescription ?? secondParameter?.Description;
                    groupModel.ViewType = group.ViewType;
                    folderModel.Groups.Add(groupModel);
                }
                // ToList makes a separate list, so the input-signal and mimic parameters added
                // below do not change the group's own ChildItems.
                List<Parameter> parameters = group.VS_Parameter.ChildItems.ToList();
                if (group.ViewType == ParameterFlag.LOGIC_UI)
                {
                    // Logic groups also compare the parameters behind the matrix input signals of
                    // the side being walked. A signal is taken only when its lower-layer data is a
                    // DBItem and the logic model reports it as used. The flag passed is true on
                    // the left pass and for a group first created on the right pass. It is false
                    // only when the right pass reuses a group created on the left.
                    if (firstParameters.Device.MatrixCodec != null)
                    {
                        foreach (Signal inputSignal in firstParameters.Device.MatrixCodec.GetOutputMatrix().InputSignals)
                        {
                            var dBItem = inputSignal.LowerLayerData as DBItem;
                            if (dBItem != null && (groupModel as LogicGroupModel).IsInputSignalUsedInLogic(firstSide || isNewGroupModel, inputSignal.DbName))
                            {
                                parameters.Add(dBItem.Parameter);
                            }
                        }
                    }
                }
                else if (ComparisonHelper.IsMatrixViewType(group.ViewType) )
                {
                    // Matrix view types are parsed entirely by the matrix service starting at
                    // position 0; the end position it reports is not needed because continue skips
                    // the per-parameter loop.
                    DBItem dBItem = group.VS_Parameter.CommObject as DBItem;
                    int startPosition = 0;
                    int endPosition = 0;
                    comparisonMatrixService.ParseMatrix(firstParameters, secondParameters, newStatus, dBItem, startPosition, out endPosition, groupModel);
                    continue;
                }
                else if (group.ViewType == ParameterFlag.IEC_UI)
                {
                    // IEC groups read the group's own ChildItems rather than the copied list and
                    // also skip the per-parameter loop.
                    List<Parameter> internalParameters = group.VS_Parameter.ChildItems;
                    ParseIecDataConfig(newStatus, internalParameters, groupModel);
                    continue;
                }
                else if (group.ViewType == ParameterFlag.MIMICS_CFG_UI)
                {
                    // Mimic groups compare the mimic items' children instead of the group's own
                    // children.
                    parameters = GetInternalMimicsParameters(group, firstSide, firstParameters, secondParameters);
                }
                // The index is advanced inside the loop, because some branches consume several
                // entries at once. Every branch must move it forward or the loop never ends.
                // Ordinary parameters are added one by one, while literal parameters are markers
                // whose flag selects the handler.
                for (int parametersIdx = 0; parametersIdx < parameters.Count;)
                {
                    Parameter parameter = parameters[parametersIdx];
                    if (!parameter.IsLiteral)
                    {
                        AddParameter(secondParameters, firstSide, newStatus, parameter, groupModel);
                        parametersIdx++;
                        continue;
                    }
                    switch (parameter.VepsetFlag)
                    {
                        case ParameterFlag.VISIBILITY_RULE:
                        case ParameterFlag.VISIBILITY_INVERSION_RULE:
                        case ParameterFlag.VISIBILITY_OR_RULE:
                            // For the visibility rules, the helper returns an index and the loop
                            // moves one step past it. The read-only, AC-only and availability
                            // rules below use the returned index without that extra step.
                            parametersIdx = DependencyRuleHelper.AvoidDependencyRule(parameters, parametersIdx, parameter.VepsetFlag);
                            parametersIdx++;
                            break;
                        case ParameterFlag.READ_ONLY_RULE:
                        case ParameterFlag.AC_ONLY_RULE:
                        case ParameterFlag.AVAIL_RULE:
                            parametersIdx = DependencyRuleHelper.AvoidDependencyRule(parameters, parametersIdx, parameter.VepsetFlag);
                            break;
                        case ParameterFlag.SETTING_GROUP:
                            {
                                // FetchSettingGroup leaves the index on the last entry it
                                // consumed, or one before the next literal, so the following
                                // increment lands on the next unread entry.
                                FetchSettingGroup(group, parameters, ref parametersIdx, secondParameters, firstSide, newStatus, groupModel);
                                parametersIdx++;
                            }
                            break;
                        case ParameterFlag.TIME_SCHEDULE_SETTING:
                            // A time schedule marker is skipped together with the one entry after
                            // it. A week schedule marker is skipped together with the five entries
                            // after it.
                            parametersIdx += 2;
                            break;
                        case ParameterFlag.WEEK_SCHEDULE_SETTING:
                            parametersIdx += 6;
                            break;
                        case ParameterFlag.TABLE:
                            {
                                // The table handlers leave the index on the last consumed entry.
                                // After the table's columns are known, its row count and read-only
                                // state are recomputed from those columns.
                                TableParameterModel tableParameterModel = FetchTable(parameters, ref parametersIdx, secondParameters, firstSide, newStatus, groupModel);
                                UpdateTableLength(tableParameterModel);
                                UpdateTableAccessibility(tableParameterModel);
                                parametersIdx++;
                            }
                            break;
                        case ParameterFlag.TABLE_ARC_AEM:
                            {
                                TableParameterModel tableParameterModel = FetchArcAemTable(group, parameters, ref parametersIdx, secondParameters, firstSide, newStatus, groupModel);
                                UpdateTableLength(tableParameterModel);
                                UpdateTableAccessibility(tableParameterModel);
                                parametersIdx++;
                            }
                            break;
                        case ParameterFlag.IEC103ASDUTAB:
                        case ParameterFlag.IEC103INFO_TAB:
                            // Once an IEC 103 table marker is met, the rest of the group is
                            // skipped by jumping the index to the end of the list.
                            parametersIdx = parameters.Count; //skip all iec103 next parameters. They will be processed before
                            break;
                        // The entry right after a SECTION marker is added as an ordinary parameter
                        // and then retyped as a header row. AddParameter returns null when the
                        // entry is not comparable or already present, and then nothing is retyped.
                        case ParameterFlag.SECTION:
                            parametersIdx++;
                            if (parametersIdx < parameters.Count)
                            {
                                BasicParameterModel tabNameParam = AddParameter(secondParameters, firstSide, newStatus, parameters[parametersIdx], groupModel);
                                if (tabNameParam != null)
                                {
                                    tabNameParam.Type = ComparisonParameterType.Header;
                                }
                            }
                            break;

                        case ParameterFlag.LANG:
                            // A LANG marker followed directly by a TABLE marker is the table's
                            // caption and is read back by FetchTable, so it is only skipped here.
                            // Any other LANG marker opens a section.
                            if (!IsTableHeader(parameters, parametersIdx))
                            {
                                ParseSection(parameters, ref parametersIdx, secondParameters, firstSide, newStatus, groupModel);
                            }
                            parametersIdx++;
                            break;

                        case ParameterFlag.FLAGGED:

                            // A FLAGGED marker hands the rest of the group to the matrix service
                            // from the current index. If the service reports an end beyond the
                            // start, walking resumes there: start 4 and end 9 resume at 9.
                            // Otherwise the group is finished: an end of 0 sets the index to the
                            // list count.
                            var dBitem = group.VS_Parameter.CommObject as DBItem;
                            {
                                int startPosition = parametersIdx;
                                int finishPosition = 0;
                                comparisonMatrixService.ParseMatrix(firstParameters, secondParameters, newStatus, dBitem, startPosition, out finishPosition, groupModel);
                                parametersIdx = (finishPosition > startPosition) ? finishPosition : parameters.Count();
                            }

                            break;
                        case ParameterFlag.PROFIBUS_LST:
                            // FetchProfibusList leaves the index on the list item it examined, so
                            // the increment moves past it.
                            FetchProfibusList(parameters, ref parametersIdx, secondParameters, newStatus, groupModel);
                            parametersIdx++;
                            break;

                        default:
                            // Literal markers with no handler are stepped over one at a time.
                            parametersIdx++;
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Decodes an ARC AEM table starting at the marker at idx into a TableParameterModel with
        /// one column per decoded column name. The first side's table is decoded from all
        /// parameters of the group. The second side's is decoded from a list holding a newly built
        /// DBItem for the second database, followed by that database's items whose names occur in
        /// this group, parsed from the same start index. The index is set to the first table's
        /// decoded end, so the caller's increment moves past the table.
        /// </summary>
        private TableParameterModel FetchArcAemTable(PGroup group, List<Parameter> parameters, ref int idx, ParameterDB secondParameters, bool firstSide, ComparisonStatus newStatus, GroupModel groupModel)
        {
            // Entries whose CommObject is not a DBItem become null elements, so positions in this
            // list match positions in the parameter list.
            List<DBItem> firstTableDbItems = parameters.Select(x => x.CommObject as DBItem).ToList();

            List<DBItem> secondTableDbItems = new List<DBItem>() { new DBItem(secondParameters) };
            secondTableDbItems.AddRange(secondParameters.GetAllDbItems().Where(x => parameters.Any(y => y.ItemName == x.ItemName)));
            
            int startIndex = idx;

            //Parse
            Table tableDecoded = TableCodec.ParseARCTable(firstTableDbItems, startIndex, out int endIndex);
            // Only the first table's end index drives the walk; the second decode's end index is
            // discarded.
            Table secondTableDecoded = TableCodec.ParseARCTable(secondTableDbItems.ToList(), startIndex, out int __);

            // Turns a column position into the ARC AEM field index. Positions 5, 6 and 7 are
            // remapped as noted below; any other position is cast directly, so column 3 becomes
            // field index 3.
            ArcAEMConfiFieldIndex ColumnNameToFieldIndex(int columnNameIndex)
            {
                switch (columnNameIndex)
                {
                    //Specific Arc AEM mapping, the reason being Operation and Restauration script cannot order their data/fields differently from the protection script
                    case 5: return ArcAEMConfiFieldIndex.Group; // Cmd is swapping with Group
                    case 6: return ArcAEMConfiFieldIndex.HoldTime; //Hold time is swapping with Cmd
                    case 7: return ArcAEMConfiFieldIndex.Cmd; // Group is swapping with Hold time
                    default: return (ArcAEMConfiFieldIndex)columnNameIndex;
                }
            }

            //Parameter mapping configuration
            Parameter mappingParam = parameters.ElementAt(1);

            // Builds the value model for one decoded column. Its name and display name come from
            // the column name, and it is Boolean when the column type code equals 2. It is
            // read-only from its first cell, or read-only when the column has no cells. Length
            // follows the same rule as SetParameterModelLength: the left value count unless the
            // column exists on the right only.
            BasicParameterModel FetchColumnParameter(int columnIdx)
            {
                BasicParameterModel columnModel = new BasicParameterModel
                {
                    Name = tableDecoded.ColumnNames[columnIdx],
                    DisplayName = tableDecoded.ColumnNames[columnIdx],
                    Type = tableDecoded.ColumnTypes[columnIdx] == 2 ? ComparisonParameterType.Boolean : ComparisonParameterType.Value,
                    IsReadOnly = tableDecoded.Cells[columnIdx].Count > 0 ? tableDecoded.Cells[columnIdx][0].IsReadOnly : true
                };
                // Every column is matched against the other side through the same item, the one at
                // position 1 of the group's parameter list.
                FillColumnValues(mappingParam, columnModel, columnIdx);
                // Both passes reach this branch, because the left pass sets firstSide and the
                // right pass has status Right.
                if (firstSide || newStatus == ComparisonStatus.Right)
                {
                    if (columnModel.Occurance != ComparisonParameterOccurrence.RightOnly)
                    {
                        columnModel.Length = columnModel.LeftValues.Length;
                    }
                    else
                    {
                        columnModel.Length = columnModel.RightValues.Length;
                    }
                }
                return columnModel;
            }

            // Fills one column the way FillParameterValues fills a parameter, but from decoded
            // cells. Each cell's string becomes a value, and the bool value array is all true, one
            // entry per cell. A column counts as Both only when the other side has the mapping
            // item, it is not hidden, and the column index lies within the other table's cell
            // count.
            void FillColumnValues(Parameter parameter, BasicParameterModel parameterModel, int column)
            {
                if (newStatus == ComparisonStatus.Left)
                {
                    parameterModel.LeftValues = parameterModel.PrimaryLeftValues = tableDecoded.Cells[column].Select(x => x.StringValue).ToArray();
                    parameterModel.LeftBoolValues = tableDecoded.Cells[column].Select(x => true).ToArray();
                    if (firstSide)
                    {
                        // The lookup uses the mapping item's name, not the column name, so all
                        // columns of one table share the same presence test.
                        Parameter secondParameter = secondParameters.FindParameter(parameter.ItemName);
                        if (secondParameter != null && !secondParameter.IsHidden && column < secondTableDecoded.Cells.Count)
                        {
                            parameterModel.ToolTip = secondTableDecoded.ColumnNames[column];
                            parameterModel.RightValues = parameterModel.PrimaryRightValues = secondTableDecoded.Cells[column].Select(x => x.StringValue).ToArray();
                            parameterModel.RightBoolValues = secondTableDecoded.Cells[column].Select(x => true).ToArray();
                            parameterModel.Occurance = ComparisonParameterOccurrence.Both;
                        }
                        else
                        {
                            parameterModel.Occurance = ComparisonParameterOccurrence.LeftOnly;
                        }
                    }
                    else
                    {
                        // On the right pass firstSide is false, so a column created there is
                        // always marked RightOnly without consulting the left table.
                        parameterModel.Occurance = ComparisonParameterOccurrence.LeftOnly;
                    }
                }
                else if (newStatus == ComparisonStatus.Right)
                {
                    parameterModel.RightValues = parameterModel.PrimaryRightValues = tableDecoded.Cells[column].Select(x => x.StringValue).ToArray();
                    parameterModel.RightBoolValues = tableDecoded.Cells[column].Select(x => true).ToArray();
                    if (firstSide)
                    {
                        Parameter secondParameter = secondParameters.FindParameter(parameter.ItemName);
                        if (secondParameter != null && !secondParameter.IsHidden && column < secondTableDecoded.Cells.Count)
                        {
                            parameterModel.DisplayName = secondTableDecoded.ColumnNames[column];
                            parameterModel.ToolTip = tableDecoded.ColumnNames[column];
                            parameterModel.LeftValues = parameterModel.PrimaryLeftValues = secondTableDecoded.Cells[column].Select(x => x.StringValue).ToArray();
                            parameterModel.LeftBoolValues = secondTableDecoded.Cells[column].Select(x => true).ToArray();
                            parameterModel.Occurance = ComparisonParameterOccurrence.Both;
                        }
                        else
                        {
                            parameterModel.Occurance = ComparisonParameterOccurrence.RightOnly;
                        }
                    }
                    else
                    {
                        parameterModel.Occurance = ComparisonParameterOccurrence.RightOnly;
                    }
                }
            }

            //Get the name of this table instance
            Parameter tableParam = parameters[idx].IsLiteral && (parameters[idx].VepsetFlag == ParameterFlag.LANG) ? parameters[idx].VepsetFlagRef : parameters[idx];
            // The table name is the group's item name, an underscore, and the marker's flag value.
            // Both passes therefore produce the same name and share one table model per group.
            string tableName = $"{group.VS_Parameter.ItemName}_{tableParam.VepsetFlag}";

            //Get table, if exists
            TableParameterModel table = groupModel.Parameters.OfType<TableParameterModel>().SingleOrDefault(p => p.Name == tableName);

            //Create table if does not exist
            if (table == null)
            {
                table = new TableParameterModel(tableName);
                groupModel.Parameters.Add(table);
                table.Header = group.VS_Parameter.TranslatedDescription;
            }

            // Columns are matched by name, so on the right pass only columns whose names the left
            // table lacked are added; a null column name is stored as an empty string.
            for (int i = 0; i < tableDecoded.ColumnNames.Count; i++)
            {
                string paramItemName = tableDecoded.ColumnNames[i] ?? "";
                ArcAemParameterModel paramModel = table.Columns.OfType<ArcAemParameterModel>().SingleOrDefault(p => p.Name == paramItemName);

                //Create column if does not exist
                if (paramModel == null)
                {
                    paramModel = new ArcAemParameterModel
                    {
                        Name = paramItemName,
                        DisplayName = tableDecoded.ColumnNames[i],
                        ToolTip = i < secondTableDecoded.ColumnNames.Count ? secondTableDecoded.ColumnNames[i] : null,
                        IsReadOnly = tableDecoded.Cells[i].Count > 0 ? tableDecoded.Cells[i][0].IsReadOnly : true
                    };
                    table.Columns.Add(paramModel);
                    // Visibility comes from the first cell's visible flag, and a column without
                    // cells counts as visible.
                    paramModel.VisibilityColumn = tableDecoded.Cells[i].Count > 0 ? tableDecoded.CellVisible[i, 0] : true;
                    paramModel.Parameter = FetchColumnParameter(i);
                    paramModel.ArcAemIndex = ColumnNameToFieldIndex(i);
                    paramModel.MapConfig = mappingParam;
                }
            }

            // The caller increments the index after this, moving it past the decoded table.
            idx = endIndex;
            return table;
        }

        /// <summary>
        /// Decodes the IEC 103 data configuration of one side into digital and analog row lists and
        /// merges them into a single Iec103DataConfigModel named after the group. Rows are matched
        /// across sides purely by position. Digital rows are numbered from 0 and analog rows
        /// continue after them. With 3 existing digital rows, the digital indexes are 0 to 2 and
        /// the first analog row is index 3, shown as "003".
        /// </summary>
        private void ParseIecDataConfig(ComparisonStatus newStatus, List<Parameter> items, GroupModel groupModel)
        {
            Iec103Codec iec103Codec = new Iec103Codec();
            List<Iec103OptionList> optionLists = iec103Codec.ParseSelectableItems(items);
            List<Iec103DataConfRowItem> digitalRowItems = iec103Codec.ParseRowItems(items, optionLists, true);
            List<Iec103DataConfRowItem> analogRowItems = iec103Codec.ParseRowItems(items, optionLists, false);
            // FirstOrDefault lets the right pass find and extend the model the left pass created
            // for the same group.
            Iec103DataConfigModel dataConfigModel = groupModel.Parameters.OfType<Iec103DataConfigModel>().FirstOrDefault(p => p.Name == groupModel.Name);
            if (dataConfigModel == null)
            {
                dataConfigModel = new Iec103DataConfigModel
                {
                    Name = groupModel.Name
                };
                groupModel.Parameters.Add(dataConfigModel);
            }
            // Digital rows must be parsed first, because their count is the starting index for the
            // analog rows.
            int digitalItemsCount = ParseIecDigitalRows(newStatus, digitalRowItems, dataConfigModel);
            ParseIecAnalogRows(newStatus, analogRowItems, dataConfigModel, digitalItemsCount);
        }

        /// <summary>
        /// Merges analog rows into the items numbered from the given index. Only rows that exist
        /// and are analog take an index, so skipped rows leave no gaps. An item already created by
        /// the other pass at that index becomes Both; a new item is LeftOnly or RightOnly by
        /// status.
        /// </summary>
        private void ParseIecAnalogRows(ComparisonStatus newStatus, List<Iec103DataConfRowItem> analogRowItems, Iec103DataConfigModel dataConfigModel, int index)
        {
            foreach (var item in analogRowItems)
            {
                if (item.IsExistingItem && item is Iec103DataConfAnalogRowItem analogRowItem)
                {
                    var isNew = false;
                    // Rows are paired only by their index, so the row at index 5 on the left is
                    // compared with the row at index 5 on the right whatever their content.
                    var itemModel = dataConfigModel.Items.FirstOrDefault(p => p.Index == index);
                    if (itemModel == null)
                    {
                        itemModel = new Iec103DataConfItem();
                        dataConfigModel.Items.Add(itemModel);
                        itemModel.Index = index;
                        isNew = true;
                    }
                    // The row model keeps the decoded ASDU, function and information numbers and
                    // the data item names for display. The device string is stored separately as
                    // the compared value.
                    Iec103AnalogConfigValues data = analogRowItem.AnalogUserValues;
                    var rowModel = new Iec103DataConfAnalogRowModel
                    {
                        Asdu = data.ASDUString,
                        DataItemNames = analogRowItem.UserDataItemNames,
                        FunctionNumber = data.FunctionNumber,
                        InformationNumber = data.InformationNumber,
                        Index = index.ToString(IndexFormat)
                    };
                    if (newStatus == ComparisonStatus.Left)
                    {
                        itemModel.Occurrence = isNew ? ComparisonParameterOccurrence.LeftOnly : ComparisonParameterOccurrence.Both;
                        itemModel.LeftValue = item.ToDeviceString();
                        itemModel.LeftModel = rowModel;
                    }
                    if (newStatus == ComparisonStatus.Right)
                    {
                        itemModel.Occurrence = isNew ? ComparisonParameterOccurrence.RightOnly : ComparisonParameterOccurrence.Both;
                        itemModel.RightValue = item.ToDeviceString();
                        itemModel.RightModel = rowModel;
                    }
                    index++;
                }
            }
        }
        /// <summary>
        /// Merges existing digital rows into items numbered from 0 in the same positional way as
        /// the analog rows. It returns the number of rows it indexed, which becomes the first
        /// analog index.
        /// </summary>
        private int ParseIecDigitalRows(ComparisonStatus newStatus, List<Iec103DataConfRowItem> digitalRowItems, Iec103DataConfigModel dataConfigModel)
        {
            var index = 0;
            foreach (var item in digitalRowItems)
            {
                if (item.IsExistingItem && item is Iec103DataConfDigitalRowItem digitalRowItem)
                {
                    var isNew = false;
                    var itemModel = dataConfigModel.Items.FirstOrDefault(p => p.Index == index);
                    if (itemModel == null)
                    {
                        itemModel = new Iec103DataConfItem();
                        dataConfigModel.Items.Add(itemModel);
                        itemModel.Index = index;
                        isNew = true;
                    }
                    Iec103DigitalConfigValues data = digitalRowItem.DigitalUserValues;
                    var rowModel = new Iec103DataConfDigitalRowModel
                    {
                        ControlFlag = data.ControlFlag,
                        EventFlag = data.EventFlag,
                        GeneralInterrogationFlag = data.GeneralInterrogationFlag,
                        FunctionNumber = data.FunctionNumber,
                        InformationNumber = data.InformationNumber,
                        Index = index.ToString(IndexFormat),
                        Item = data.DataItem?.Description
                    };
                    if (newStatus == ComparisonStatus.Left)
                    {
                        itemModel.Occurrence = isNew ? ComparisonParameterOccurrence.LeftOnly : ComparisonParameterOccurrence.Both;
                        itemModel.LeftValue = item.ToDeviceString();
                        itemModel.LeftModel = rowModel;
                    }
                    if (newStatus == ComparisonStatus.Right)
                    {
                        itemModel.Occurrence = isNew ? ComparisonParameterOccurrence.RightOnly : ComparisonParameterOccurrence.Both;
                        itemModel.RightValue = item.ToDeviceString();
                        itemModel.RightModel = rowModel;
                    }
                    index++;
                }
            }
            return index;
        }
        /// <summary>
        /// Handles a PROFIBUS_LST marker at idx. The table subtitle comes from a directly preceding
        /// LANG marker, if any. The index is moved to the entry after the marker and left there, so
        /// the caller's increment moves past that entry. Nothing is added when that entry is
        /// missing, is not backed by a DBItem, or is not comparable on either side.
        /// </summary>
        private void FetchProfibusList(IList<Parameter> parameters, ref int idx, ParameterDB secondParameters, ComparisonStatus newStatus, GroupModel groupModel)
        {
            var tableSubtitleName = string.Empty;
            if (idx > 0)
            {
                var param = parameters[idx - 1];
                if (param.IsLiteral && param.VepsetFlag == ParameterFlag.LANG)
                {
                    // The subtitle uses the LANG marker's referenced parameter, translated
                    // description first.
                    tableSubtitleName = param.VepsetFlagRef.TranslatedDescription ?? param.VepsetFlagRef.Description;
                }

            }
            //Parse list transfer items
            idx++;
            if (idx >= parameters.Count)
            {
                return;
            }
            if (!(parameters[idx].CommObject is DBItem item))
            {
                return;
            }
            if (ParameterIsComparable(parameters[idx], secondParameters, groupModel))
            {
                ParseProfibus(newStatus, groupModel, item, tableSubtitleName);
            }
        }
        /// <summary>
        /// Decodes a Profibus list from one DBItem and merges its entries into a model keyed by the
        /// item name. The model and its column names are created by whichever pass first sees the
        /// list, using the subtitle or, without one, the parameter description. A list that fails
        /// to decode (null) adds nothing.
        /// </summary>
        private void ParseProfibus(ComparisonStatus newStatus, GroupModel groupModel, DBItem item, string prevTableSubtitleName)
        {
            var profibusList = ProfibusListCodec.ParseNewList(item);
            if (profibusList != null)
            {
                var name = item.ItemName;
                var profibusParameterModel = groupModel.Parameters.OfType<ProfibusParameterModel>().SingleOrDefault(p => p.Name == name);
                if (profibusParameterModel == null)
                {
                    var displayName = !string.IsNullOrEmpty(prevTableSubtitleName) ? prevTableSubtitleName : item.Parameter.Description;
                    profibusParameterModel = new ProfibusParameterModel(name, displayName);
                    groupModel.Parameters.Add(profibusParameterModel);
                    foreach (var attributeName in profibusList.AttributeNames)
                    {
                        profibusParameterModel.ColumnNames.Add(attributeName);
                    }
                }
                ParseProfibusEntries(newStatus, profibusList, profibusParameterModel);
            }
        }

        /// <summary>
        /// Merges entries row by row. Rows are matched by the entry's last value, used as the
        /// offset: values a, b and 12 give offset 12. Entries with no values, or with fewer values
        /// than attribute names, are skipped. A row already created by the other pass becomes Both;
        /// a new row is LeftOnly or RightOnly.
        /// </summary>
        private void ParseProfibusEntries(ComparisonStatus newStatus, ProfibusList profibusList, ProfibusParameterModel profibusParameterModel)
        {
            var len = profibusList.Entries.Length;
            for (int i = 0; i < len; i++)
            {
                ProfibusListEntry item = profibusList.Entries[i];
                if (item.Values != null && item.Values.Length >= profibusList.AttributeNames.Length)
                {
                    var offset = item.Values.Last();
                    // SingleOrDefault throws if two rows of this model already share an offset.
                    var profibusEntryModel = profibusParameterModel.Rows.SingleOrDefault(p => p.Offset == offset);
                    var isNew = false;
                    if (profibusEntryModel == null)
                    {
                        profibusEntryModel = new ProfibusEntryModel(offset);
                        profibusParameterModel.Rows.Add(profibusEntryModel);
                        isNew = true;
                    }
                    if (newStatus == ComparisonStatus.Left)
                    {
                        profibusEntryModel.LeftValues = item.Values.ToArray();
                        profibusEntryModel.Occurance = isNew ? ComparisonParameterOccurrence.LeftOnly : ComparisonParameterOccurrence.Both;
                    }
                    if (newStatus == ComparisonStatus.Right)
                    {
                        profibusEntryModel.RightValues = item.Values.ToArray();
                        profibusEntryModel.Occurance = isNew ? ComparisonParameterOccurrence.RightOnly : ComparisonParameterOccurrence.Both;
                    }
                }
            }
        }

        /// <summary>
        /// Builds or extends a section from a LANG marker at idx, keyed by the marker's referenced
        /// item name. The tooltip is the other database's description of that name. The section
        /// then takes the following non-literal parameters that are comparable on either side, not
        /// hidden, and not yet in the section. Line-feed, setting-group-only and expert-only
        /// markers are passed over inside the section.
        /// </summary>
        private void ParseSection(List<Parameter> parameters,ref int idx,ParameterDB secondParameters,bool firstSide,ComparisonStatus newStatus,GroupModel groupModel)
        {
            Parameter section = parameters[idx];
            string sectionName = section.VepsetFlagRef.ItemName;
            SectionParameterModel sectionParameterModel = groupModel.Parameters.Where(p => p is SectionParameterModel).Select(p => p as SectionParameterModel).SingleOrDefault(p => p.Name == sectionName);

            if (sectionParameterModel == null)
            {
                Parameter secondSection = secondParameters.FindParameter(sectionName);
                sectionParameterModel = new SectionParameterModel
                {
                    Name = section.VepsetFlagRef.ItemName,
                    DisplayName = section.VepsetFlagRef.TranslatedDescription ?? section.VepsetFlagRef.Description,
                    ToolTip = secondSection?.TranslatedDescription ?? secondSection?.Description
                };
                groupModel.Parameters.Add(sectionParameterModel);
            }

            // The section's entries start right after the LANG marker.
            idx++;
            while (idx < parameters.Count)
            {
                Parameter param = parameters[idx];

                if (param.IsLiteral)
                {
                    switch (param.VepsetFlag)
                    {
                        case ParameterFlag.LINE_FEED: break;
                        case ParameterFlag.ACTIVE_ONLY_IN_SGRP: break;
                        case ParameterFlag.EXPERT_ONLY_OPERATION_PARAMETER: break;
                        // Any other literal ends the section. Stepping back one lets the caller's
                        // increment land on that literal so the main switch handles it.
                        default: idx--; return;
                    }
                }
                else
                {
                    if (ParameterIsComparable(param, secondParameters, groupModel) && !param.IsHidden)
                    {
                        BasicParameterModel parameterModel = sectionParameterModel.Parameters.SingleOrDefault(p => p.Name == param.ItemName);
                        if (parameterModel == null)
                        {
                            parameterModel = FetchParameter(secondParameters, firstSide, newStatus, param);
                            sectionParameterModel.Parameters.Add(parameterModel);
                        }
                    }                    
                }
                idx++;
            }
        }

        /// <summary>
        /// Reports whether the entry after index is a TABLE marker; at the last position there is
        /// no next entry and the answer is false.
        /// </summary>
        private bool IsTableHeader(List<Parameter> parameters, int index)
        {
            if (index + 1 < parameters.Count)
            {
                Parameter next = parameters[index + 1];
                return next.IsLiteral && (next.VepsetFlag == ParameterFlag.TABLE);
            }

            return false;
        }

        /// <summary>
        /// Adds a parameter directly to the group when it is comparable, not hidden, and its name
        /// is not already used at group level or inside any section. It returns the new model, or
        /// null when nothing was added. That null result is why, on the right pass, parameters
        /// already created on the left are left as they are.
        /// </summary>
        private BasicParameterModel AddParameter(ParameterDB secondParameters, bool firstSide, ComparisonStatus newStatus, Parameter param, GroupModel groupModel)
        {
            BasicParameterModel parameterModel = null;
            if (ParameterIsComparable(param, secondParameters, groupModel) && !param.IsHidden)
            {
                // SingleOrDefault throws when two top-level models in the group share the
                // parameter's name.
                IParameterModel sameParameter = groupModel.Parameters.SingleOrDefault(p => p.Name == param.ItemName);
                IParameterModel sameSectionParameter = groupModel.Parameters.OfType<SectionParameterModel>().SelectMany(p => p.Parameters).FirstOrDefault(n => n.Name == param.ItemName);
                if (sameParameter == null && sameSectionParameter == null)
                {
                    parameterModel = FetchParameter(secondParameters, firstSide, newStatus, param);
                    groupModel.Parameters.Add(parameterModel);
                }
            }
            return parameterModel;
        }

        /// <summary>
        /// A parameter is comparable when it is readable, writable and has been read on either
        /// side; the other side's parameter is found by item name.
        /// </summary>
        private bool ParameterIsComparable(Parameter parameter, ParameterDB secondParameters, GroupModel groupModel)
        {
            if (ParameterIsReadWrite(parameter, groupModel))
            {
                return true;
            }
            Parameter secondParameter = secondParameters.FindParameter(parameter.ItemName);
            if (secondParameter != null && ParameterIsReadWrite(secondParameter, groupModel))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Read-only parameters are rejected, except read-only COMMAND items in groups that are not
        /// copyable. The parameter must then be both readable and writable, and its DBItem must
        /// have been read at least once. Anything not backed by a DBItem is rejected. A read-only
        /// COMMAND item in a not-copyable group that can be read and written and has been read
        /// passes.
        /// </summary>
        private static bool ParameterIsReadWrite(Parameter parameter, GroupModel groupModel)
        {
            if ((!ComparisonHelper.IsNotCopyableGroup(groupModel.ViewType) || (parameter.CommObject as DBItem)?.Type != DBItem.ItemType.COMMAND) && parameter.IsReadOnly)
            {
                return false;
            }
            if (parameter.CanBeRead && parameter.CanBeWritten)
            {
                return (parameter.CommObject as DBItem)?.ItemReadEver ?? false;
            }
            return false;
        }

        /// <summary>
        /// Sets the table's row count to its longest column. Single-parameter and ARC AEM columns
        /// count their values, multi-parameter columns count their parameters, and other column
        /// kinds count 0. Columns of 4, 2 and 3 give 4; a table with no columns gets -1.
        /// </summary>
        private void UpdateTableLength(TableParameterModel table)
        {
            int len = -1;
            foreach (TableColumnModel col in table.Columns)
            {
                int colLen = 0;
                if (col is SingleParameterColumnModel single)
                {
                    colLen = single.Parameter.Length;
                }
                else if (col is MultiParametersColumnModel multi)
                {
                    colLen = multi.Parameters.Count;
                }
                else if (col is ArcAemParameterModel arc)
                {
                    colLen = arc.Parameter.Length;
                }
                len = Math.Max(len, colLen);
            }
            table.Count = len;
        }

        /// <summary>
        /// A table is read-only only when all of its columns are; a table with no columns counts as
        /// read-only.
        /// </summary>
        private void UpdateTableAccessibility(TableParameterModel table)
        {
            table.IsReadOnly = table.Columns.All(p => p.IsReadOnly);
        }

        /// <summary>
        /// Handles a TABLE marker at idx. A LANG marker right before it supplies a subtitle, using
        /// its referenced item name. The first content entry, or a LANG marker's referenced
        /// parameter, names the table, as subtitle_item or just item. A new table takes its header
        /// from that same preceding LANG marker and its tooltip from the other database. Null is
        /// returned, with idx at the list count, when the marker is the last entry.
        /// </summary>
        private TableParameterModel FetchTable(List<Parameter> parameters, ref int idx, ParameterDB secondParameters, bool firstSide, ComparisonStatus newStatus, GroupModel groupModel)
        {
            var tableSubtitleName = string.Empty;
            if (idx > 0)
            {
                Parameter previousParameter = parameters[idx - 1];
                if (previousParameter.IsLiteral && previousParameter.VepsetFlag == ParameterFlag.LANG)
                {
                    tableSubtitleName = previousParameter.VepsetFlagRef.ItemName;
                }
            }
            idx++;
            if (idx >= parameters.Count)
            {
                return null;
            }
            Parameter nextParameter = parameters[idx].IsLiteral && (parameters[idx].VepsetFlag == ParameterFlag.LANG) ? parameters[idx].VepsetFlagRef : parameters[idx];
            string tableName = !string.IsNullOrEmpty(tableSubtitleName) ? $"{tableSubtitleName}_{nextParameter.ItemName}" : nextParameter.ItemName;
            // The name is the same on both passes, so the right pass extends the left's table;
            // SingleOrDefault throws if two table models share the name.
            TableParameterModel sameTable = groupModel.Parameters.OfType<TableParameterModel>().SingleOrDefault(p => p.Name == tableName);
            if (sameTable == null)
            {
                sameTable = new TableParameterModel(tableName);
                if (idx >= 2)
                {
                    // After the increment, idx - 2 is the entry before the TABLE marker, the same
                    // LANG marker used for the subtitle.
                    Parameter header = parameters[idx - 2];
                    if (header.IsLiteral && (header.VepsetFlag == ParameterFlag.LANG))
                    {
                        sameTable.Header = header.VepsetFlagRef.TranslatedDescription ?? header.VepsetFlagRef.Description;
                        Parameter secondHeader = secondParameters.FindDBItem(header.VepsetFlagRef.ItemName)?.Parameter;
                        sameTable.ToolTip = secondHeader?.TranslatedDescription ?? secondHeader?.Description;
                    }
                }
                groupModel.Parameters.Add(sameTable);
            }

            ParseTableContent(parameters, ref idx, secondParameters, firstSide, newStatus, sameTable, groupModel);

            return sameTable;
        }

        /// <summary>
        /// Reads the table's columns until a literal it does not handle. A LANG marker whose
        /// referenced parameter holds several values becomes a single-parameter column, and
        /// otherwise starts a multi-parameter column captioned by the marker plus unit. A plain
        /// multi-value parameter is a column by itself, and a run of single-value parameters forms
        /// one column. New-row and TABLE markers are skipped.
        /// </summary>
        private void ParseTableContent(List<Parameter> parameters, ref int idx, ParameterDB secondParameters, bool firstSide, ComparisonStatus newStatus, TableParameterModel tableParameterModel, GroupModel groupModel)
        {
            while (idx < parameters.Count)
            {
                Parameter param = parameters[idx];
                if (param.IsLiteral)
                {
                    switch (param.VepsetFlag)
                    {
                        case ParameterFlag.EXPERT_ONLY_OPERATION_PARAMETER:
                            // The expert-only marker ends the table without stepping back, so the
                            // caller's increment moves past the marker itself.
                            return;
                        case ParameterFlag.LANG:
                            {
                                string columnDescription2 = param.VepsetFlagRef.TranslatedDescription ?? param.VepsetFlagRef.Description;

                                if (param.VepsetFlagRef.Unit != null)
                                {
                                    columnDescription2 = columnDescription2 + " [" + param.VepsetFlagRef.Unit + "]";
                                }

                                if (param.VepsetFlagRef.GetUserValueLength() > 1)
                                {
                                    ParseSingleParameterColumn(parameters, ref idx, secondParameters, firstSide, newStatus, tableParameterModel, param.VepsetFlagRef, groupModel);
                                }
                                else
                                {
                                    ParseMultiParameterColumn(parameters, ref idx, secondParameters, firstSide, newStatus, tableParameterModel, columnDescription2, groupModel);
                                }
                            }
                            break;
                        case ParameterFlag.NEW_ROW_IN_TAB:
                        case ParameterFlag.TABLE:
                            idx++;
                            break;
                        // Any other literal ends the table. Stepping back one lets the caller's
                        // increment land on it so the main switch handles it.
                        default: idx--; return;
                    }
                }
                else if (param.GetUserValueLength() > 1)
                {
                    ParseSingleParameterColumn(parameters, ref idx, secondParameters, firstSide, newStatus, tableParameterModel, param, groupModel);
                }
                else
                {
                    string columnDescription = param.TranslatedDescription ?? param.Description;
                    ParseMultiParameterColumn(parameters, ref idx, secondParameters, firstSide, newStatus, tableParameterModel, columnDescription, groupModel);
                }
            }
        }

        /// <summary>
        /// Creates a column for one parameter whose values form the rows, unless a column of that
        /// name already exists; the index always advances by one. The column is read-only when the
        /// parameter is not comparable on either side. Only the table's first column can be its
        /// visibility column, and only when its parameter is a read-only boolean.
        /// </summary>
        private void ParseSingleParameterColumn(List<Parameter> parameters,ref int idx,ParameterDB secondParameters,bool firstSide,ComparisonStatus newStatus, TableParameterModel tableParameterModel, Parameter param, GroupModel groupModel)
        {
            var newColumn = tableParameterModel.Columns.OfType<SingleParameterColumnModel>().SingleOrDefault(p => p.Name == param.ItemName);
            if (newColumn == null)
            {
                newColumn = new SingleParameterColumnModel();
                newColumn.Name = param.ItemName;
                newColumn.DisplayName = param.TranslatedDescription ?? param.Description;
                if (param.Unit != null)
                {
                    newColumn.DisplayName = newColumn.DisplayName + " [" + param.Unit + "]";
                }

                Parameter secondParameter = secondParameters.FindParameter(param.ItemName);
                newColumn.ToolTip = secondParameter?.TranslatedDescription ?? secondParameter?.Description;
                newColumn.IsReadOnly = !ParameterIsComparable(param, secondParameters, groupModel);

                tableParameterModel.Columns.Add(newColumn);
                newColumn.VisibilityColumn = tableParameterModel.Columns.Count == 1 &&
                                             idx < parameters.Count &&
                                             param.IsReadOnly &&
                                             param.IsBoolean;

                newColumn.Parameter = FetchParameter(secondParameters, firstSide, newStatus, param);
            }

            idx++;
        }

        /// <summary>
        /// Builds a column from consecutive single-value non-literal parameters, each becoming one
        /// row, starting after the LANG marker when called on one. The column is keyed by the first
        /// parameter's name and starts read-only, becoming editable once a newly added parameter is
        /// comparable. With the marker at 10, single-value parameters at 11 to 13 and a literal at
        /// 14, the column gets three rows and idx ends at 14.
        /// </summary>
        private void ParseMultiParameterColumn(List<Parameter> parameters, ref int idx, ParameterDB secondParameters, bool firstSide, ComparisonStatus newStatus, TableParameterModel tableParameterModel, string columnDescription, GroupModel groupModel)
        {
            int firstIdx = parameters[idx].IsLiteral ? idx + 1 : idx;
            if (firstIdx < parameters.Count)
            {
                var columnName = parameters[firstIdx].ItemName;
                var newColumn = tableParameterModel.Columns.OfType<MultiParametersColumnModel>().SingleOrDefault(p => p.Name == columnName);
                if (newColumn == null)
                {
                    newColumn = new MultiParametersColumnModel();
                    newColumn.Name = columnName;
                    newColumn.DisplayName = columnDescription;
                    var parameter = columnName != null ? secondParameters.FindParameter(columnName) : null;
                    newColumn.ToolTip = parameter?.TranslatedDescription ?? parameter?.Description;
                    newColumn.IsReadOnly = true;
                    tableParameterModel.Columns.Add(newColumn);
                    // The visibility flag is decided once, when the table's first column is
                    // created, from its first parameter being a read-only boolean.
                    if (tableParameterModel.Columns.Count == 1 && firstIdx < parameters.Count)
                    {
                        newColumn.VisibilityColumn = parameters[firstIdx].IsBoolean && parameters[firstIdx].IsReadOnly;
                    }
                }

                idx = firstIdx;

                while (idx < parameters.Count)
                {
                    Parameter columnParam = parameters[idx];
                    if (!columnParam.IsLiteral && columnParam.GetUserValueLength() <= 1)
                    {
                        // A row parameter already in the column is left as it was, so the right
                        // pass adds only names missing from the left's column.
                        var parameterModel = newColumn.Parameters.SingleOrDefault(p => p.Name == columnParam.ItemName);
                        if (parameterModel == null)
                        {
                            parameterModel = FetchParameter(secondParameters, firstSide, newStatus, columnParam);
                            newColumn.Parameters.Add(parameterModel);
                            if (ParameterIsComparable(columnParam, secondParameters, groupModel))
                            {
                                newColumn.IsReadOnly = false;
                            }
                        }
                        idx++;
                    }
                    else
                    {
                        break;
                    }
                }
                return;
            }

            // When a LANG marker is the last entry there is no parameter to read, so only the
            // marker is stepped over.
            ++idx;
        }

        /// <summary>
        /// Collects the children of the mimic items of the side being walked. Items are looked up
        /// by the names VSNames.VSMimic gives for 1 up to one less than the group's child count:
        /// with 4 children, mimics 1, 2 and 3 are read. When the database has no mimic group an
        /// empty list is returned and the group shows nothing.
        /// </summary>
        private List<Parameter> GetInternalMimicsParameters(PGroup group, bool firstSide, ParameterDB firstParameters, ParameterDB secondParameters)
        {
            List<Parameter> newParameters = new List<Parameter>();
            ParameterDB selectedParameters = firstParameters;
            if (!selectedParameters.HasMimicGroup()) return newParameters;

            for (int i = 1; i < group.VS_Parameter.ChildItems.Count; i++)
            {
                DBItem dbItem = selectedParameters.FindDBItem(VSNames.VSMimic(i));
                newParameters.AddRange(dbItem.Parameter.ChildItems);
            }

            return newParameters;
        }

        /// <summary>
        /// Reads a setting group starting at the SETTING_GROUP marker. The group is decoded from
        /// the menu item's VS_DBItem, and the marker is followed by the group selector, then the
        /// group count, then the per-group parameters up to the next literal. Models are keyed by
        /// the selector's name, so both passes share one. For each comparable parameter, this
        /// side's per-group visibility is recorded, and a value model is created if the name is
        /// new.
        /// </summary>
        private void FetchSettingGroup(PGroup pgroup, List<Parameter> parameters, ref int idx, ParameterDB secondParameters, bool firstSide, ComparisonStatus newStatus, GroupModel group)
        {
            SGParameters sgParameters = SGCodec.ParseSettingGroup((pgroup.CommObject as DBMenuItem)?.VS_DBItem, idx, out var __);
            // The check needs the selector and the count to exist after the marker: with the
            // marker at 5, the list must hold at least 8 entries.
            if (parameters.Count > idx + 2) //First two parameters are: Group selector and group count, last two are more than one group
            {
                Parameter groupSelector = parameters[++idx];
                // Setting-group models are matched by the item name of their group selector.
                SettingsGroupParameterModel sgParameterModel = group.Parameters.Where(p => p is SettingsGroupParameterModel).Select(p => p as SettingsGroupParameterModel).SingleOrDefault(p => p.GroupSelector.Name == groupSelector.ItemName);
                if (sgParameterModel == null)
                {
                    sgParameterModel = new SettingsGroupParameterModel();
                    group.Parameters.Add(sgParameterModel);
                }
                if (sgParameterModel.GroupSelector == null)
                {
                    sgParameterModel.GroupSelector = FetchParameter(secondParameters, firstSide, newStatus, groupSelector);
                    // The selector is read-only in the comparison when it is not comparable on
                    // either side.
                    sgParameterModel.GroupSelector.IsReadOnly = !ParameterIsComparable(groupSelector, secondParameters, group);
                }
                idx++;
                if (sgParameterModel.GroupCount == null)
                {
                    sgParameterModel.GroupCount = FetchParameter(secondParameters, firstSide, newStatus, parameters[idx]);
                }
                idx++;
                while (idx < parameters.Count)
                {
                    Parameter param = parameters[idx];
                    if (param.IsLiteral)
                    {
                        // The next literal ends the setting group. Stepping back one lets the
                        // caller's increment land on it.
                        idx--;
                        return;
                    }
                    if (ParameterIsComparable(param, secondParameters, group))
                    {
                        BasicParameterModel sgParameterCompModel = sgParameterModel.Parameters.SingleOrDefault(p => p.Name == param.ItemName);
                        SGParameterVisibility paramVisibilityModel = sgParameterModel.ParametersVisibility.FirstOrDefault(p => p.ParameterName == param.ItemName);
                        SGParameter existingSgParameter = sgParameters.Parameters.FirstOrDefault(p => p.Parameter.ItemName == param.ItemName);

                        if (paramVisibilityModel == null)
                        {
                            // A visibility record is created with the group count value, so it can
                            // hold one flag per setting group.
                            paramVisibilityModel = new SGParameterVisibility(param.ItemName, sgParameterModel.GroupCountValue);
                            sgParameterModel.ParametersVisibility.Add(paramVisibilityModel);
                        }
                        // The visibility for this side comes from the decoded setting-group
                        // values: a ValueBinder contributes its IsVisible flag and any other value
                        // counts as visible.
                        paramVisibilityModel.SetVisibility(firstSide, existingSgParameter.Values.Select(v => v is ValueBinder vb ? vb.IsVisible : true).ToArray());

                        if (sgParameterCompModel == null)
                        {
                            sgParameterCompModel = FetchSgParameter(secondParameters, firstSide, newStatus, param);
                            sgParameterModel.Parameters.Add(sgParameterCompModel);
                        }
                    }
                    idx++;
                }
            }
        }

        /// <summary>
        /// Builds a plain parameter model; the other side's parameter counts as present only when
        /// it is not hidden.
        /// </summary>
        private BasicParameterModel FetchParameter(ParameterDB secondParameters, bool firstSide, ComparisonStatus newStatus, Parameter parameter)
        {
            return FetchAndFillParameter(secondParameters, firstSide, newStatus, parameter, FillParameterValues);
        }
        /// <summary>
        /// Builds a setting-group parameter model; the other side's parameter counts as present
        /// even when hidden, since visibility is tracked per group separately.
        /// </summary>
        private BasicParameterModel FetchSgParameter(ParameterDB secondParameters, bool firstSide, ComparisonStatus newStatus, Parameter parameter)
        {
            return FetchAndFillParameter(secondParameters, firstSide, newStatus, parameter, FillSgParameterValues);
        }

        /// <summary>
        /// The order matters: the model is created, the unit is added, and the values are filled
        /// before the length is set, because the length is read from the filled value arrays.
        /// </summary>
        private BasicParameterModel FetchAndFillParameter(ParameterDB secondParameters, bool firstSide, ComparisonStatus newStatus, Parameter parameter, Action<ParameterDB, bool, ComparisonStatus, Parameter, BasicParameterModel> fillParameterValues)
        {
            BasicParameterModel parameterModel = CreateParameterModel(parameter);
            AddUnitToDisplayName(parameterModel, parameter);
            fillParameterValues(secondParameters, firstSide, newStatus, parameter, parameterModel);
            SetParameterModelLength(parameterModel, firstSide, newStatus);
            return parameterModel;
        }

        /// <summary>
        /// Numeric parameters whose range is an IP address or a descriptive bit list are not marked
        /// as numbers, so they are compared as text.
        /// </summary>
        private BasicParameterModel CreateParameterModel(Parameter parameter)
        {
            return new BasicParameterModel
            {
                Name = parameter.ItemName,
                DisplayName = parameter.TranslatedDescription ?? parameter.Description,
                Type = parameter.IsBoolean ? ComparisonParameterType.Boolean : ComparisonParameterType.Value,
                IsNumber = parameter.IsNumber && parameter.Range != RangeType.IPAddr && parameter.Range != RangeType.DESCRIPTIVE_BITS_LIST,
                RangeType = parameter.Range
            };
        }

        /// <summary>
        /// A unit turns, for example, Current into Current [A].
        /// </summary>
        private void AddUnitToDisplayName(BasicParameterModel parameterModel, Parameter parameter)
        {
            if (parameter.Unit != null)
            {
                parameterModel.DisplayName = parameterModel.DisplayName + " [" + parameter.Unit + "]";
            }
        }

        /// <summary>
        /// The length is the left value count unless the parameter exists on the right only, in
        /// which case the right value count is used. Both calls made here reach this branch,
        /// because the left pass sets firstSide and the right pass has status Right.
        /// </summary>
        private void SetParameterModelLength(BasicParameterModel parameterModel, bool firstSide, ComparisonStatus status)
        {
            if (firstSide || status == ComparisonStatus.Right)
            {
                if (parameterModel.Occurance != ComparisonParameterOccurrence.RightOnly)
                {
                    parameterModel.Length = parameterModel.LeftValues.Length;
                }
                else
                {
                    parameterModel.Length = parameterModel.RightValues.Length;
                }
            }
        }

        /// <summary>
        /// Plain parameters ignore a hidden counterpart on the other side.
        /// </summary>
        private void FillParameterValues(ParameterDB secondParameters, bool firstSide, ComparisonStatus newStatus, Parameter parameter, BasicParameterModel parameterModel)
        {
            FillParameterValues(secondParameters, firstSide, newStatus, parameter, parameterModel, p => !p.IsHidden);
        }

        /// <summary>
        /// Setting-group parameters accept any counterpart, hidden or not.
        /// </summary>
        private void FillSgParameterValues(ParameterDB secondParameters, bool firstSide, ComparisonStatus newStatus, Parameter parameter, BasicParameterModel parameterModel)
        {
            FillParameterValues(secondParameters, firstSide, newStatus, parameter, parameterModel, p => true);
        }

        /// <summary>
        /// On the left pass the parameter's values go to the left side. The other database is then
        /// searched by item name, and an accepted counterpart fills the right side, supplies the
        /// tooltip and makes the model Both. Without one the model is LeftOnly. On the right pass
        /// firstSide is false, so the right side is filled and the model is RightOnly.
        /// </summary>
        private void FillParameterValues(ParameterDB secondParameters, bool firstSide, ComparisonStatus newStatus, Parameter parameter, BasicParameterModel parameterModel, Func<Parameter, bool> validateParameter)
        {
            if (newStatus == ComparisonStatus.Left)
            {
                // Each side keeps display values, with descriptive bit lists translated, plus
                // primary raw values and, for booleans only, converted bool values.
                parameterModel.LeftValues = GetValues(parameter);
                parameterModel.PrimaryLeftValues = GetValues(parameter, true);
                parameterModel.LeftBoolValues = GetBoolValues(parameter);
                if (firstSide)
                {
                    Parameter secondParameter = secondParameters.FindParameter(parameter.ItemName);
                    if (secondParameter != null && validateParameter(secondParameter))
                    {
                        parameterModel.ToolTip = secondParameter.TranslatedDescription ?? secondParameter.Description;
                        parameterModel.RightValues = GetValues(secondParameter);
                        parameterModel.PrimaryRightValues = GetValues(secondParameter, primary: true);
                        parameterModel.RightBoolValues = GetBoolValues(secondParameter);
                        parameterModel.Occurance = ComparisonParameterOccurrence.Both;
                    }
                    else
                    {
                        parameterModel.Occurance = ComparisonParameterOccurrence.LeftOnly;
                    }
                }
                else
                {
                    parameterModel.Occurance = ComparisonParameterOccurrence.LeftOnly;
                }
            }
            else if (newStatus == ComparisonStatus.Right)
            {
                parameterModel.RightValues = GetValues(parameter);
                parameterModel.PrimaryRightValues = GetValues(parameter, true);
                parameterModel.RightBoolValues = GetBoolValues(parameter);
                if (firstSide)
                {
                    Parameter secondParameter = secondParameters.FindParameter(parameter.ItemName);
                    if (secondParameter != null && validateParameter(secondParameter))
                    {
                        // In this branch the counterpart is the left parameter, so its description
                        // becomes the display name and this side's description becomes the
                        // tooltip.
                        parameterModel.DisplayName = secondParameter.TranslatedDescription ?? secondParameter.Description;
                        parameterModel.ToolTip = parameter.TranslatedDescription ?? parameter.Description;
                        parameterModel.LeftValues = GetValues(secondParameter);
                        parameterModel.PrimaryLeftValues = GetValues(secondParameter, true);
                        parameterModel.LeftBoolValues = GetBoolValues(secondParameter);
                        parameterModel.Occurance = ComparisonParameterOccurrence.Both;
                    }
                    else
                    {
                        parameterModel.Occurance = ComparisonParameterOccurrence.RightOnly;
                    }
                }
                else
                {
                    parameterModel.Occurance = ComparisonParameterOccurrence.RightOnly;
                }
            }
        }

        /// <summary>
        /// Returns a copy of the parameter's user values sized by GetUserValueLength. For display
        /// values of a non-empty descriptive bit list, each value is replaced by its option's
        /// display text. Primary values are never translated, so they keep the raw strings.
        /// </summary>
        private string[] GetValues(Parameter parameter, bool primary = false)
        {
            if (!primary)
            {
                if (parameter.Range == RangeType.DESCRIPTIVE_BITS_LIST && parameter.GetUserValueLength() > 0)
                {
                    return GetTranslatedEnumValues(parameter);
                }
            }
            string[] valuesCopy = new string[parameter.GetUserValueLength()];
            Array.Copy(parameter.GetUserValueArray(), valuesCopy, valuesCopy.Length);
            return valuesCopy;
        }
        /// <summary>
        /// A value with no matching option keeps its raw string; if option 2 has display text On,
        /// the value 2 becomes On.
        /// </summary>
        private string[] GetTranslatedEnumValues(Parameter parameter)
        {
            var values = new string[parameter.GetUserValueLength()];
            for (int i = 0; i < values.Length; i++)
            {
                string option = parameter.RangeOptionsExt.FirstOrDefault(n => n.Value == parameter.GetUserValueArray()[i])?.DisplayText;
                values[i] = option ?? parameter.GetUserValueArray()[i];
            }
            return values;
        }

        /// <summary>
        /// Non-boolean parameters get null. For boolean ones each user value is converted through
        /// the parameter's BoolConverter using the invariant culture, giving one bool per value.
        /// </summary>
        private bool[] GetBoolValues(Parameter parameter)
        {
            if (!parameter.IsBoolean)
            {
                return null;
            }
            bool[] values = new bool[parameter.GetUserValueLength()];
            for (int i = 0; i < values.Length; i++)
            {
                string value = parameter.GetUserValue(i);
                values[i] = (bool)parameter.BoolConverter.Convert(value, typeof(bool), this, System.Globalization.CultureInfo.InvariantCulture);
            }
            return values;
        }
    }
}
