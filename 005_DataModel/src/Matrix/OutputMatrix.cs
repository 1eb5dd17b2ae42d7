using System;
using System.Collections.Generic;
using System.Linq;
using VelraBex.Common;
using VelraBex.Common.Common.Utils;

namespace DataModel.Matrix
{
    /// <summary>
    /// The OutputMatrix class is the back-end data  II matrix.
    /// </summary>
    public class OutputMatrix
    {
        /// <summary>
        /// Not read anywhere in this class.
        /// </summary>
        public int LogicBitCount { get; set; }

        public void AddInputSignal(Signal signal)
        {
            m_InputSignals.Add(signal);
        }
        private List<Signal> m_InputSignals = new List<Signal>();
        public List<Signal> InputSignals { get { return m_InputSignals; } }

        private List<Signal> m_OutputSignals = new List<Signal>();
        public List<Signal> OutputSignals { get { return m_OutputSignals; } }

        /// <summary>
        /// Returns the input signal for the given name
        /// </summary>
        /// <param name="dbName">The database name of the signal</param>
        /// <returns>The input signal class or null if the name doesn't exist</returns>
        public Signal GetInputByDbName(string dbName)
        {
            try
            {
                // First throws when nothing matches. The exception is logged and null is returned,
                // so a missing name costs a logged error.
                return m_InputSignals.First(s => s.DbName == dbName);
            }
            catch (InvalidOperationException ex)
            {
                EPLogger.Current.Error(
                    VelraBex.Infrastructure.Enums.LogPrefix.PC,
                    "OutputMatrix.GetInputByDbName",
                    ex,
                    dbName);
            }

            return null;
        }
        /// <summary>
        /// Adds a new output signal to the matrix
        /// </summary>
        /// <param name="signal">The signal object to add</param>
        public void AddOutputSignal(Signal signal)
        {
            m_OutputSignals.Add(signal);
        }
        /// <summary>
        /// Returns an output signal at the given index
        /// </summary>
        /// <param name="index">The index</param>
        /// <returns>The output signal class</returns>
        public Signal GetOutputAtIdx(int index)
        {
            // Throws ArgumentOutOfRangeException for an index outside the list.
            return m_OutputSignals[index];
        }
        /// <summary>
        /// Returns the output signal for the given signal name
        /// </summary>
        /// <param name="dbName">The database name of the signal</param>
        /// <returns>The output signal class or null if the name doesn't exist</returns>
        public Signal GetOutputByDbName(string dbName)
        {
            try
            {
                return m_OutputSignals.First(s => s.DbName == dbName);
            }
            catch (InvalidOperationException ex)
            {
                EPLogger.Current.Error(
                    VelraBex.Infrastructure.Enums.LogPrefix.PC,
                    "OutputMatrix.GetOutputByDbName",
                    ex,
                    dbName);
            }

            return null;
        }
        /// <summary>
        /// Adds a input (DI or UI) to output (LED or relay or VO) connect in the matrix
        /// </summary>
        public void AddConnection(Signal input, Signal output, bool latched = false)
        {
            // Pairs are matched by reference, so at most one connection exists per input and
            // output. A repeat call only updates Latched, and SingleOrDefault throws if duplicates
            // were ever added directly.
            var conn = m_Connections.SingleOrDefault(c => c.InputSignal == input && c.OutputSignal == output);
            if (conn == null)
            {
                m_Connections.Add(new Connection(input, output, latched));
            }
            else
            {
                conn.Latched = latched;
            }
        }

        private List<Connection> m_Connections = new List<Connection>();

        /// <summary>
        /// Returns a collection of all connections, where a logical signal is present
        /// </summary>
        /// <param name="input">The input</param>
        /// <returns>The collection of connections</returns>
        public IEnumerable<Connection> GetConnectionsForLogicOutput(Signal input)
        {
            // Also matches other signals that share the same LowerLayerData, which includes two
            // nulls. Connections whose output has no DbName are excluded. A null input throws.
            return m_Connections.Where(conn =>
                ((conn.InputSignal == input || conn.InputSignal.LowerLayerData == input.LowerLayerData) && conn.OutputSignal.DbName != null));
        }

        /// <summary>
        /// Adds a new logic input signal
        /// </summary>
        /// <param name="signal">The signal object to add</param>
        public void AddLogicInputSignal(Signal signal)
        {
            m_LogicInputSignals.Add(signal);
        }
        /// <summary>
        /// Returns a logic input signal at the given index
        /// </summary>
        /// <param name="index">The index</param>
        /// <returns>The logic input signal class</returns>
        public Signal GetLogicInputByIdx(int index)
        {
            return m_LogicInputSignals[index];
        }
        public int LogicInputCount { get { return m_LogicInputSignals.Count; } }

        private List<Signal> m_LogicInputSignals = new List<Signal>();

        public List<Signal> GetLogicInputSignals()
        {
            return m_LogicInputSignals;
        }

        public IEnumerable<Connection> ConnectionsForLogicInput(Signal logInput)
        {
            // The query is deferred, so it reflects connections added after the call until it is
            // enumerated.
            return m_Connections
                .Where(conn => conn.OutputSignal == logInput);
        }

        public List<Signal> ListInputsForLogicInput(Signal logInput)
        {
            List<Signal> signals = new List<Signal>();
            foreach (Connection conn in ConnectionsForLogicInput(logInput))
            {
                signals.Add(conn.InputSignal);
            }
            return signals;
        }

        public IEnumerable<Connection> GetConnectionsForLogicOutputTimer(Signal logicOutputSignal)
        {
            // Matches on SignalNro and type instead of reference, so any timer signal with the
            // same number qualifies.
            return m_Connections.Where(connection =>
                {
                    return
                        connection.InputSignal.SignalNro == logicOutputSignal.SignalNro &&
                        connection.InputSignal.Type == Signal.SignalType.LogicOutputTimer &&
                        connection.OutputSignal.DbName != null;
                });
        }
    }
}
