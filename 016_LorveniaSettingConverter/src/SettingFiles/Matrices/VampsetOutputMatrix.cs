/*
 * Output matrix of a Vampset settings file, holding output entries and the connections added to it
 * next to the inputs list from VampsetMatrix. Names match after RemoveRedundantSpaces, compared
 * ordinally, so letter case matters. Inputs match by translated description, and outputs by label
 * or translated description. The Check methods write display names back onto the connection, and
 * AddConnection stores a link once both ends are found. Two clearing methods set fixed positions
 * of the inputs' Value vectors to "0".
 */
using System.Collections.Generic;
using System.Linq;
using NLog;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.SettingFiles.Matrices;
using Lorvenia.SettingConverter.Tools;
using IItemId = Lorvenia.SettingConverter.Interface.SettingFiles.IItemId;

namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    public class VampsetOutputMatrix : VampsetMatrix
    {
        /// <summary>
        /// Positions that ClearLogicOutputs sets to "0" in each matching input's Value vector; they
        /// include every position that ClearLogicInputs touches, even in extended mode.
        /// </summary>
        private static readonly int[] LogicOutputIndicesToClear = new int[]
        {
            0, 1, 2, 3, 7, 10, 11, 12, 14, 15, 17, 18, 19, 20, 21, 22, 23, 24
        };

        private readonly List<VampsetOutputMatrixOutput> outputs = new List<VampsetOutputMatrixOutput>();
        private readonly List<VampsetOutputMatrixConnection> connections = new List<VampsetOutputMatrixConnection>();

        public IReadOnlyList<VampsetOutputMatrixOutput> Outputs => outputs;
        public IReadOnlyList<VampsetOutputMatrixConnection> Connections => connections;

        public VampsetOutputMatrix(IItemId id, string name) :
            base(id, name)
        {
        }

        /// <summary>
        /// Only this class's outputs and connections are emptied here, after the base class resets
        /// its own state.
        /// </summary>
        public override void Clear()
        {
            base.Clear();
            outputs.Clear();
            connections.Clear();
        }

        public void AddOutput(VampsetOutputMatrixOutput output)
        {
            outputs.Add(output);
        }

        public override bool CheckInput(MatrixConnection connection)
        {
            // The first input whose normalized description equals the normalized name wins, so
            // duplicate descriptions resolve to the earliest one.
            VampsetMatrixInput input = inputs.FirstOrDefault(x => string.CompareOrdinal(x.Setting.TranslatedDescription.RemoveRedundantSpaces(), connection.Input.RemoveRedundantSpaces()) == 0);
            bool exists = input != null;
            if (input != null)
            {
                // The file's own text is stored, not the normalized form; on a miss the requested
                // name is trimmed, or stored as empty when it is null.
                connection.InputTranslatedName = input.Setting.TranslatedDescription;
            }
            else
            {
                connection.InputTranslatedName = connection.Input?.Trim() ?? string.Empty;
            }
            return exists;
        }

        public override bool CheckOutput(MatrixConnection connection)
        {
            // Within each output, the label is tested before the description, and the first output
            // matching either one is used.
            VampsetOutputMatrixOutput output = outputs.FirstOrDefault(x => string.CompareOrdinal(x.Setting.Label.RemoveRedundantSpaces(), connection.Output.RemoveRedundantSpaces()) == 0 || string.CompareOrdinal(x.Setting.TranslatedDescription.RemoveRedundantSpaces(), connection.Output.RemoveRedundantSpaces()) == 0);
            bool exists = output != null;
            if (output != null)
            {
                connection.OutputTranslatedName = GetOutputName(output.Setting.Label, output.Setting.TranslatedDescription);
            }
            else
            {
                connection.OutputTranslatedName = connection.Output?.Trim() ?? string.Empty;
            }
            return exists;
        }

        /// <summary>
        /// Both lookups always run, so a missing input and a missing output are reported together.
        /// The connection is stored only when both are found, and the type is not checked against
        /// GetConnectionTypes here. Adding the same pair twice stores two entries.
        /// </summary>
        public override IErrorCollection AddConnection(string inputName, string outputName, MatrixConnectionType type)
        {
            var retVal = new ErrorCollection();
            VampsetMatrixInput input = inputs.FirstOrDefault(x => string.CompareOrdinal(x.Setting.TranslatedDescription.RemoveRedundantSpaces(), inputName.RemoveRedundantSpaces()) == 0);
            if (input == null)
            {
                retVal.AddError(Lorvenia.SettingConverter.Properties.Resources.MatrixErrorMatrixInputNotFound, FullDisplayName, inputName);
            }

            VampsetOutputMatrixOutput output = outputs.FirstOrDefault(x => string.CompareOrdinal(x.Setting.Label.RemoveRedundantSpaces(), outputName.RemoveRedundantSpaces()) == 0 || string.CompareOrdinal(x.Setting.TranslatedDescription.RemoveRedundantSpaces(), outputName.RemoveRedundantSpaces()) == 0);
            if (output == null)
            {
                retVal.AddError(Lorvenia.SettingConverter.Properties.Resources.MatrixErrorMatrixOutputNotFound, FullDisplayName, outputName);
            }

            if (retVal.Errors.Count == 0)
            {
                var connection = new VampsetOutputMatrixConnection(input, output, type);
                connections.Add(connection);
            }

            return retVal;
        }

        public override IEnumerable<string> GetOutputs()
        {
            // Names are built the same way as in CheckOutput, then trimmed.
            return outputs.Select(x => GetOutputName(x.Setting.Label, x.Setting.TranslatedDescription).Trim());
        }

        public override IEnumerable<MatrixConnectionType> GetConnectionTypes()
        {
            // A new list is built on each call; only these two types pass CheckConnectionType for
            // this matrix.
            return new List<MatrixConnectionType>
            {
                MatrixConnectionType.Connected,
                MatrixConnectionType.ConnectedAndLatched
            };
        }

        public void ClearLogicOutputs()
        {
            // Only inputs whose parameter name starts with one of these two prefixes are cleared;
            // the others are left untouched.
            foreach (VampsetMatrixInput input in inputs.Where(x => x.Setting.Name.StartsWith("OMC_LMatrix") || (x.Setting.Name.StartsWith("OMC_Log"))))
            {
                SettingVectorProperty valueProperty = input.Setting.GetVectorProperty("Value");
                if (valueProperty != null)
                {
                    foreach (int index in LogicOutputIndicesToClear)
                    {
                        valueProperty.SetValue(index, "0");
                    }
                }
            }
        }

        /// <summary>
        /// Unlike ClearLogicOutputs, this clears every input. Positions 7 and 10 are always
        /// cleared, and positions 19 to 24 only in extended mode.
        /// </summary>
        public void ClearLogicInputs(bool extendedMode)
        {
            foreach (VampsetMatrixInput input in inputs)
            {
                SettingVectorProperty valueProperty = input.Setting.GetVectorProperty("Value");
                if (valueProperty != null)
                {
                    valueProperty.SetValue(7, "0");
                    valueProperty.SetValue(10, "0");
                    if (extendedMode)
                    {
                        valueProperty.SetValue(19, "0");
                        valueProperty.SetValue(20, "0");
                        valueProperty.SetValue(21, "0");
                        valueProperty.SetValue(22, "0");
                        valueProperty.SetValue(23, "0");
                        valueProperty.SetValue(24, "0");
                    }
                }
            }
        }

        /// <summary>
        /// Unlike the base listing, this fills the middle column with each parameter's name and
        /// reads Inputs and Outputs directly.
        /// </summary>
        public override void Log(LogLevel level)
        {
            Loggers.Log(level, "----");
            Loggers.Log(level, "Matrix '{0}'", FullDisplayName);
            Loggers.Log(level, "Inputs");
            for (int i = 0; i < Inputs.Count; i++)
            {
                VampsetFileParameter setting = Inputs[i].Setting;
                Loggers.Log(level, "Input  [{0,3}] : {1,-32} : '{2}'", i, setting.Name, setting.TranslatedDescription);
            }

            Loggers.Log(level, "Outputs");
            for (int i = 0; i < Outputs.Count; i++)
            {
                VampsetFileParameter setting = Outputs[i].Setting;
                Loggers.Log(level, "Output [{0,3}] : {1,-32} : '{2}'", i, setting.Name, GetOutputName(setting.Label, setting.TranslatedDescription));
            }
        }
    }
}
