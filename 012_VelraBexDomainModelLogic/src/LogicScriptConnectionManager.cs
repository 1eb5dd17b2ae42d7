/*
 * Turns a connection between two diagram items into changes to a LogicScript's signal connections.
 * AddConnection, RemoveConnection and SetLatchedConnection branch on the runtime types of the
 * connection's In and Out ends. RemoveConnection and SetLatchedConnection use FindConnection to
 * locate the stored cable connection. GetInputSignal chooses which input signal of the target gate
 * the connection feeds, based on the connection's own subtype. A gate feeding a LogicOutput is not
 * stored as a script connection; the output's signal number is kept on the gate instead, so
 * removing that link clears it from the gate.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.Connection;
using VelraBex.DomainModel.Logic.ConcreteLogicGates;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.DomainModel.Logic.Exceptions;
using VelraBex.Infrastructure.Domain.Logic;
using DataModel.Logic;
using DataModel.Matrix;
using System;

namespace VelraBex.DomainModel.Logic
{
    public static class LogicScriptConnectionManager
    {
        public static void AddConnection(LogicScript logicScript, IConnection connection)
        {
            // If either end is duplicated or not mapped, the connection is ignored without error,
            // before any type checks run.
            if (connection.Out is SignalSupportedLogicItem outItem && (outItem.IsDuplicated || !outItem.IsMapped))
                return;
            if (connection.In is SignalSupportedLogicItem inItem && (inItem.IsDuplicated || !inItem.IsMapped))
                return;

            switch (connection.In)
            {
                // This property pattern catches any In item of this kind whose Signal is null, so
                // nothing is connected. It sits first so the later cases only see items that have
                // a signal.
                case SignalSupportedLogicItem { Signal: null }:
                    return;
                case Input input:
                    switch (connection.Out)
                    {
                        case LogicGate logicGate:
                            // Connections into gate inputs are made with latching off; only Output
                            // targets pass their own IsLatched flag.
                            logicScript.ConnectSignals(input.Signal, GetInputSignal(connection, logicGate), false);
                            return;
                    }
                    break;
                case LogicGate logicGate1:
                    switch (connection.Out)
                    {
                        case LogicGate logicGate2:
                            logicScript.ConnectSignals(logicGate1.OutputSignal, GetInputSignal(connection, logicGate2), false);
                            return;
                        case LogicOutput logicOutput:
                            // No script connection is created here. The LogicOutput's signal
                            // number is recorded on the gate, and RemoveConnection undoes it
                            // through ClearLogicOutputConnection.
                            logicGate1.SetLogicOutputSignalNumber(logicOutput.SignalNumber);
                            return;
                    }
                    break;
                case LogicOutputTimer outputTimer:
                    switch (connection.Out)
                    {
                        case Output output2:
                            // The timer's own Signal drives the output, and the output's latched
                            // flag is copied into the new connection.
                            logicScript.ConnectSignals(outputTimer.Signal, output2.Signal, output2.IsLatched);
                            return;
                    }
                    break;
                case LogicOutput logicOutput:
                    switch (connection.Out)
                    {
                        case Output output:
                            logicScript.ConnectSignals(logicOutput.Signal, output.Signal, output.IsLatched);
                            return;
                    }
                    break;
            }
            // Reached for any In/Out type pair not matched above, for example an Input whose Out
            // end is not a LogicGate.
            throw new NotImplementedException();
        }

        public static void RemoveConnection(LogicScript logicScript, IConnection connection)
        {
            ILogicItem inputItem = connection.In;
            switch (inputItem)
            {
                // Unlike AddConnection, there is no IsDuplicated or IsMapped check here; only a
                // null signal short-circuits.
                case SignalSupportedLogicItem { Signal: null }:
                    return;
                case LogicGate logicGate when connection.Out is LogicOutput:
                    logicGate.ClearLogicOutputConnection();
                    return;
            }

            // FindConnection handles only Input to gate, gate to gate, and LogicOutput to Output.
            // Removing a LogicOutputTimer to Output link therefore ends in its
            // NotImplementedException.
            DataModel.Matrix.Connection cableConnection = FindConnection(logicScript, connection);
            logicScript.RemoveConnection(cableConnection);
        }

        public static void SetLatchedConnection(LogicScript logicScript, IConnection connection)
        {
            if (connection.Out is Output regularOutput)
            {
                DataModel.Matrix.Connection cableConnection = FindConnection(logicScript, connection);
                // A null lookup result leaves the script unchanged; the Output's IsLatched value
                // is applied only to an existing connection.
                if (cableConnection != null)
                    cableConnection.Latched = regularOutput.IsLatched;
            }
            else
                throw new NotSupportedException("Only Outputs can have latched connection");
        }

        /// <summary>
        /// This mirrors the pairs that AddConnection stores as script connections and resolves them
        /// back to the DataModel.Matrix connection.
        /// </summary>
        private static DataModel.Matrix.Connection FindConnection(LogicScript logicScript, IConnection connection)
        {
            switch (connection.In)
            {
                case Input input:
                    switch (connection.Out)
                    {
                        case LogicGate logicGate2:
                            return logicScript.FindConnection(input.Signal, GetInputSignal(connection, logicGate2));
                    }
                    break;

                case LogicGate logicGate1:
                    switch (connection.Out)
                    {
                        case LogicGate logicGate2:
                            return logicScript.FindConnection(logicGate1.OutputSignal, GetInputSignal(connection, logicGate2));
                    }
                    break;

                case LogicOutput logicOutput:
                    switch (connection.Out)
                    {
                        case Output output2:
                            // This branch matches by signal name, whereas the gate branches match
                            // by Signal value.
                            return logicScript.FindConnectionBySignalName(logicOutput.Signal, output2.Signal);
                    }
                    break;
            }
            throw new NotImplementedException();
        }

        internal static Signal GetInputSignal(IConnection connection, LogicGate logicGate)
        {
            // A plain normal or inverted connection into a single-input gate without
            // inverted-input support always goes to its one InputSignal, so inversion does not
            // change the target. Gates with inverted-input support fall through to the branches
            // below.
            if ((connection is NormalConnection || connection is InvertedConnection)
                && (logicGate is SingleTypeInputLogicGate singleTypeInputLogicGate && !(logicGate is InvertedInputSupportedLogicGate)))
                return singleTypeInputLogicGate.InputSignal;

            // For multi-input gates, the connection subtype picks the named input. For example, a
            // LoadConnection into an RsdlLogicGate yields LoadSignal.
            if (logicGate is RsdlLogicGate)
            {
                switch (connection)
                {
                    case SetConnection _:
                        return (logicGate as RsdlLogicGate).SetSignal;
                    case DConnection _:
                        return (logicGate as RsdlLogicGate).DSignal;
                    case LoadConnection _:
                        return (logicGate as RsdlLogicGate).LoadSignal;
                    case ResetConnection _:
                        return (logicGate as RsdlLogicGate).ResetSignal;
                }
            }
            else if (logicGate is AndOrLogicGate)
            {
                switch (connection)
                {
                    case AndConnection _:
                        return (logicGate as AndOrLogicGate).AndSignal;
                    case OrConnection _:
                        return (logicGate as AndOrLogicGate).OrSignal;
                }
            }
            else if (logicGate is OrAndLogicGate)
            {
                switch (connection)
                {
                    case OrConnection _:
                        return (logicGate as OrAndLogicGate).OrSignal;
                    case AndConnection _:
                        return (logicGate as OrAndLogicGate).AndSignal;
                }
            }
            else if (logicGate is RsLogicGate)
            {
                switch (connection)
                {
                    case SetConnection _:
                        return (logicGate as RsLogicGate).SetSignal;
                    case ResetConnection _:
                        return (logicGate as RsLogicGate).ResetSignal;
                }
            }
            else if (logicGate is CtLogicGate)
            {
                switch (connection)
                {
                    case CountConnection _:
                        return (logicGate as CtLogicGate).CountSignal;
                    case ResetConnection _:
                        return (logicGate as CtLogicGate).ResetSignal;
                }
            }
            else
            {
                // Only InvandLogicGate and InvorLogicGate reach the normal/inverting split. Any
                // other gate type not handled above throws NotSupportedException.
                if (!(logicGate is InvandLogicGate || logicGate is InvorLogicGate))
                    throw new NotSupportedException("Not supported logic gate found");
                switch (connection)
                {
                    case NormalConnection _:
                        return (logicGate as InvertedInputSupportedLogicGate).NormalSignal;
                    case InvertedConnection _:
                        return (logicGate as InvertedInputSupportedLogicGate).InvertingSignal;
                }
            }

            // Reached when the gate type is handled but the connection subtype does not fit it,
            // such as a CountConnection into an RsLogicGate. It is reported as a
            // CompilationError.InvalidConnection.
            throw new LogicException(string.Format("Invalid connections in {0} Logic gate", logicGate.GetType()), CompilationError.InvalidConnection);
        }
    }
}
