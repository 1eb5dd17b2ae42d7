/*
 * LogicOutputTimer is itself a logic output with its own signal, and it keeps a reference to the
 * logic output that owns it. It holds a mode string plus T1 and T2 values, and reads their limits
 * live from the workspace script. Its setters issue ChangePropertyCommand through the workspace
 * only when the value really changes. SetTimerData turns a running state and counter into active
 * flags and per-timer counters, then pushes active or inactive state to each connected Output.
 */
using System;
using System.Linq;
using VelraBex.DomainModel.Logic.Commands;
using VelraBex.Infrastructure.Domain.Logic;
using DataModel.Matrix;

namespace VelraBex.DomainModel.Logic
{
    public sealed class LogicOutputTimer : LogicOutput
    {
        #region Private Fields

        /// <summary>
        /// This is the owning logic output, which DisableTimerMode calls back into.
        /// </summary>
        private readonly LogicOutput LogicOutput;

        #endregion

        /// <summary>
        /// A timer is never reported as duplicated and is always valid, so it is left out of the
        /// checks its base class applies.
        /// </summary>
        public override Boolean IsDuplicated => false;
        
        public override bool IsValid => true;

        #region Public Properties

        public String TimerMode { get; private set; }

        /// <summary>
        /// These limits are read from the workspace's script on every access and are not stored
        /// here.
        /// </summary>
        public Double MinT1 => LogicWorkspace.LogicScript.MinT1;

        public Double MaxT1 => LogicWorkspace.LogicScript.MaxT1;

        public Double T1 { get; private set; }

        /// <summary>
        /// This holds a value only while the running state is "T1++". Otherwise it is null.
        /// </summary>
        public Int32? ActivatedCounterT1 { get; private set; }

        public Double MinT2 => LogicWorkspace.LogicScript.MinT2;

        public Double MaxT2 => LogicWorkspace.LogicScript.MaxT2;

        public Double T2 { get; private set; }

        public Int32? ActivatedCounterT2 { get; private set; }

        public Boolean HasOutputActive { get; private set; }

        public Int32 DecimalRangeNumber { get; private set; }

        /// <summary>
        /// This stays "ms" when the detailed constructor receives a null unit.
        /// </summary>
        public string TimerValueUnit { get; private set; } = "ms";

        /// <summary>
        /// These running states count as active even when the input is not enabled.
        /// </summary>
        private readonly string[] activeStates = { "T1++", "T2++" };

        #endregion

        #region Constructors

        public LogicOutputTimer(LogicOutput logicOutput, Signal signal) : base(signal)
        {
            LogicOutput = logicOutput;

            Setup(logicOutput.LogicWorkspace);

            // The basic constructor starts both times at zero. The detailed constructor then
            // overwrites them.
            T1 = T2 = 0;
        }

        public LogicOutputTimer(LogicOutput logicOutput, Signal signal, String timerMode, Double t1, Double t2, Int32 decimalRangeNumber, String unit) : this(logicOutput, signal)
        {
            TimerMode = timerMode;

            T1 = t1;

            T2 = t2;

            DecimalRangeNumber = decimalRangeNumber;
            TimerValueUnit = unit ?? TimerValueUnit;
        }

        #endregion

        #region Public Methods

        public void SetTimerMode(string timerMode)
        {
            // An unchanged value issues no command, so nothing reaches the workspace.
            if (TimerMode != timerMode)
            {
                LogicWorkspace.Do(new ChangePropertyCommand<LogicOutputTimer>(this, nameof(TimerMode), timerMode));
            }
        }

        public void SetT1(Double t1)
        {
            if (T1 != t1)
            {
                LogicWorkspace.Do(new ChangePropertyCommand<LogicOutputTimer>(this, nameof(T1), t1));
            }
        }

        public void SetT2(Double t2)
        {
            if (T2 != t2)
            {
                LogicWorkspace.Do(new ChangePropertyCommand<LogicOutputTimer>(this, nameof(T2), t2));
            }
        }

        public void Cleanup()
        {
            // ConnectedOutputs is a snapshot list, so disconnecting inside the loop does not
            // change the collection being enumerated.
            foreach (Output logicOutput in ConnectedOutputs)
            {
                Disconnect(logicOutput);
            }
        }

        public void DisableTimerMode()
        {
            // This delegates to the owner, which runs Cleanup and the set command inside one
            // transaction.
            LogicOutput.DisableTimerMode();
        }

        internal void SetTimerData(Boolean inputEnabled, Boolean outputEnabled, String runningState, Int32 activatedCounterValue)
        {
            HasOutputActive = outputEnabled;

            // Example: with inputEnabled false, runningState "T2++" and counter 40, Activate runs
            // and leaves ActivatedCounterT2 at 40 and ActivatedCounterT1 null.
            if (inputEnabled || activeStates.Contains(runningState))
            {
                Activate(runningState, activatedCounterValue);
            }
            else
            {
                Deactivate();
            }

            if (outputEnabled)
            {
                ActivateOutputs();
            }
            else
            {
                DeactivateOutputs();
            }
        }

        internal void Deactivate()
        {
            SetAsUnActiveSignal();

            HasOutputActive = false;

            ActivatedCounterT2 = ActivatedCounterT1 = null;
        }

        private void Activate(String runningState, Int32 activatedCounterValue)
        {
            SetAsActiveSignal();

            // Both counters are cleared first, so at most one holds a value. An enabled input with
            // any other running state leaves both null.
            ActivatedCounterT2 = ActivatedCounterT1 = null;

            switch (runningState)
            {
                case "T1++": ActivatedCounterT1 = activatedCounterValue; break;
                case "T2++": ActivatedCounterT2 = activatedCounterValue; break;
            }
        }

        private void ActivateOutputs()
        {
            // Connected Outputs follow outputEnabled on their own, apart from the timer's own
            // active state.
            foreach (Output logicOutput in ConnectedOutputs)
            {
                logicOutput.SetAsActiveSignal();
            }
        }

        private void DeactivateOutputs()
        {
            foreach (Output logicOutput in ConnectedOutputs)
            {
                logicOutput.SetAsUnActiveSignal();
            }
        }

        #endregion
    }
}
