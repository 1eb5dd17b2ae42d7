/*
 * Applies textual state entries to a LogicWorkspace. UpdateLogicGatesMatrixState pulls the numbers
 * out of each entry and pushes them into the matching gate or logic output timer.
 * UpdateActiveSignals clears, then re-marks, which inputs and logic outputs carry an active
 * signal.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.ConcreteLogicGates;

namespace VelraBex.DomainModel.Logic
{
    internal class MatrixStateParser
    {
        private const string stateGroupName = "sValue";
        private const string TrueValue = "1";
        /// <summary>
        /// Picks out each run of decimal digits; how many runs an entry holds decides whether it
        /// describes a gate or a timer.
        /// </summary>
        private static readonly Regex StateLMatrixRegex = new Regex(@"[0-9]+");
        /// <summary>
        /// Captures the bracketed text after "S=" into the sValue group.
        /// </summary>
        private static readonly Regex SvalueRegex = new Regex($@"S=\[(?<{stateGroupName}>[\w\d\+]+)\]");

        public static void UpdateLogicGatesMatrixState(LogicWorkspace workspace, string[] stateLMatrix)
        {
            foreach (var stateItem in stateLMatrix)
            {
                var match = StateLMatrixRegex.Matches(stateItem);
                switch (match.Count)
                {
                    // Six numbers describe a gate: column, block, an integer used only by
                    // CtLogicGate, a flag, an integer and a flag. A flag is true only when its
                    // text is exactly "1". Example: 3 2 0 1 5 0 selects the gate in column 3,
                    // block 2, and passes true, 5, false, with 0 passed first for a CtLogicGate.
                    case 6:
                        var logicGate = workspace.LogicGates.FirstOrDefault(x => x.LogicGateColumnIndex == int.Parse(match[0].Value) && x.BlockIndex == int.Parse(match[1].Value));
                        if (logicGate != null)
                        {
                            if (logicGate is CtLogicGate)
                            {
                                (logicGate as CtLogicGate).SetMatrixData(int.Parse(match[2].Value), match[3].Value == TrueValue, int.Parse(match[4].Value),
                                    match[5].Value == TrueValue);
                            }
                            else
                            {
                                logicGate.SetMatrixData(match[3].Value == TrueValue, int.Parse(match[4].Value),
                                    match[5].Value == TrueValue);
                            }
                        }
                        break;
                    case 8:
                    case 9: // In this state we need to read sValue using the parser
                        var sMatch = SvalueRegex.Match(stateItem);
                        if (sMatch.Success)
                        {
                            // The delay mode is the seventh number when nine are found and the
                            // sixth when eight are found. The first number selects the timer and
                            // the next two are flags. A timer that is not found is skipped by the
                            // null-conditional call.
                            var delayMode = match.Count == 9 ? int.Parse(match[6].Value) : int.Parse(match[5].Value);
                            var sValue = sMatch.Groups[stateGroupName];
                            workspace.GetLogicOutputTimer(int.Parse(match[0].Value))?.SetTimerData(match[1].Value == TrueValue, match[2].Value == TrueValue, sValue.Value, delayMode);
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Clears the active flag on every active input and logic output first, then sets it on
        /// each whose signal DbName is listed, so names not listed end up inactive.
        /// </summary>
        public static void UpdateActiveSignals(LogicWorkspace logicWorkspace, string[] activeSignals)
        {
            DisableActiveSignal(logicWorkspace.Inputs.Where(x => x.IsActiveSignal));
            DisableActiveSignal(logicWorkspace.LogicOutputs.Where(x => x.IsActiveSignal));
            foreach (var activeSignal in activeSignals)
            {
                SetupActiveSignal(logicWorkspace.Inputs, activeSignal);
                SetupActiveSignal(logicWorkspace.LogicOutputs, activeSignal);
            }
        }

        private static void SetupActiveSignal(System.Collections.Generic.IEnumerable<SignalSupportedLogicItem> signalSupportedLogicItems, string activeSignal)
        {
            // Items without a signal compare as null and never match a non-null name; ToList fixes
            // the selection before any flag is changed.
            foreach (var signalSupportedLogicItem in signalSupportedLogicItems.Where(x => x.Signal?.DbName == activeSignal).ToList())
            {
                signalSupportedLogicItem.SetAsActiveSignal();
            }
        }

        private static void DisableActiveSignal(System.Collections.Generic.IEnumerable<SignalSupportedLogicItem> signalSupportedLogicItems)
        {
            foreach (var signalSupportedLogicItem in signalSupportedLogicItems)
            {
                signalSupportedLogicItem.SetAsUnActiveSignal();
            }
        }
    }
}
