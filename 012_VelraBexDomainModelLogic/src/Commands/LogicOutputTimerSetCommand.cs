/*
 * Turns an output's timer on or off. Enabling builds a new timer at construction, using the signal
 * the script finds for timer mode. Disabling captures the current timer so that undo can restore
 * it. The same timer instance is reused on every redo and undo.
 */
using VelraBex.DomainModel.Logic.Commands.Abstract;

namespace VelraBex.DomainModel.Logic.Commands
{
    public class LogicOutputTimerSetCommand<T> : LogicCommand<T> where T : LogicOutput
    {
        private readonly bool enable;
        private readonly LogicOutputTimer logicOutputTimer;

        public LogicOutputTimerSetCommand(T logicOutput, bool enable,string timerMode) : base(logicOutput)
        {
            this.enable = enable;
            // This overload also passes timerMode, two zero values, and the script's
            // TimerRangeNumber and TimerValueUnit.
            logicOutputTimer = this.enable ? new LogicOutputTimer(logicOutput, logicOutput.LogicWorkspace.LogicScript.FindSignalForTimerMode(logicOutput.Signal), timerMode, 0.0, 0.0,logicOutput.LogicWorkspace.LogicScript.TimerRangeNumber,logicOutput.LogicWorkspace.LogicScript.TimerValueUnit) : logicOutput.LogicOutputTimer;
        }

        public LogicOutputTimerSetCommand(T logicOutput, bool enable) : base(logicOutput)
        {
            this.enable = enable;
            logicOutputTimer = this.enable ? new LogicOutputTimer(logicOutput, logicOutput.LogicWorkspace.LogicScript.FindSignalForTimerMode(logicOutput.Signal)) : logicOutput.LogicOutputTimer;
        }

        public override void Execute()
        {
            // With enable true, Execute sets the timer and UnExecute clears it. With enable false
            // the two steps are reversed.
            LogicItem.SetLogicOutputTimer(enable ? logicOutputTimer : null );
        }

        public override void UnExecute()
        {
            LogicItem.SetLogicOutputTimer(enable ? null : logicOutputTimer);
        }
    }
}
