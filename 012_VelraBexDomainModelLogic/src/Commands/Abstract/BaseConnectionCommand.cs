/*
 * Base for undoable connection commands. The constructor records every workspace gate's row,
 * in-row and column index, and whether each of the two items takes part in recount. Execute and
 * UnExecute first run the subclass's connection change, then re-lay out the affected gates. The
 * other item is re-laid out only for user interaction, and the command's own item whenever it is a
 * gate. Index layout happens only in the Normal context. If a gate's row index has drifted from
 * its snapshot, the indexes of all gates are restored before its column is recomputed.
 */
using System.Collections.Generic;
using System.Linq;
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Commands.Abstract
{
    public abstract class BaseConnectionCommand<T, TC> : LogicCommand<T> where T : LogicItem where TC : IConnection
    {
        /// <summary>
        /// The far end of the connection being added or removed. The subclass passes it to
        /// LogicItem's connection calls.
        /// </summary>
        protected readonly T OtherLogicItem;
        readonly int? OtherLogicGateRowIndex;
        readonly int? LogicGateRowIndex;
        protected readonly bool IsUserInteraction;
        protected CommandContext CommandContext;
        /// <summary>
        /// These snapshots stay empty when logicItem is null. Otherwise they hold the layout from
        /// before the command first ran, and that layout is reused on every later redo and undo.
        /// </summary>
        protected Dictionary<LogicGate, int?> RowIndexSnapshot = new Dictionary<LogicGate, int?>();
        protected Dictionary<LogicGate, int> InRowIndexSnapshot = new Dictionary<LogicGate, int>();
        protected Dictionary<LogicGate, int> ColumnIndexSnapshot = new Dictionary<LogicGate, int>();

        /// <summary>
        /// These default to true when the matching item is not a LogicGate.
        /// </summary>
        readonly bool OtherIncludedInRecount = true;
        readonly bool IncludedInRecount = true;

        protected BaseConnectionCommand(T logicItem, T otherLogicItem, bool isUserInteraction, CommandContext commandContext) : base(logicItem)
        {
            IsUserInteraction = isUserInteraction;
            CommandContext = commandContext;
            OtherLogicItem = otherLogicItem;
            // IncludeInRecount is read once here, so every later layout pass uses the value from
            // before the command ran.
            if (OtherLogicItem is LogicGate OtherLogicGate)
            {
                OtherIncludedInRecount = OtherLogicGate.IncludeInRecount;
            }
            if (LogicItem is LogicGate LogicGate)
            {
                IncludedInRecount = LogicGate.IncludeInRecount;
            }

            if (logicItem != null)
            {
                // All three dictionaries are keyed by the same gate list. A gate listed twice
                // would make ToDictionary throw here.
                RowIndexSnapshot = logicItem.LogicWorkspace.LogicGates.ToDictionary(key=>key, val=>val.RowIndex);
                InRowIndexSnapshot = logicItem.LogicWorkspace.LogicGates.ToDictionary(key=>key, val=>val.InRowIndex);
                ColumnIndexSnapshot = logicItem.LogicWorkspace.LogicGates.ToDictionary(key => key, val => val.LogicGateColumnIndex);
            }

        }

        /// <summary>
        /// The change runs before the layout step, so the layout sees the new connection set.
        /// </summary>
        public override void Execute()
        {
            ExecuteCommand();
            PostConnectionChangeOperation();
        }

        public override void UnExecute()
        {
            UnExecuteCommand();
            PostConnectionChangeOperation();
        }

        public abstract void ExecuteCommand();

        public abstract void UnExecuteCommand();

        /// <summary>
        /// Without user interaction only LogicItem is set up. OtherLogicItem keeps whatever layout
        /// it has.
        /// </summary>
        void PostConnectionChangeOperation()
        {
            if (IsUserInteraction && OtherLogicItem is LogicGate OtherLogicGate)
            {
                SetupGate(OtherLogicGate, OtherIncludedInRecount);
            }

            if (LogicItem is LogicGate LogicGate)
            {
                SetupGate(LogicGate, IncludedInRecount);
            }
        }

        private void SetupGate(LogicGate logicGate, bool includeInRecount)
        {
            // Function block output is refreshed in every context; index layout below runs only in
            // the Normal context.
            logicGate.SetFunctionBlockOutput();

            if (CommandContext is CommandContext.Normal)
            {
                // A gate left with no input of either kind, and which is not the first element,
                // has its output row index cleared.
                if (!logicGate.HasInputConnected && !logicGate.InputLogicGatesConnections.Any() && !logicGate.IsFirstLogicGateElement)
                {
                    LogicGate.ClearOutputLogicGateRowIndex(logicGate as LogicGate);
                }

                if (RowIndexSnapshot.ContainsKey(logicGate))
                {
                    // The restore runs only when the snapshot held a value that differs from the
                    // current one. For example, a snapshot of 2 and a current row of 3 restore all
                    // gates. A null snapshot never triggers it.
                    if (RowIndexSnapshot[logicGate].HasValue && logicGate.RowIndex != RowIndexSnapshot[logicGate])
                    {
                        RestoreAllIndexes();
                    }
                }

                // The indexer throws when the gate was not in the workspace at construction,
                // because it has no column snapshot.
                logicGate.SetLogicGateColumnIndex(includeInRecount, OldColumnIndex: ColumnIndexSnapshot[logicGate]);

                if (logicGate.HasInputConnected)
                {
                    logicGate.RefreshInputsInRowIndexes();
                }

                // A gate with no connections at all loses its row index after the column is set.
                if (!logicGate.HasAnyConnection)
                {
                    logicGate.ClearRowIndex(); ;
                }
            }
        }

        /// <summary>
        /// Only gates present at snapshot time are restored. Gates added later keep their current
        /// indexes.
        /// </summary>
        private void RestoreAllIndexes()
        {
            foreach (var logicGate in LogicItem.LogicWorkspace.LogicGates)
            {
                if (RowIndexSnapshot.ContainsKey(logicGate))
                {
                    // A null row snapshot becomes 0. InRowIndexSnapshot has the same keys as
                    // RowIndexSnapshot, so this lookup succeeds.
                    logicGate.SetRowIndex(RowIndexSnapshot[logicGate] ?? 0, InRowIndexSnapshot[logicGate]);
                }
                if (ColumnIndexSnapshot.ContainsKey(logicGate))
                {
                    // The restore passes false for includeInRecount, whatever the gate's own
                    // setting.
                    logicGate.SetLogicGateColumnIndex(false, OldColumnIndex: ColumnIndexSnapshot[logicGate]);
                }
            }
        }
    }
}
