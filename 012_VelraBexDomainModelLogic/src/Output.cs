/*
 * An output element that may be bound to a signal and takes a LogicOutput as its input connection.
 * Connect and BuilderConnect refuse a second connection, and they refuse a signal already used on
 * that logic output. Validity, duplication and mapping peers are derived from the connection and
 * the other outputs on the same LogicOutput. Latching goes through a workspace command.
 */
using System.Collections.Generic;
using System.Linq;
using DataModel.Matrix;
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Commands;
using VelraBex.DomainModel.Logic.Connection;
using VelraBex.DomainModel.Logic.Exceptions;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic
{
    public class Output : SignalSupportedLogicItem, IOutput
    {
        public Output()
        {
        }

        public Output(Signal signal)
            : base(signal)
        {
        }

        public override bool IsValid => IsMapped && HasLogicOutputConnection && !IsDuplicated;

        /// <summary>
        /// Duplicated when another output on the same logic output has an equal Signal.
        /// </summary>
        public override bool IsDuplicated => HasLogicOutputConnection && LogicOutput.ConnectedOutputs.Any(x => x != this && x.Signal == Signal);

        public bool IsLatched { get; private set; }

        /// <summary>
        /// The In side of the first input connection; null when unconnected or when that item is
        /// not a LogicOutput.
        /// </summary>
        public LogicOutput LogicOutput => Inputs.FirstOrDefault()?.In as LogicOutput;

        public bool HasLogicOutputConnection => Inputs.Any();

        public bool CanConnectLogicOutput => !HasLogicOutputConnection;

        protected override IList<IMappingNeededLogicItem> GetOtherItems()
        {
            if (!HasLogicOutputConnection)
            {
                return new List<IMappingNeededLogicItem>();
            }
            // Peers are the other mapped outputs on the same logic output; an unconnected output
            // has none.
            return LogicOutput.ConnectedOutputs.Where(x => x.IsMapped && x != this).ToList<IMappingNeededLogicItem>();
        }

        public void SetLatched(bool latched)
        {
            // A command is issued only when the value changes, so repeating the current value does
            // nothing.
            if (latched != IsLatched)
            {
                LogicWorkspace.Do(new LatchedSetCommand<Output>(this, latched));
            }
        }

        internal void InternalSetLatched(bool latched)
        {
            IsLatched = latched;
            // The script connection is updated only when a logic output is attached; otherwise
            // only the flag changes.
            if (HasLogicOutputConnection)
            {
                LogicScriptConnectionManager.SetLatchedConnection(LogicWorkspace.LogicScript,
                    Inputs.First());
            }
        }

        public void Connect(LogicOutput logicOutput)
        {
            ValidateBeforeConnect(logicOutput);
            AddInputConnection<NormalConnection>(logicOutput, true);
        }

        internal void BuilderConnect(LogicOutput logicOutput)
        {
            ValidateBeforeConnect(logicOutput);
            AddInputConnection<NormalConnection>(logicOutput, true);
        }

        private void ValidateBeforeConnect(LogicOutput logicOutput)
        {
            if (HasLogicOutputConnection)
            {
                throw new LogicException("The output element already has a logic output connection", CompilationError.ConnectionExists);
            }
            // Rejects a second mapped output with the same signal DbName on one logic output.
            if (logicOutput.HasOutputConnection && IsMapped && logicOutput.ConnectedOutputs.Any(x => x.IsMapped && x.Signal.DbName == Signal.DbName))
            {
                throw new LogicException("The logic output element already has a the same output signal connection", CompilationError.MultiUseOfOutput);
            }
        }

        public void Disconnect(LogicOutput logicOutput)
        {
            if (!HasLogicOutputConnection)
            {
                throw new LogicException("The output element has no logic output connection", CompilationError.InvalidConnection);
            }
            // Throws when the logic output has no outputs at all, or when this output is mapped
            // and every output there is mapped with a different DbName.
            if (!logicOutput.HasOutputConnection || (IsMapped && logicOutput.ConnectedOutputs.All(x => x.IsMapped && x.Signal.DbName != Signal.DbName)))
            {
                throw new LogicException("The logic output element has no this output signal connection", CompilationError.InvalidConnection);
            }
            RemoveInputConnection(logicOutput);
        }
    }
}
