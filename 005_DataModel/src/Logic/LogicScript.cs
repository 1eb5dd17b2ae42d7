using System.Collections.Generic;
using System.Linq;
using DataModel.Matrix;

namespace DataModel.Logic
{
    /// <summary>
    /// The device logic as it is stored: columns of logic blocks (MajorOrder) holding function
    /// blocks (MinorOrder), the connections between signals (device signals, gate inputs and
    /// outputs, logic outputs), and the timer settings of the logic outputs.
    /// </summary>
    public class LogicScript
    {
        /// <summary>
        /// Most logic block columns the device runs.
        /// </summary>
        public const int MAX_MAJOR_ORDER = 8;

        private readonly List<Matrix.Connection> connections = new List<Matrix.Connection>();
        private int outputCount;

        /// <summary>
        /// logicOutputCount logic outputs are created, numbered from 0, each with a timer signal
        /// of the same number.
        /// </summary>
        public LogicScript(int logicBitCount, int logicOutputCount, int maxMinorOrder)
        {
            LogicBitCount = logicBitCount;
            MaxMinorOrder = maxMinorOrder;
            for (int i = 0; i < logicOutputCount; i++)
            {
                LogicOutputs.Add(new Signal(Signal.SignalType.LogicOutput) { SignalNro = i, OrderNumber = i, DbName = "LogOut" + (i + 1) });
                LogicOutputTimerSignals.Add(new Signal(Signal.SignalType.LogicOutputTimer) { SignalNro = i, OrderNumber = i, DbName = "LogOutTimer" + (i + 1) });
            }

            LogicOutputTimersMode = Enumerable.Repeat(string.Empty, logicOutputCount).ToArray();
            LogicOutputTimerT1 = new double[logicOutputCount];
            LogicOutputTimerT2 = new double[logicOutputCount];
        }

        /// <summary>
        /// Number of device signals the logic can take as inputs.
        /// </summary>
        public int LogicBitCount { get; set; }

        /// <summary>
        /// Most function blocks in one column.
        /// </summary>
        public int MaxMinorOrder { get; set; }

        public List<LogicBlock> LogicBlocks { get; } = new List<LogicBlock>();

        public IEnumerable<Matrix.Connection> Connections => connections.ToList();

        public List<Signal> LogicOutputs { get; } = new List<Signal>();

        public List<Signal> LogicOutputTimerSignals { get; } = new List<Signal>();

        /// <summary>
        /// Set when the script holds no blocks, so an empty logic is written to the device.
        /// </summary>
        public bool ProduceEmptyLogic { get; set; }

        public bool IsTimerModeEnabled { get; set; }

        public string[] LogicOutputTimersMode { get; private set; }

        public double[] LogicOutputTimerT1 { get; private set; }

        public double[] LogicOutputTimerT2 { get; private set; }

        public double MinT1 { get; set; }

        public double MaxT1 { get; set; } = 300;

        public double MinT2 { get; set; }

        public double MaxT2 { get; set; } = 300;

        /// <summary>
        /// Decimals of the timer values.
        /// </summary>
        public int TimerRangeNumber { get; set; } = 2;

        public string TimerValueUnit { get; set; } = "s";

        /// <summary>
        /// Used part of the device's logic memory in percent: function blocks and the logic
        /// outputs they drive against the room for MAX_MAJOR_ORDER full columns.
        /// </summary>
        public double GetMemoryUsage()
        {
            int capacity = MAX_MAJOR_ORDER * MaxMinorOrder;
            if (capacity <= 0)
            {
                return 0;
            }

            int used = LogicBlocks.Sum(b => b.FunctionBlocks.Count);
            return (used + outputCount) * 100.0 / (capacity + LogicOutputs.Count);
        }

        public void AddOutputCount(int count) => outputCount += count;

        public void ResetUsageCounters() => outputCount = 0;

        public LogicBlock NewLogicBlock()
        {
            var block = new LogicBlock { BlockNro = LogicBlocks.Count };
            LogicBlocks.Add(block);
            return block;
        }

        /// <summary>
        /// Null when there is no such column.
        /// </summary>
        public LogicBlock GetLogicBlock(int index) => index >= 0 && index < LogicBlocks.Count ? LogicBlocks[index] : null;

        public void ClearLogicBlocks() => LogicBlocks.Clear();

        /// <summary>
        /// Adds the block to the column of its MajorOrder (a new column when it has none) and gives
        /// it the next MinorOrder there.
        /// </summary>
        public void AddFunctionBlock(FunctionBlock functionBlock)
        {
            var block = GetLogicBlock(functionBlock.MajorOrder) ?? NewLogicBlock();
            if (!block.FunctionBlocks.Contains(functionBlock))
            {
                functionBlock.MajorOrder = block.BlockNro;
                functionBlock.MinorOrder = block.FunctionBlocks.Count;
                block.AddFunctionBlock(functionBlock);
            }
        }

        /// <summary>
        /// Removes the block and every connection to or from its signals.
        /// </summary>
        public void RemoveFunctionBlock(FunctionBlock functionBlock)
        {
            foreach (var block in LogicBlocks)
            {
                block.FunctionBlocks.Remove(functionBlock);
            }

            connections.RemoveAll(c => c.InputSignal?.FunctionBlock == functionBlock || c.OutputSignal?.FunctionBlock == functionBlock);
        }

        /// <summary>
        /// Position of the signal among the inputs of the block's function blocks, counted across
        /// the blocks in order; -1 when it is not there.
        /// </summary>
        public int GetIndexForInputSignal(LogicBlock logicBlock, Signal signal)
        {
            int index = 0;
            foreach (var functionBlock in logicBlock.FunctionBlocks)
            {
                foreach (var input in functionBlock.InputSignals)
                {
                    if (ReferenceEquals(input, signal))
                    {
                        return index;
                    }

                    index++;
                }
            }

            return -1;
        }

        /// <summary>
        /// Connects source to target; connecting them again only updates Latched.
        /// </summary>
        public void ConnectSignals(Signal source, Signal target, bool latched)
        {
            var connection = FindConnection(source, target);
            if (connection == null)
            {
                connections.Add(new Matrix.Connection(source, target, latched));
            }
            else
            {
                connection.Latched = latched;
            }
        }

        public Matrix.Connection FindConnection(Signal source, Signal target)
        {
            return connections.FirstOrDefault(c => ReferenceEquals(c.InputSignal, source) && ReferenceEquals(c.OutputSignal, target));
        }

        /// <summary>
        /// Matches by DbName, for signals that are copies of the script's own.
        /// </summary>
        public Matrix.Connection FindConnectionBySignalName(Signal source, Signal target)
        {
            return connections.FirstOrDefault(c => c.InputSignal?.DbName == source?.DbName && c.OutputSignal?.DbName == target?.DbName);
        }

        public void RemoveConnection(Matrix.Connection connection)
        {
            if (connection != null)
            {
                connections.Remove(connection);
            }
        }

        public Signal GetLogicOutputForRedirect(int signalNro) => LogicOutputs.FirstOrDefault(s => s.SignalNro == signalNro);

        /// <summary>
        /// The timer signal belonging to a logic output.
        /// </summary>
        public Signal FindSignalForTimerMode(Signal logicOutputSignal)
        {
            return logicOutputSignal == null ? null : LogicOutputTimerSignals.FirstOrDefault(s => s.SignalNro == logicOutputSignal.SignalNro);
        }

        public bool HasLogicOutputEnabledTimerMode(int signalNumber)
        {
            return !string.IsNullOrEmpty(LogicOutputTimersMode[signalNumber]);
        }

        public void SetLogicOutputTimerData(int signalNumber, double t1, double t2, string timerMode)
        {
            if (signalNumber >= 0 && signalNumber < LogicOutputTimersMode.Length)
            {
                LogicOutputTimersMode[signalNumber] = timerMode;
                LogicOutputTimerT1[signalNumber] = t1;
                LogicOutputTimerT2[signalNumber] = t2;
            }
        }

        public void ClearLogicOutputTimerData()
        {
            for (int i = 0; i < LogicOutputTimersMode.Length; i++)
            {
                LogicOutputTimersMode[i] = string.Empty;
                LogicOutputTimerT1[i] = 0;
                LogicOutputTimerT2[i] = 0;
            }
        }

        /// <summary>
        /// Removes all blocks, connections and timer data.
        /// </summary>
        public void Clear()
        {
            LogicBlocks.Clear();
            connections.Clear();
            ClearLogicOutputTimerData();
            ResetUsageCounters();
        }
    }
}
