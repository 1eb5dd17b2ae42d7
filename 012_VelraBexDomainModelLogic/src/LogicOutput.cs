/*
 * A logic output sits between one logic gate, held in its input connections, and any number of
 * Output items, held in its output connections. Uniqueness is checked by signal number across all
 * logic outputs in the workspace. Activation state is pushed down to every connected Output. Timer
 * mode is an optional LogicOutputTimer. It is switched on through a workspace command, switched
 * off inside a workspace transaction, or built directly by InitTimerMode.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.Commands;
using VelraBex.DomainModel.Logic.Connection;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.DomainModel.Logic.Exceptions;
using VelraBex.Infrastructure.Domain.Logic;
using DataModel.Matrix;

namespace VelraBex.DomainModel.Logic
{
    public class LogicOutput : SignalSupportedLogicItem, ILogicOutput
    {
        public LogicOutput() { }

        public LogicOutput(Signal signal) : base(signal) { }

        #region Public Properties

        /// <summary>
        /// A null value means timer mode is off. SetLogicOutputTimer and InitTimerMode assign it
        /// directly, without a workspace command.
        /// </summary>
        public LogicOutputTimer LogicOutputTimer { get; private set; }

        public bool IsTimerModeEnabled => LogicOutputTimer != null;

        /// <summary>
        /// Until a workspace is attached, IsDuplicated is false and GetOtherItems returns an empty
        /// list.
        /// </summary>
        internal bool IsInitialized => LogicWorkspace != null;

        public override bool IsValid => IsMapped && HasLogicGateConnection && !IsDuplicated;

        /// <summary>
        /// Comparison is by SignalNumber only. Because an unset Signal yields -1, two logic outputs
        /// that both lack a signal count as duplicates of each other.
        /// </summary>
        public override bool IsDuplicated => IsInitialized && LogicWorkspace.LogicOutputs.Any(x => x != this && x.SignalNumber == SignalNumber);

        internal void SetLogicOutputTimer(LogicOutputTimer logicOutputTimer)
        {
            LogicOutputTimer = logicOutputTimer;
        }

        /// <summary>
        /// This is -1 when no signal is assigned.
        /// </summary>
        public int SignalNumber => Signal?.SignalNro ?? -1;

        public bool HasLogicGateConnection => Inputs.Any();

        public bool CanConnectLogicGate => !HasLogicGateConnection;

        public LogicGate LogicGate => Inputs.FirstOrDefault()?.In as LogicGate;

        public bool HasOutputConnection => Outputs.Any();

        public bool IsConnectedToValidEquation
        {
            get
            {
                // The gate, this output, and every earlier gate (via
                // HasPreviousGatesValidEquation) must all be valid before the connected Outputs
                // are looked at.
                if (HasLogicGateConnection && LogicGate.IsValid && IsValid && LogicGate.HasPreviousGatesValidEquation())
                {
                    if (HasOutputConnection)
                    {
                        return ConnectedOutputs.All(x => x.IsValid);
                    }

                    // With a valid gate chain and no connected Outputs, the equation still counts
                    // as valid.
                    return true;
                }

                return false;
            }
        }

        #endregion

        #region Protected Methods

        protected override IList<IMappingNeededLogicItem> GetOtherItems()
        {
            if (!IsInitialized)
            {
                return new List<IMappingNeededLogicItem>();
            }

            // Every other logic output in the workspace is returned, whether or not it is mapped.
            return LogicWorkspace.LogicOutputs.Where(x => x != this).ToList<IMappingNeededLogicItem>();
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// A new list is built on every access. Cast throws InvalidCastException if any
        /// connection's Out end is not an Output.
        /// </summary>
        public IList<Output> ConnectedOutputs => Outputs.Select(x => x.Out).Cast<Output>().ToList();

        public override void SetRowIndex(Int32 rowIndex, Int32 inRowIndex = 0)
        {
            base.SetRowIndex(rowIndex, inRowIndex);

            // Each connected Output takes this row and its own position as the in-row index. For
            // example, three outputs on row 5 get (5,0), (5,1) and (5,2).
            for (Int32 i = 0; i < ConnectedOutputs.Count; i++)
            {
                ConnectedOutputs[i].SetRowIndex(RowIndex.Value, i);
            }
        }

        public void Connect(LogicGate logicGate)
        {
            ValidateBeforeConnectLogicGate();
            // The gate is attached as an input connection, the reverse direction from
            // Input.Connect. The true flag is the only difference from BuilderConnect.
            AddInputConnection<NormalConnection>(logicGate, true);
        }

        public void BuilderConnect(LogicGate logicGate)
        {
            ValidateBeforeConnectLogicGate();
            AddInputConnection<NormalConnection>(logicGate, false);
        }

        private void ValidateBeforeConnectLogicGate()
        {
            if (HasLogicGateConnection)
            {
                throw new LogicException("The logic output element already has a logic gate connection", CompilationError.ConnectionExists);
            }
        }

        public void Disconnect(LogicGate logicGate)
        {
            if (!HasLogicGateConnection)
            {
                throw new LogicException("The logic output element has no logic gate connection", CompilationError.InvalidConnection);
            }

            // The gate argument is not matched against the connected gate before
            // RemoveInputConnection.
            RemoveInputConnection(logicGate);
        }

        public void Connect(Output output)
        {
            ValidateBeforeConnect(output);
            // Unlike the gate side, several Outputs may be attached, subject to the checks in
            // ValidateBeforeConnect.
            AddOutputConnection<NormalConnection>(output, true);
        }

        public void BuilderConnect(Output output)
        {
            ValidateBeforeConnect(output);
            AddOutputConnection<NormalConnection>(output, false);
        }

        public bool EnableTimerMode(string timerMode)
        {
            // If timer mode is already on, this returns true at once without issuing a command,
            // and timerMode is ignored. Otherwise the result of the workspace Do call is returned.
            return IsTimerModeEnabled || LogicWorkspace.Do(new LogicOutputTimerSetCommand<LogicOutput>(this, true, timerMode));
        }

        public void DisableTimerMode()
        {
            if (IsTimerModeEnabled)
            {
                // A null id means no transaction was started, and then nothing is changed.
                Guid? transactionCommand = LogicWorkspace.StartTransactionCommand(CommandContext.Normal);

                if (transactionCommand != null)
                {
                    // The timer's own Output connections are removed before the set command runs.
                    // Both steps fall inside the same transaction, which DoneTransactionCommand
                    // closes.
                    LogicOutputTimer.Cleanup();

                    LogicWorkspace.Do(new LogicOutputTimerSetCommand<LogicOutput>(this, false));

                    LogicWorkspace.DoneTransactionCommand(transactionCommand.Value);
                }
            }
        }

        public void InitTimerMode(string timerMode, Double t1, Double t2, Int32 decimalRangeNumber, String unit)
        {
            // The timer is created directly, with no command. Its signal comes from the script's
            // FindSignalForTimerMode for this output's Signal.
            LogicOutputTimer = new LogicOutputTimer(this, LogicWorkspace.LogicScript.FindSignalForTimerMode(Signal), timerMode, t1, t2, decimalRangeNumber, unit);
        }

        private void ValidateBeforeConnect(Output output)
        {
            if (HasOutputConnection)
            {
                // A mapped Output is rejected when an already connected mapped Output has the same
                // Signal.DbName. Unmapped Outputs on either side skip this check.
                if (ConnectedOutputs.Any(x => x.IsMapped && output.IsMapped && x.Signal.DbName == output.Signal.DbName))
                {
                    throw new LogicException("The logic output element already has a the same output signal connection", CompilationError.MultiUseOfOutput);
                }
            }

            // Each Output may belong to only one logic output.
            if (output.HasLogicOutputConnection)
            {
                throw new LogicException("The output element already has a logic output connection", CompilationError.ConnectionExists);
            }
        }

        public void Disconnect(Output output)
        {
            if (!HasOutputConnection)
            {
                throw new LogicException("The logic output element has no output connection", CompilationError.InvalidConnection);
            }

            // Both sides must report a connection before RemoveOutputConnection runs.
            if (!output.HasLogicOutputConnection)
            {
                throw new LogicException("The output element already has no logic output connection", CompilationError.InvalidConnection);
            }

            RemoveOutputConnection(output);
        }

        internal override void SetAsActiveSignal()
        {
            base.SetAsActiveSignal();

            // This output's own state is set first, then copied to every connected Output.
            foreach (var logicOutput in ConnectedOutputs)
            {
                logicOutput.SetAsActiveSignal();
            }
        }

        internal override void SetAsUnActiveSignal()
        {
            base.SetAsUnActiveSignal();

            foreach (var logicOutput in ConnectedOutputs)
            {
                logicOutput.SetAsUnActiveSignal();
            }
        }

        #endregion
    }
}
