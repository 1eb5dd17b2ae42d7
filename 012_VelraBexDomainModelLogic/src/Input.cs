/*
 * Input is a signal-carrying item that feeds at most one logic gate through its output connection
 * list. Its validity needs three things: it is mapped, it has a gate connection, and no other
 * input on that gate shares both its signal and its connection type. Connect and BuilderConnect
 * both refuse a second connection. They differ only in the boolean they pass to
 * AddOutputConnection. Disconnect requires an existing connection.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.Connection;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.DomainModel.Logic.Exceptions;
using VelraBex.Infrastructure.Domain.Logic;
using DataModel.Matrix;

namespace VelraBex.DomainModel.Logic
{
    public class Input : SignalSupportedLogicItem, IInput, ILogicItem
    {
        public Input() { }

        public Input(Signal signal) : base(signal) { }

        #region Public Properties

        /// <summary>
        /// This is the Out end of the first output connection. It is null when there is no
        /// connection or when that end is not a LogicGate.
        /// </summary>
        public LogicGate LogicGate => Outputs.FirstOrDefault()?.Out as LogicGate;

        public Type ConnectionType => Outputs.FirstOrDefault()?.GetType();

        public override bool IsValid => IsMapped && HasLogicGateConnection && !IsDuplicated;

        /// <summary>
        /// Example: two inputs on the same gate with equal Signal and the same connection class are
        /// each reported as duplicated. If only the connection types differ, neither is.
        /// </summary>
        public override bool IsDuplicated => HasLogicGateConnection && LogicGate.ConnectedInputs.Any(x => x != this && x.Signal == Signal && x.ConnectionType == ConnectionType);

        public bool HasLogicGateConnection => Outputs.Any();

        public bool CanConnectLogicGate => !HasLogicGateConnection;

        #endregion

        #region Protected Methods

        protected override IList<IMappingNeededLogicItem> GetOtherItems()
        {
            if (!HasLogicGateConnection)
            {
                return new List<IMappingNeededLogicItem>();
            }

            // Only mapped siblings on the same gate are returned, never this input itself.
            return LogicGate.ConnectedInputs.Where(x => x.IsMapped && x != this).ToList<IMappingNeededLogicItem>();
        }

        #endregion

        #region Public Methods

        public void Connect(SingleTypeInputLogicGate logicGate)
        {
            ValidateBeforeConnect();
            AddOutputConnection<NormalConnection>(logicGate, true);
        }

        /// <summary>
        /// This matches Connect except that it passes false instead of true to AddOutputConnection.
        /// It is internal, so it is callable only within this assembly.
        /// </summary>
        internal void BuilderConnect(SingleTypeInputLogicGate logicGate)
        {
            ValidateBeforeConnect();
            AddOutputConnection<NormalConnection>(logicGate, false);
        }

        private void ValidateBeforeConnect()
        {
            // This enforces the single-gate rule: a second Connect or BuilderConnect throws with
            // ConnectionExists.
            if (HasLogicGateConnection)
            {
                throw new LogicException("The input element already has a connection", CompilationError.ConnectionExists);
            }
        }

        public void Disconnect(LogicGate logicGate)
        {
            if (!HasLogicGateConnection)
            {
                throw new LogicException("The input element has no connection", CompilationError.InvalidConnection);
            }

            // The given gate is not compared here with the connected one. It is handed straight to
            // RemoveOutputConnection.
            RemoveOutputConnection(logicGate);
        }

        #endregion
    }
}
