/*
 * Changes the signal of an item, keeping the old signal for undo. After either step, a LogicOutput
 * whose timer mode is on has its timer's signal re-derived from the item's current signal.
 */
using DataModel.Matrix;
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Commands.Abstract;

namespace VelraBex.DomainModel.Logic.Commands
{
    public class SignalChangeCommand<T> : LogicCommand<T> where T : SignalSupportedLogicItem
    {
        private readonly Signal newSignal;
        private readonly Signal oldSignal;

        public SignalChangeCommand(T logicItem, Signal newSignal) : base(logicItem)
        {
            this.newSignal = newSignal;
            // The old signal is read at construction, so the command must be built before the
            // change.
            oldSignal = logicItem.Signal;
        }

        public override void Execute()
        {
            LogicItem.InternalChangeSignal(newSignal);
            CheckLogicOutputTimerSignalChange();
        }

        public override void UnExecute()
        {
            LogicItem.InternalChangeSignal(oldSignal);
            CheckLogicOutputTimerSignalChange();
        }

        private void CheckLogicOutputTimerSignalChange()
        {
            if (LogicItem is LogicOutput item && item.IsTimerModeEnabled)
            {
                item.LogicOutputTimer.InternalChangeSignal(item.LogicWorkspace.LogicScript.FindSignalForTimerMode(item.Signal));
            }
        }
    }
}
