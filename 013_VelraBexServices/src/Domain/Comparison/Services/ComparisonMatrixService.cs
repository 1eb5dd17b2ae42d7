/*
 * Builds the matrix part of a comparison group by merging one side's parsed matrix into the
 * group's single MatrixModel, with newStatus telling whether that side is left or right.
 * ParseMatrix parses the matrix from the first database, then parses the same item in the second
 * database only to borrow its row and column names as tooltips. Inputs and outputs are added
 * before connections, because each connection looks up its signal models by name. When the method
 * runs for the left side and then for the right, signals found on both become BothExist and each
 * connection carries separate left and right types.
 */
using DataModel.G5.Matrix;
using VelraBex.Infrastructure.Enums.Comparison;
using VelraBex.Services.Interfaces;
using RelayCom.VepsetStack;
using RelayCom.VS4Codecs;
using System.Collections.Generic;
using System.Linq;

namespace VelraBex.Services.Domain.Comparison.Services
{
    public class ComparisonMatrixService : IComparisonMatrixService
    {
        public void ParseMatrix(ParameterDB firstParameters, ParameterDB secondParameters, ComparisonStatus newStatus, DBItem dbParent, int startIndex, out int endIndex, GroupModel groupModel)
        {
            // endIndex comes only from this first parse, and the second parse's end index is
            // discarded. When parsing returns null, the group is left unchanged.
            LowMatrix firstLowMatrix = LowMatrixCodec.ParseMatrix(firstParameters, dbParent, startIndex, out endIndex);

            if (firstLowMatrix == null)
            {
                return;
            }

            bool addMatrix = true;
            // SingleOrDefault throws if the group already holds more than one MatrixModel, so each
            // group carries at most one.
            var matrixModel = groupModel.Parameters.OfType<MatrixModel>().SingleOrDefault();

            if (matrixModel == null)
            {
                matrixModel = new MatrixModel(firstLowMatrix.IsWritable);
                groupModel.Parameters.Add(matrixModel);
            }
            else
            {
                // Editability accumulates across calls, so once either side is writable the model
                // stays editable. If neither side is writable, the existing signals are cleared.
                // For example, a read-only left side creates a non-editable model that is still
                // filled, and a read-only right side then empties it.
                matrixModel.LeftOrRightEditable |= firstLowMatrix.IsWritable;
                addMatrix = matrixModel.LeftOrRightEditable;
            }

            if (addMatrix)
            {
                // The second database is searched by the first item's name; if the item is not
                // found there, no tooltips are set.
                DBItem secondDBItem = secondParameters.FindDBItem(dbParent.ItemName);

                LowMatrix secondLowMatrix = secondDBItem == null ? null : LowMatrixCodec.ParseMatrix(secondParameters, secondDBItem, startIndex, out var secondLowMatrixEndIndex);

                AddInputSignals(newStatus, firstLowMatrix, secondLowMatrix, matrixModel);
                AddOutputSignals(newStatus, firstLowMatrix, secondLowMatrix, matrixModel);
                // Connections come only from the first matrix, and the second matrix contributes
                // only tooltips.
                AddConnections(newStatus, firstLowMatrix, matrixModel);

                secondLowMatrix?.RemoveEventHandlers();
            }
            else
            {
                ClearSignalsAndConnections(matrixModel);
            }

            // Handlers on the first matrix are removed in both branches; the null early return
            // above has no matrix to clean up.
            firstLowMatrix.RemoveEventHandlers();
        }

        private void ClearSignalsAndConnections(MatrixModel matrixModel)
        {
            matrixModel.Inputs.Clear();
            matrixModel.Outputs.Clear();
            matrixModel.Connections.Clear();
        }

        /// <summary>
        /// Walks every cell of the matrix, skipping null rows, null cells and cells whose value
        /// state is None, and records a connection for each remaining cell.
        /// </summary>
        private void AddConnections(ComparisonStatus newStatus, LowMatrix lowMatrix, MatrixModel matrixModel) 
        {
            for (int i = 0; i < lowMatrix.Rows.Count; i++)
            {
                if (lowMatrix.Rows[i] != null)
                {
                    for (int j = 0; j < lowMatrix.Rows[i].Count; j++)
                    {
                        // Row i is named from RowItems[i], so this relies on Rows and RowItems
                        // lining up by index.
                        string inputSignalName = lowMatrix.RowItems[i].ItemName;
                        if (lowMatrix.Rows[i][j] != null)
                        {
                            string outputSignalName = GetOutputSignalName(lowMatrix, j);
                            lowMatrix.Rows[i][j].GetValueState(out ValueState valueState, out bool hasValue);
                            if (valueState != ValueState.None)
                            {
                                AddConnection(newStatus, lowMatrix, matrixModel, inputSignalName, outputSignalName, valueState);
                            }
                        }
                    }
                }
            }
        }

        private void AddConnection(ComparisonStatus newStatus, LowMatrix lowMatrix, MatrixModel matrixModel, string inputSignalName, string outputSignalName, ValueState state)
        {
                // Connections are keyed by input and output name, so the other side's call updates
                // the connection this side created instead of adding a second one.
                MatrixConnectionModel connection = matrixModel.Connections.SingleOrDefault(p => p.Input.Name == inputSignalName && p.Output.Name == outputSignalName);

                if (connection == null)
                {
                    // Both ends are looked up among signals added earlier in ParseMatrix; a name
                    // not found there leaves that end null.
                    connection = new MatrixConnectionModel
                    {
                        Input = matrixModel.Inputs.SingleOrDefault(p => p.Name == inputSignalName),
                        Output = matrixModel.Outputs.SingleOrDefault(p => p.Name == outputSignalName),
                        MatrixType = lowMatrix.Type
                    };
                    matrixModel.Connections.Add(connection);
                }

                // Only the side named by newStatus receives a connection type; any other status
                // sets neither side.
                if (newStatus == ComparisonStatus.ExistsOnlyOnLeft)
                {
                    connection.LeftConnectionType = GetConnectionType(state);
                }
                if (newStatus == ComparisonStatus.ExistsOnlyOnRight)
                {
                    connection.RightConnectionType = GetConnectionType(state);
                }
        }

        /// <summary>
        /// Adds one input signal per non-null row item, taking the second matrix's row name at the
        /// same position as the tooltip when that position exists.
        /// </summary>
        private void AddInputSignals(ComparisonStatus newStatus, LowMatrix lowMatrix, LowMatrix secondLowMatrix, MatrixModel matrixModel)
        {
            for (int i = 0; i < lowMatrix.RowItems.Count; i++)
            {
                if (lowMatrix.RowItems[i] != null)
                {
                    string toolTip = (secondLowMatrix != null) && (i < secondLowMatrix.RowNames.Count) ? secondLowMatrix.RowNames[i] : null;

                    AddSignal(lowMatrix.RowItems[i].ItemName, lowMatrix.RowNames[i], toolTip, matrixModel.Inputs, newStatus);
                }
            }
        }

        /// <summary>
        /// Block matrices name their columns by blockable channel number and other matrices by
        /// column item name. AddOutputSignals uses the same naming, so connections can find their
        /// outputs.
        /// </summary>
        private string GetOutputSignalName(LowMatrix lowMatrix, int i) 
        {
            if (lowMatrix is BlockMatrix blockMatrix)
            {
                return blockMatrix.BlockableChannels[i].ChnNro.ToString();
            }
            else
            {
                return lowMatrix.ColumnItems[i].ItemName;
            }
        }

        /// <summary>
        /// Adds one output signal per non-null column, named the same way as in
        /// GetOutputSignalName, with the second matrix's column name at the same position as the
        /// tooltip.
        /// </summary>
        private void AddOutputSignals(ComparisonStatus newStatus, LowMatrix lowMatrix, LowMatrix secondLowMatrix, MatrixModel matrixModel)
        {
            if (lowMatrix is BlockMatrix blockMatrix)
            {
                for (int i = 0; i < blockMatrix.BlockableChannels.Count; i++)
                {
                    if (blockMatrix.BlockableChannels[i] != null)
                    {
                        string toolTip = ((secondLowMatrix != null) && (i < secondLowMatrix.ColumnNames.Count)) ? secondLowMatrix.ColumnNames[i] : null;
                            
                        AddSignal(blockMatrix.BlockableChannels[i].ChnNro.ToString(), blockMatrix.ColumnNames[i], toolTip, matrixModel.Outputs, newStatus);
                    }
                }
            }
            else
            {
                for (int i = 0; i < lowMatrix.ColumnItems.Count; i++)
                {
                    if (lowMatrix.ColumnItems[i] != null)
                    {
                        string toolTip = ((secondLowMatrix != null) && (i < secondLowMatrix.ColumnNames.Count)) ? secondLowMatrix.ColumnNames[i] : null;

                        AddSignal(lowMatrix.ColumnItems[i].ItemName, lowMatrix.ColumnNames[i], toolTip, matrixModel.Outputs, newStatus);
                    }
                }
            }
        }

        /// <summary>
        /// Maps a cell's value state to a connection type; any unlisted state maps to None.
        /// </summary>
        private MatrixConnectionType GetConnectionType(ValueState state)
        {
            switch (state) 
            {
                case ValueState.Empty:
                    return MatrixConnectionType.Empty;
                case ValueState.Value:
                    return MatrixConnectionType.Value;
                case ValueState.Slot:
                    return MatrixConnectionType.Slot;
                default:
                    return MatrixConnectionType.None;
            }
        }

        /// <summary>
        /// Adds a signal the first time its name is seen, marked as present only on this side; a
        /// name already seen on the other side becomes BothExist. For example, input "X" added from
        /// the left is OnlyOnLeft, and adding "X" again from the right turns it into BothExist.
        /// </summary>
        private void AddSignal(string itemName, string displayName, string toolTip, IList<MatrixSignalModel> signals, ComparisonStatus newStatus)
        {
            MatrixSignalModel signal = signals.SingleOrDefault(p => p.Name == itemName);

            if (signal == null)
            {
                var signalModel = new MatrixSignalModel
                {
                    Name = itemName,
                    DisplayName = displayName,
                    ToolTip = toolTip,
                    Occurance = newStatus == ComparisonStatus.ExistsOnlyOnLeft ? ComparisonParameterOccurrence.OnlyOnLeft : ComparisonParameterOccurrence.OnlyOnRight
                };
                signals.Add(signalModel);
            }
            else
            {
                if ((signal.Occurance == ComparisonParameterOccurrence.OnlyOnLeft && newStatus == ComparisonStatus.ExistsOnlyOnRight) ||
                    (signal.Occurance == ComparisonParameterOccurrence.OnlyOnRight && newStatus == ComparisonStatus.ExistsOnlyOnLeft))
                {
                    signal.Occurance = ComparisonParameterOccurrence.BothExist;
                }
            }
        }
    }
}
