/*
 * Turns a LogicWorkspace's LogicScript into a wired object graph in a fixed order. First it makes
 * one LogicGate per FunctionBlock. Then each script connection creates Input, LogicOutput and
 * Output items. Next each LogicOutput is linked to the gate that produces its signal, and finally,
 * when timer mode is on, timers are set up along with the outputs they feed. Gates must exist
 * before connections are processed, because every wiring helper finds gates through
 * workspace.FindLogicGate. Each created item is added to the workspace and given an
 * ItemsBuildIndex equal to its position in the matching workspace list.
 */
using DataModel.Logic;
using DataModel.Matrix;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.ConcreteLogicGates;
using VelraBex.DomainModel.Logic.Exceptions;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.DomainModel.Logic.Factories;
using VelraBex.Infrastructure.Domain.Logic;
using System;
using System.Collections.Generic;
using System.Linq;

namespace VelraBex.DomainModel.Logic
{
    /// <summary>
    /// Build a workspace: LogicOutput -> LogicGate -> Outputs
    ///                    nn Inputs /
    /// </summary>
    internal static class WorkspaceBuilder
    {
		public static void BuildWorkspace(LogicWorkspace workspace)
		{
			List<LogicBlock> logicBlocks = workspace.LogicScript.LogicBlocks;
			// i is the logic block's position and becomes the gate's column index; j is the
			// function block's position within that logic block and becomes its block index. For
			// two logic blocks holding 3 and 2 function blocks, five gates are made with (column,
			// block) pairs (0,0), (0,1), (0,2), (1,0), (1,1).
			for(int i = 0; i < logicBlocks.Count; i++)
			{
				List<FunctionBlock> functionBlocks = logicBlocks[i].FunctionBlocks;
				for (int j = 0; j < functionBlocks.Count; j++)
				{
					LogicGate logicGate = LogicGateFactory.CreateLogicGate(functionBlocks[j]);
					logicGate.SetBlockIndex(j);
					logicGate.BuilderSetLogicGateColumnIndex(i);
					workspace.BuilderAdd(logicGate);
				}
			}

			// Connections that feed a logic-output redirect are collected here and removed from
			// the script after the loop, because the loop is still enumerating
			// LogicScript.Connections.
			List<DataModel.Matrix.Connection> logicOutputConnections = new List<DataModel.Matrix.Connection>();
			// Timer-to-Output connections are held back until the timers are initialised, so the
			// new Output can be attached to the timer object rather than to a plain LogicOutput.
			List<DataModel.Matrix.Connection> logicOutputTimerConnections = new List<DataModel.Matrix.Connection>();
			foreach (var connection in workspace.LogicScript.Connections)
			{
				Signal inputSignal = connection.InputSignal;
				Signal outputSignal = connection.OutputSignal;
				// A connection missing either end is skipped without error.
				if (inputSignal != null && outputSignal != null)
				{
					// Dispatch is first on the type of the connection's source signal, then on the
					// type of its target; some pairs are ignored on purpose and others throw.
					switch (inputSignal.Type)
					{
						case Signal.SignalType.Output:
							if (outputSignal.Type == Signal.SignalType.LogicGate)
							{
								// The source is an external signal: a new Input item is created
								// for it and wired into the slot of the target gate chosen by
								// SignalNro.
								ConnectInputWithLogicGate(workspace, inputSignal, outputSignal);
							}
							else if (outputSignal.Type == Signal.SignalType.Output)
							{
								// Output to Output: the source becomes a LogicOutput, reused if
								// one already exists for that signal, and it drives a new Output.
								ConnectLogicOutputWithOutput(workspace, inputSignal, outputSignal, connection.Latched);
							}
							else
							{
								throw new NotImplementedException();
							}

							break;
						case Signal.SignalType.StartFromInput:
							throw new NotImplementedException();
						case Signal.SignalType.StartFromLogicOutputTimer:
							if (outputSignal.Type == Signal.SignalType.LogicGate)
							{
								// A timer source that feeds a gate is handled like an ordinary
								// external input signal.
								ConnectInputWithLogicGate(workspace, inputSignal, outputSignal);
							}
							else if (outputSignal.Type == Signal.SignalType.StartFromInput)
							{
							}
							else if (outputSignal.Type == Signal.SignalType.Output)
							{
								// Deferred to ConnectLogicOutputTimersOutputs. A timer source
								// paired with a StartFromInput target is ignored just above.
								logicOutputTimerConnections.Add(connection);
							}
							else
							{
								throw new LogicException("Unexpected signal type", CompilationError.BuilderError);
							}

							break;
						case Signal.SignalType.LogicOutput:
						case Signal.SignalType.StartFromLogicOutputRedirect:
							// LogicOutput-to-LogicOutput pairs are ignored; only Output targets
							// create items.
							if (outputSignal.Type == Signal.SignalType.LogicOutput)
							{
							}
							else if (outputSignal.Type == Signal.SignalType.Output)
							{
								ConnectLogicOutputWithOutput(workspace, inputSignal, outputSignal, connection.Latched);
							}
							else
							{
								throw new NotImplementedException();
							}

							break;
						case Signal.SignalType.LogicGate:
							throw new LogicException("This should never happen, since the input for a connection can't be an input itself", CompilationError.BuilderError);
						case Signal.SignalType.StartFromLogicGate:
							if (outputSignal.Type == Signal.SignalType.LogicGate)
							{
								// A gate feeding another gate: the target's SignalNro picks the
								// receiving slot.
								ConnectLogicGateWithLogicGate(workspace, inputSignal, outputSignal);
							}
							else if (outputSignal.Type == Signal.SignalType.StartFromLogicOutputRedirect)
							{
								// The redirect's SignalNro indexes a logic output in the script.
								// The new LogicOutput is linked to its gate later by
								// ConnectLogicOutputsWithLogicGates. For a StartFromLogicGate
								// source, targets of any other type fall through with no action.
								Signal logicOutputSignal = workspace.LogicScript.GetLogicOutputForRedirect(outputSignal.SignalNro);
								if (logicOutputSignal == null)
								{
									throw new LogicException($"There is no such LogicOutput with index {outputSignal.SignalNro}", CompilationError.BuilderError);
								}
								LogicOutput logicOutput = new LogicOutput(logicOutputSignal);
								workspace.Add(logicOutput);
								// Records the new item's position in workspace.LogicOutputs right
								// after it is added.
								logicOutput.ItemsBuildIndex = workspace.LogicOutputs.IndexOf(logicOutput);

								logicOutputConnections.Add(connection);
							}
							break;
						default:
							throw new LogicException("Unexpected signal type", CompilationError.BuilderError);
					}
				}
			}

			// By this point every removed connection has already produced its LogicOutput.
			foreach (DataModel.Matrix.Connection logicOutputConnection in logicOutputConnections)
			{
				workspace.LogicScript.RemoveConnection(logicOutputConnection);
			}

			// Runs after all LogicOutputs exist, so each one can be attached to the gate whose
			// signal it carries.
			ConnectLogicOutputsWithLogicGates(workspace);
			if (workspace.IsTimerModeEnabled)
			{
				// Order matters: ConnectLogicOutputTimers calls InitTimerMode on eligible outputs,
				// and the next call reads IsTimerModeEnabled and LogicOutputTimer from those
				// outputs.
				ConnectLogicOutputTimers(workspace);
				ConnectLogicOutputTimersOutputs(workspace, logicOutputTimerConnections);
			}
		}

		private static void ConnectLogicOutputTimersOutputs(LogicWorkspace workspace, List<DataModel.Matrix.Connection> logicOutputTimerConnections)
		{
			// For each timer-enabled logic output, deferred connections are matched by comparing
			// the DbName of the connection's source with the DbName of the timer's signal. Each
			// match yields a new Output driven by the timer. If no connections were deferred,
			// nothing is created.
			foreach (LogicOutput timerLogicOutput in workspace.LogicOutputs.Where(x => x.IsTimerModeEnabled))
			{
				foreach (var connection in logicOutputTimerConnections.Where(x => x.InputSignal.DbName == timerLogicOutput.LogicOutputTimer.Signal.DbName))
				{
					// The timer is cast to LogicOutput so that the shared overload can add the
					// Output and connect it to the timer.
					ConnectLogicOutputWithOutput(workspace, connection.OutputSignal, connection.Latched, (LogicOutput)timerLogicOutput.LogicOutputTimer);
				}
			}
		}

		private static void ConnectLogicOutputTimers(LogicWorkspace workspace)
		{
			foreach (LogicOutput logicOutput in workspace.LogicOutputs)
			{
				// The signal number indexes three parallel script arrays. Every logic output must
				// fit all three, even one whose timer mode is off. With arrays of length 8, signal
				// numbers 0 to 7 pass, while 8 or -1 throws BuilderError.
				int signalNumber = logicOutput.SignalNumber;
				if (signalNumber >= 0
					&& workspace.LogicScript.LogicOutputTimersMode.Length > signalNumber
					&& workspace.LogicScript.LogicOutputTimerT1.Length > signalNumber
					&& workspace.LogicScript.LogicOutputTimerT2.Length > signalNumber)
				{
					// Within range, only outputs whose timer mode the script reports as enabled
					// receive the mode, T1, T2, timer range number and value unit.
					if (workspace.LogicScript.HasLogicOutputEnabledTimerMode(signalNumber))
					{
						logicOutput.InitTimerMode(workspace.LogicScript.LogicOutputTimersMode[signalNumber],
							workspace.LogicScript.LogicOutputTimerT1[signalNumber],
							workspace.LogicScript.LogicOutputTimerT2[signalNumber],
							workspace.LogicScript.TimerRangeNumber, workspace.LogicScript.TimerValueUnit);
					}
				}
				else
				{
					throw new LogicException($"There is no such LogicOutputTimer with index {signalNumber}", CompilationError.BuilderError);
				}
			}
		}

		private static void ConnectLogicOutputsWithLogicGates(LogicWorkspace workspace)
        {
            foreach (LogicOutput logicOutput in workspace.LogicOutputs)
            {
				// A logic output whose signal maps to no gate is left unconnected, because the
				// null-conditional call is skipped.
				workspace.FindLogicGate(logicOutput.Signal)
									?.BuilderConnectOutput(logicOutput);
            }
        }

        // - Create if missing
        private static void ConnectLogicOutputWithOutput(LogicWorkspace workspace, Signal inputSignal, Signal outputSignal, bool isLatched)
        {
            // Reuses the LogicOutput already registered for this signal, so several connections
            // from one source share a single LogicOutput while each still gets its own Output.
            LogicOutput logicOutput = workspace.FindLogicOutput(inputSignal);
            if (logicOutput == null)
            {
                logicOutput = new LogicOutput(inputSignal);
				workspace.Add(logicOutput);
				// ItemsBuildIndex is the new item's position in workspace.LogicOutputs right after
				// it is added.
				logicOutput.ItemsBuildIndex = workspace.LogicOutputs.IndexOf(logicOutput);
			}

			ConnectLogicOutputWithOutput(workspace, outputSignal, isLatched, logicOutput);
        }

		private static void ConnectLogicOutputWithOutput(LogicWorkspace workspace, Signal outputSignal, bool isLatched, LogicOutput logicOutput)
		{
			// A new Output is created on every call; outputs are never looked up or shared.
			Output output = new Output(outputSignal);
			workspace.Add(output);
			output.ItemsBuildIndex = workspace.Outputs.IndexOf(output);
			output.SetLatched(isLatched);

			// With a null logicOutput, the Output is still added to the workspace but is left
			// undriven.
			logicOutput?.BuilderConnect(output);
		}

		private static void ConnectLogicGateWithLogicGate(LogicWorkspace workspace, Signal inputSignal, Signal outputSignal)
        {
			// The source gate comes from the connection's input signal and the receiving gate from
			// its output signal; the output signal's SignalNro chooses which slot receives the
			// source.
			var inputLogicGate = workspace.FindLogicGate(inputSignal.FunctionBlock);
            var outputLogicGate = workspace.FindLogicGate(outputSignal.FunctionBlock);

			ConnectLogicGateInput(outputLogicGate, inputLogicGate, outputSignal.SignalNro);
        }


        private static void ConnectInputWithLogicGate(LogicWorkspace workspace, Signal inputSignal, Signal outputSignal)
        {
            // Input items are not looked up, unlike LogicOutput: each connection from an external
            // signal creates a separate Input.
            Input input = new Input(inputSignal);
			workspace.Add(input);
			input.ItemsBuildIndex = workspace.Inputs.IndexOf(input);

            LogicGate outputLogicGate = workspace.FindLogicGate(outputSignal.FunctionBlock);
            ConnectLogicGateInput(outputLogicGate, input, outputSignal.SignalNro);
        }


        /// <summary>
        /// Connects item as a source into a slot of the gate passed first, which is the receiving
        /// gate. Cases are tested in order, so a gate that matches several patterns takes the
        /// first. An item that is neither an Input nor a LogicGate falls through the inner switches
        /// with no effect. A null gate matches no type pattern, reaches the default branch and
        /// throws NotImplementedException.
        /// </summary>
        private static void ConnectLogicGateInput(LogicGate inputLogicGate, ILogicItem item, int outputSignalIndex)
        {
			switch (inputLogicGate)
			{
				case InvertedInputSupportedLogicGate invertedInputSupportedLogicGate:
					// Slot 0 is the normal input and slot 1 the inverted input; any other index
					// throws BuilderError.
					switch(outputSignalIndex)
					{
						case 0:
							switch (item)
							{
								case Input input:
									invertedInputSupportedLogicGate.BuilderConnectInput(input);
									break;
								case LogicGate logicGate:
									invertedInputSupportedLogicGate.BuilderConnectInput(logicGate);
									break;
							}
							break;
						case 1:
							switch(item)
							{
								case Input input:
									invertedInputSupportedLogicGate.BuilderConnectInvertedInput(input);
									break;
								case LogicGate logicGate:
                                    invertedInputSupportedLogicGate.BuilderConnectInvertedInput(logicGate);
                                    break;
							}
							break;
						default:
							throw new LogicException("Invalid connection for InvertedInputSupportedLogicGate", CompilationError.BuilderError);
					}
					break;
				case AndOrLogicGate andOrLogicGate:
					// AndOr: slot 0 feeds the AND part and slot 1 the OR part.
					switch (outputSignalIndex)
					{
						case 0:
							{
								switch (item)
								{
									case Input input:
										andOrLogicGate.BuilderConnectAndInput(input);
										break;
									case LogicGate logicGate:
										andOrLogicGate.BuilderConnectAndInput(logicGate);
										break;
								}
							}
							break;
						case 1:
							{
								switch (item)
								{
									case Input input:
										andOrLogicGate.BuilderConnectOrInput(input);
										break;
									case LogicGate logicGate:
										andOrLogicGate.BuilderConnectOrInput(logicGate);
										break;
								}
							}
							break;
						default:
							throw new LogicException("Invalid connection for AndOrLogicGate", CompilationError.BuilderError);
					}
					break;
				case OrAndLogicGate orAndLogicGate:
					// OrAnd reverses that mapping: slot 0 feeds the OR part and slot 1 the AND
					// part.
					switch (outputSignalIndex)
					{
						case 0:
							{
								switch (item)
								{
									case Input input:
										orAndLogicGate.BuilderConnectOrInput(input);
										break;
									case LogicGate logicGate:
										orAndLogicGate.BuilderConnectOrInput(logicGate);
										break;
								}
							}
							break;
						case 1:
							{
								switch (item)
								{
									case Input input:
										orAndLogicGate.BuilderConnectAndInput(input);
										break;
									case LogicGate logicGate:
										orAndLogicGate.BuilderConnectAndInput(logicGate);
										break;
								}
							}
							break;
						default:
							throw new LogicException("Invalid connection for OrAndLogicGate", CompilationError.BuilderError);
					}
					break;
				case RsdlLogicGate rsdlLogicGate:
                    // RSDL slots are 0 set, 1 D, 2 load and 3 reset; for example, SignalNro 2 from
                    // a gate calls BuilderConnectLoadInput with that gate.
                    switch (outputSignalIndex)
					{
						case 0:
							{
                                switch (item)
                                {
                                    case Input input:
                                        rsdlLogicGate.BuilderConnectSetInput(input);
                                        break;
                                    case LogicGate logicGate:
                                        rsdlLogicGate.BuilderConnectSetInput(logicGate);
                                        break;
                                }
							}
							break;
						case 1:
							{
                                switch (item)
                                {
                                    case Input input:
                                        rsdlLogicGate.BuilderConnectDInput(input);
                                        break;
                                    case LogicGate logicGate:
                                        rsdlLogicGate.BuilderConnectDInput(logicGate);
                                        break;
                                }
							}
							break;
						case 2:
							{
								switch (item)
								{
									case Input input:
										rsdlLogicGate.BuilderConnectLoadInput(input);
										break;
									case LogicGate logicGate:
                                        rsdlLogicGate.BuilderConnectLoadInput(logicGate);
                                        break;
								}
							}
							break;
						case 3:
							{
								switch (item)
								{
									case Input input:
										rsdlLogicGate.BuilderConnectResetInput(input);
										break;
									case LogicGate logicGate:
                                        rsdlLogicGate.BuilderConnectResetInput(logicGate);
                                        break;
								}
							}
							break;
						default:
							throw new LogicException("Invalid connection for RsdlLogicGate", CompilationError.BuilderError);
					}
					break;
				case RsLogicGate rsLogicGate:
					// RS slots are 0 set and 1 reset.
					switch (outputSignalIndex)
					{
						case 0:
							{
								switch (item)
								{
									case Input input:
										rsLogicGate.BuilderConnectSetInput(input);
										break;
									case LogicGate logicGate:
										rsLogicGate.BuilderConnectSetInput(logicGate);
										break;
								}
							}
							break;
						case 1:
							{
								switch (item)
								{
									case Input input:
										rsLogicGate.BuilderConnectResetInput(input);
										break;
									case LogicGate logicGate:
										rsLogicGate.BuilderConnectResetInput(logicGate);
										break;
								}
							}
							break;
						default:
							throw new LogicException("Invalid connection for RsLogicGate", CompilationError.BuilderError);
					}
					break;
				case CtLogicGate ctLogicGate:
                    // CT slots are 0 count and 1 reset.
                    switch (outputSignalIndex)
                    {
                        case 0:
                            {
                                switch (item)
                                {
                                    case Input input:
                                        ctLogicGate.BuilderConnectCountInput(input);
                                        break;
                                    case LogicGate logicGate:
                                        ctLogicGate.BuilderConnectCountInput(logicGate);
                                        break;
                                }
                            }
                            break;
                        case 1:
                            {
								switch (item)
								{
									case Input input:
										ctLogicGate.BuilderConnectResetInput(input);
                                        break;
                                    case LogicGate logicGate:
                                        ctLogicGate.BuilderConnectResetInput(logicGate);
                                        break;
                                }
                            }
                            break;
                        default:
                            throw new LogicException("Invalid connection for CtLogicGate", CompilationError.BuilderError);
                    }
                    break;
                case SingleTypeInputLogicGate singleInputLogicGate:
					// Single-type gates ignore the slot index, and the link is made from the
					// source side: an Input connects itself to the gate, or the source gate
					// connects its output to it.
					switch (item)
					{
						case Input input:
							input.BuilderConnect(singleInputLogicGate);
							break;
						case LogicGate logicGate:
							logicGate.BuilderConnectOutput(singleInputLogicGate);
							break;
					}
                    break;
				default:
					throw new NotImplementedException();
			}
        }
    }
}
