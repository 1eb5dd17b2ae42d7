/*
 * Works out layout rows for the logic gates, logic outputs and physical outputs of a workspace.
 * CalculateRowIndexes is the entry point. It first gives each unplaced, connected gate a row taken
 * from its neighbours and a slot within that row. It then spreads gates that share a row in the
 * same column over separate slots, and turns those in-row slots into real rows by shifting later
 * rows down. Last, it places logic outputs relative to the gates and physical outputs relative to
 * their logic outputs. Every step reads and writes RowIndex and InRowIndex on the items through
 * SetRowIndex, so each step relies on values left by the steps before it.
 */
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.ConcreteLogicGates;
using VelraBex.Infrastructure.Domain.Logic;
using System;
using System.Collections.Generic;
using System.Linq;

namespace VelraBex.DomainModel.Logic
{
  /// <summary>
  /// Holds no state of its own; every method is static and works on the items passed in.
  /// </summary>
  internal class RowIndexCalculator
  {
    /// <summary>
    /// Builds an order of gates by emptying the caller's list, which is left empty on return. A
    /// gate that feeds a logic output, or feeds no gate, is taken alone. Otherwise, for each gate
    /// it feeds, every input gate of that gate is taken together as one group.
    /// </summary>
    private static List<LogicGate> SortLogicGates(List<LogicGate> blockLogicGates)
    {
      var result = new List<LogicGate>();

      while (blockLogicGates.Any())
      {
        var logicGate = SelectLogicGate(blockLogicGates);
        // Gates that end a chain are added directly; the else branch adds sibling inputs side by
        // side, so gates feeding the same gate stay adjacent.
        if (logicGate.HasLogicOutputConnected || !logicGate.HasLogicGateConnectedOnOutput)
        {
          result.Add(logicGate);
          blockLogicGates.Remove(logicGate);
        }
        else
        {
          foreach (var sotGate in logicGate.ConnectedOutputLogicGates)
          {
            // Except keeps gates already placed from being added twice when several output gates
            // share inputs.
            result.AddRange(sotGate.ConnectedLogicGateInputs.Except(result));
            foreach (var gateSorted in sotGate.ConnectedLogicGateInputs)
            {
              blockLogicGates.Remove(gateSorted);
            }
            // Stops once the list is empty, so no further output gates are visited after
            // everything is consumed.
            if (!blockLogicGates.Any())
            {
              break;
            }
          }
        }
      }
      return result;
    }

    /// <summary>
    /// Picks the next gate for SortLogicGates and relies on the caller passing a non-empty list,
    /// because First throws on an empty one. A gate that feeds other gates and has the fewest
    /// inputs comes first, then one wired to a logic output, then simply the first in the list.
    /// </summary>
    private static LogicGate SelectLogicGate(List<LogicGate> blockLogicGates)
    {
      //prioritize gates with connected output gates, fewest inputs first
      var logicGate = blockLogicGates.Where(x => x.ConnectedOutputLogicGates.Any()).OrderBy(z => z.Inputs.Count).FirstOrDefault();

      if (logicGate != null)
      {
        return logicGate;
      }

      //Logic Gates with connected output
      logicGate = blockLogicGates.FirstOrDefault(x => x.ConnectedOutputLogicGates.Any());

      if (logicGate != null)
      {
        return logicGate;
      }

      //try to find logic gate connected directly to Logic Output
      logicGate = blockLogicGates.FirstOrDefault(x => x.HasLogicOutputConnected);
      if (logicGate != null)
      {
        return logicGate;
      }

      return blockLogicGates.First();
    }

    /// <summary>
    /// Turns in-row slots into real rows by walking rows top to bottom. Each gate with a slot moves
    /// down by that many rows, and then all later rows shift down to make room. If no gate is
    /// placed, the Max is null and the loop does not run.
    /// </summary>
    private static void CalculateRowIndexByInRowIndex(LogicWorkspace workspace)
    {
      //in row index
      int? maxRowIndexWithLogicGates = workspace.LogicGates.Max(x => x.RowIndex);
      var totalInRowsCount = workspace.LogicGates.Select(x => x.InRowIndex).Sum();
      // The current highest row plus the sum of all slots is the furthest the rows can grow. For
      // example, a highest row of 3 with slots 1 and 2 gives a bound of 6.
      int? maxRowIndex = maxRowIndexWithLogicGates + totalInRowsCount;

      for (var currentRowIndex = 0; currentRowIndex < maxRowIndex; currentRowIndex++)
      {
        var rowGates = workspace.LogicGates.Where(x => x.RowIndex == currentRowIndex).ToList();
        if (rowGates.Any())
        {
          int maxInRowIndex = rowGates.Max(x => x.InRowIndex);
          var gatesWithInRowIndex = rowGates.Where(x => x.InRowIndex > 0).ToList();
          // Taken before any gate in this row moves, so the gates moved below do not get shifted a
          // second time.
          var increaseRowBlock = workspace.LogicGates.Where(x => x.RowIndex > currentRowIndex).OrderBy(x => x.RowIndex).ThenBy(x => x.ItemsBuildIndex).ToList<ILogicItem>();

          foreach (var gateByOrder in gatesWithInRowIndex)
          {
            var rowIndex = gateByOrder.InRowIndex;
            LogicGate prevGate = null;
            // Along the first-output chain downstream, the largest slot wins, so the gate lines up
            // with the deepest slot on its path.
            LogicGate.OutputLogicGateAction(gateByOrder, (nextGate) =>
            {
              if (prevGate == null || prevGate.ConnectedOutputLogicGates.IndexOf(nextGate) == 0)
              {
                if (nextGate.InRowIndex > rowIndex)
                {
                  rowIndex = nextGate.InRowIndex;
                }
              }
              prevGate = nextGate;
            });

            // The gate is never placed above its first input gate. For example, with current row 2
            // and slot 1 the target is row 3, but an input at row 5 makes the offset 3, so the
            // gate lands on row 5.
            var prevLogicGate = gateByOrder.ConnectedLogicGateInputs.Count > 0 ? gateByOrder.ConnectedLogicGateInputs.ElementAt(0) : null;
            if (prevLogicGate != null)
            {
              int? prevRowIndex = prevLogicGate.RowIndex;
              int newRowIndex = currentRowIndex + rowIndex;
              //conflict on ConnectedLogicGates position - move upper
              if (prevRowIndex > newRowIndex)
              {
                prevRowIndex = prevLogicGate.RowIndex;
                rowIndex = prevRowIndex.Value - currentRowIndex;
              }
            }

            // Slot is cleared to 0 once it has been turned into a row.
            gateByOrder.SetRowIndex(currentRowIndex + rowIndex, 0);
          }

          if (maxInRowIndex > 0)
          {
            // Shifts the later rows by the largest slot in this row, so they stay below every gate
            // just moved.
            MoveRowsDown(increaseRowBlock, maxInRowIndex);
          }
        }
        else
        {
          //move all rows after currentRowIndex up
          if (MoveRowsUp(workspace, currentRowIndex))
          {
            // An empty row was closed up, so the same index is checked again. This only happens
            // when something moved, which keeps the loop moving forward.
            currentRowIndex--;
          }
        }
      }
    }

    /// <summary>
    /// Lifts every gate below the given row by one and keeps its slot. Returns false when nothing
    /// lay below.
    /// </summary>
    private static bool MoveRowsUp(LogicWorkspace workspace, int rowIndex)
    {
      var rowsBelow = workspace.LogicGates.Where(x => x.RowIndex > rowIndex).ToList();
      foreach (var gateRow in rowsBelow)
      {
        gateRow.SetRowIndex(gateRow.RowIndex.Value - 1, gateRow.InRowIndex);
      }
      return rowsBelow.Count > 0;
    }

    public static void CalculateRowIndexes(LogicWorkspace workspace)
    {
      // Set row index for gates
      List<LogicGate> gates = workspace.LogicGates.Where(x => !x.RowIndex.HasValue && x.HasAnyConnection).OrderBy(x => x.LogicGateColumnIndex).ToList();
      if (gates.Any())
      {
        // When every candidate is an intermediate AND gate and the first has an input wired,
        // placement runs from the last column back.
        if (gates.All(x => x is AndLogicGate && ((AndLogicGate)x).IsIntermediateGate) && gates.First().HasInputConnected)
        {
          gates = gates.OrderByDescending(x => x.LogicGateColumnIndex).ToList();
        }
      }
      foreach (var gateRow in gates)
      {
        var rowIndex = GetRowIndex(gateRow);

        if (rowIndex != null)
        {
          var rowIndexCount = CountGatesInRowIndex(workspace.LogicGates, rowIndex.Value, gateRow.LogicGateColumnIndex);
          // A gate with outputs that would be first in its row and column, on a row held by a
          // logic output outside its own equation, gets slot 1 so it moves off that row. Otherwise
          // the slot is the number of gates already there: 0 for the first gate, 1 for the second,
          // and so on.
          if (gateRow.Outputs.Count > 0 && rowIndexCount == 0 && GetUsedLogicOutputIndexes(gateRow).Contains(rowIndex.Value))
          {
            gateRow.SetRowIndex(rowIndex.Value, 1);
          }
          else
          {
            gateRow.SetRowIndex(rowIndex.Value, rowIndexCount);
          }
        }
      }

      for (var columnIndex = 0; columnIndex < workspace.LogicGateColumnsCount; columnIndex++)
      {
        //check duplicated rows
        var duplicatedRows = workspace.LogicGates.Where(x => x.LogicGateColumnIndex == columnIndex).GroupBy(x => x.RowIndex).ToList();
        foreach (var gatesGroup in duplicatedRows)
        {
          if (gatesGroup.Count() <= 1)
          {
            continue;
          }

          // Within a shared row, gates take slots 0, 1, 2… in build order.
          var gatesRows = gatesGroup.OrderBy(x => x.ItemsBuildIndex).ToList();
          for (var i = 0; i < gatesGroup.Count(); i++)
          {
            var gateRow = gatesRows[i];
            if (!gateRow.RowIndex.HasValue)
            {
              continue;
            }

            var rowIndex = gateRow.RowIndex.Value;
            var isMoreThanOneEquation = false;
            LogicGate prevGate = null;
            // The slot is passed downstream until the chain reaches a gate that joins more than
            // one input, unless the gate arrives as that join's first input. Once the flag is set,
            // it stays set for the rest of the chain.
            LogicGate.OutputLogicGateAction(gateRow, (nextGate) =>
            {
              if (isMoreThanOneEquation == false)
              {
                isMoreThanOneEquation = nextGate.ConnectedLogicGateInputs.Count > 1;
                if (isMoreThanOneEquation && nextGate.ConnectedLogicGateInputs.IndexOf(prevGate) == 0)
                {
                  isMoreThanOneEquation = false; //Pierwsza bramka stoi w tym samym rzedzie
                }
              }
              if (gateRow == nextGate || isMoreThanOneEquation == false)
              {
                nextGate.SetRowIndex(rowIndex, i);
              }
              prevGate = nextGate;
            });

            // When an earlier-column gate also feeds a logic output on this row, every later row
            // drops by one and that earlier gate takes the freed row below.
            if (gateRow.HasLogicOutputConnected)
            {
              var prevOutputGate = workspace.LogicGates.FirstOrDefault(x => x != gateRow && x.HasLogicOutputConnected && x.LogicGateColumnIndex < gateRow.LogicGateColumnIndex && x.RowIndex == rowIndex);
              if (prevOutputGate != null)
              {
                IEnumerable<LogicGate> increaseRowBlock = workspace.LogicGates.Where(x => x.RowIndex > rowIndex);
                MoveRowsDown(increaseRowBlock.ToList<ILogicItem>(), 1);
                prevOutputGate.SetRowIndex(rowIndex + 1, 0);
              }
            }
          }
        }
      }

      CalculateRowIndexByInRowIndex(workspace);
      int maxLogicGateRowIndex = GetMaxRowIndex(workspace);
      SetRowIndexes(workspace.LogicOutputs, maxLogicGateRowIndex);
      SetRowIndexes(workspace.Outputs);
    }

    /// <summary>
    /// Returns the larger of the highest gate row and the highest logic output row, or 0 when
    /// nothing is placed.
    /// </summary>
    private static int GetMaxRowIndex(LogicWorkspace workspace)
    {
      int? maxLogicGateRowIndex = workspace.LogicGates.Where(x => x.RowIndex.HasValue).Max(x => x.RowIndex);
      int? maxLogicOutputRowIndex = workspace.LogicOutputs.Where(x => x.RowIndex.HasValue).Max(x => x.RowIndex);

      if (maxLogicGateRowIndex.HasValue && maxLogicOutputRowIndex.HasValue)
      {
        return Math.Max(maxLogicOutputRowIndex.Value, maxLogicGateRowIndex.Value);
      }
      if (maxLogicOutputRowIndex.HasValue)
      {
        return maxLogicOutputRowIndex.Value;
      }
      if (maxLogicGateRowIndex.HasValue)
      {
        return maxLogicGateRowIndex.Value;
      }
      return 0;
    }

    private static void SetRowIndexes(IList<LogicOutput> logicOutputs, int maxRowIndex)
    {
      // && binds tighter than ||. A logic output wired to a gate takes that gate's row when it has
      // none yet, or when its row differs from the gate's row.
      foreach (var logicOutput in logicOutputs.Where(x => x.RowIndex == null && x.HasLogicGateConnection && x.LogicGate.RowIndex != null || x.HasLogicGateConnection && x.RowIndex != x.LogicGate.RowIndex))
      {
        logicOutput.SetRowIndex(logicOutput.LogicGate.RowIndex.Value, 0);
      }

      // Outputs fed only by physical outputs go after the given row, one each. With a maximum of
      // 4, two such outputs get rows 5 and 6. ToList takes a snapshot because SetRowIndex changes
      // the filtered value.
      foreach (var logicOutput in logicOutputs.Where(x => x.RowIndex == null && x.HasOutputConnection).ToList())
      {
        maxRowIndex++;
        logicOutput.SetRowIndex(maxRowIndex, 0);
      }

      // If any two logic outputs share a row, the ones not wired to a gate move down one row.
      if (logicOutputs.Where(x => x.RowIndex.HasValue).GroupBy(x => x.RowIndex.Value).Any(duplicatedRow => duplicatedRow.Count() > 1))
      {
        var increaseRowBlock = logicOutputs.Where(x => x.RowIndex.HasValue && x.HasLogicGateConnection == false && x.HasOutputConnection).ToList<ILogicItem>();
        MoveRowsDown(increaseRowBlock, 1);
      }
    }

    private static void SetRowIndexes(IList<Output> outputs)
    {
      // Outputs whose logic output has no row keep whatever row they already had.
      foreach (var output in outputs.Where(x => x.HasLogicOutputConnection && x.LogicOutput.RowIndex.HasValue))
      {
        // Each physical output sits in its logic output's row, at the in-row slot given by its
        // position among that logic output's connected outputs.
        int inRowIndex = output.LogicOutput.ConnectedOutputs.TakeWhile(x => x != output).Count();
        output.SetRowIndex(output.LogicOutput.RowIndex.Value, inRowIndex);
      }
    }

    /// <summary>
    /// Adds the offset to each item's row and keeps its slot. Every item must already have a row,
    /// because Value throws on null.
    /// </summary>
    private static void MoveRowsDown(IList<ILogicItem> logicItems, int increaseIndex)
    {
      foreach (var item in logicItems)
      {
        item.SetRowIndex(item.RowIndex.Value + increaseIndex, item.InRowIndex);
      }
    }

    /// <summary>
    /// Counts the gates already on a given row in a given column, which gives the next free slot.
    /// </summary>
    private static int CountGatesInRowIndex(IList<LogicGate> logicGate, int rowIndex, int columnIndex)
    {
      if (!logicGate.Any(x => x.RowIndex == rowIndex && x.LogicGateColumnIndex == columnIndex))
      {
        return 0;
      }
      return logicGate.Count(x => x.RowIndex == rowIndex && x.LogicGateColumnIndex == columnIndex);
    }

    /// <summary>
    /// Looks for a row in order: a placed input gate, a placed input of an input, a placed output
    /// gate, a placed output of an output. After that it uses the row below a placed gate feeding
    /// the same hub, then the row after the highest placed row, then 0. Null means the gate stays
    /// unplaced.
    /// </summary>
    private static int? GetRowIndex(LogicGate logicGate)
    {
      // check previous gates
      if (logicGate.ConnectedLogicGateInputs.Any())
      {
        var gate = logicGate.ConnectedLogicGateInputs.FirstOrDefault(x => x.RowIndex.HasValue);
        if (gate != null)
        {
          return gate.RowIndex;
        }

        var prevGate = logicGate.ConnectedLogicGateInputs.SelectMany(x => x.ConnectedLogicGateInputs).FirstOrDefault(z => z.RowIndex.HasValue);
        if (prevGate != null)
        {
          return prevGate.RowIndex;
        }
      }

      //logic gate has connecton on output
      if (logicGate.HasLogicGateConnectedOnOutput)
      {
        var nextGate = logicGate.ConnectedOutputLogicGates.FirstOrDefault(x => x.RowIndex.HasValue);
        if (nextGate != null)
        {
          return nextGate.RowIndex;
        }

        var nextGateOutput = logicGate.ConnectedOutputLogicGates.SelectMany(x => x.ConnectedOutputLogicGates).FirstOrDefault(z => z.RowIndex.HasValue);
        if (nextGateOutput != null)
        {
          return nextGateOutput.RowIndex;
        }
      }

      //Try to find free row at any position
      if (logicGate.HasAnyConnection)
      {
        if (logicGate.HasInputConnected || logicGate.HasLogicOutputConnected || logicGate.HasAnyLogicGateConnection)
        {
          //Find hub and get gates at the hub's inputs
          {
            LogicGate hubGate = null;

            //search Hub gate
            List<LogicGate> prevCheckedGate = new List<LogicGate>();
            // The hub is the first gate downstream that joins several inputs. Gates passed before
            // it are recorded so the gate's own path is left out of the search below.
            LogicGate.OutputLogicGateAction(logicGate, (nextGate) =>
            {
              if (hubGate == null && nextGate.ConnectedLogicGateInputs.Count > 1)
              {
                hubGate = nextGate;
                return;
              }
              prevCheckedGate.Add(nextGate);
            });
            if (hubGate != null)
            {
              LogicGate gateWithRowIndex = null;
              //get logic gate at the hub's inputs
              LogicGate.InputLogicGateAction(hubGate, (nextGate) =>
              {
                if (prevCheckedGate.Contains(nextGate))
                {
                  return;
                }

                if (gateWithRowIndex == null && nextGate.RowIndex.HasValue)
                {
                  gateWithRowIndex = nextGate;
                  return;
                }
              });

              if (gateWithRowIndex != null)
              {
                // The gate goes one row below the first placed gate that feeds the same hub from
                // another path.
                return (int)(gateWithRowIndex.RowIndex + 1);
              }
            }
          }

          if (logicGate.LogicWorkspace.LogicGates.Any(x => x.RowIndex.HasValue))
          {
            var maxRowIndex = logicGate.LogicWorkspace.LogicGates.Max(x => x.RowIndex);
            if (!maxRowIndex.HasValue)
            {
              return null;
            }
            return maxRowIndex + 1;
          }

          return 0;
        }
      }

      // Reached only when the gate has connections but none of the kinds checked above. It starts
      // at row 0 if nothing is placed yet.
      if (logicGate.HasAnyConnection)
      {
        if (!logicGate.LogicWorkspace.LogicGates.Any(x => x.RowIndex.HasValue))
        {
          return 0;
        }
      }

      return null;
    }

    /// <summary>
    /// Returns the rows of gate-wired logic outputs that the gate's own downstream chain does not
    /// reach. These are rows held by other equations.
    /// </summary>
    private static int[] GetUsedLogicOutputIndexes(LogicGate logicGate)
    {
      var usedOutputs = new List<int>();
      GetLogicOutputIndexesForGateEquation(logicGate, ref usedOutputs);
      return logicGate.LogicWorkspace.LogicOutputs.Where(x => x.RowIndex.HasValue && x.HasLogicGateConnection).Select(x => x.RowIndex.Value).ToArray().Except(usedOutputs.ToArray()).ToArray();
    }

    /// <summary>
    /// Walks every output branch recursively and collects the rows of any placed logic output
    /// reached, including outputs on the gate itself.
    /// </summary>
    private static void GetLogicOutputIndexesForGateEquation(LogicGate logicGate, ref List<int> usedOutputs)
    {
      if (logicGate.HasLogicOutputConnected)
      {
        if (logicGate.ConnectedLogicOutput.RowIndex.HasValue)
        {
          usedOutputs.Add(logicGate.ConnectedLogicOutput.RowIndex.Value);
        }
      }

      if (logicGate.HasLogicGateConnectedOnOutput)
      {
        foreach (var outputGate in logicGate.ConnectedOutputLogicGates)
        {
          GetLogicOutputIndexesForGateEquation(outputGate, ref usedOutputs);
        }
      }
    }
  }
}
