using System;
using System.Collections.Generic;
using System.Linq;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.Rules.Operands;
using Lorvenia.SettingConverter.Tools;
using NLog;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Interface.SettingFiles;


namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    /// <summary>
    /// Define a LED modulation matrix in a result calculation file from a Vampset file.
    /// </summary>
    public class VampsetLedMatrix : VampsetMatrix
    {
        /// <summary>
        /// The outputs of the matrix.
        /// </summary>
        public IReadOnlyList<VampsetLedMatrixOutput> Outputs => outputs;

        /// <summary>
        /// The connections of the matrix.
        /// </summary>
        public IReadOnlyList<VampsetLedMatrixConnection> Connections => connections;

        /// <summary>
        /// The outputs of the matrix.
        /// </summary>
        private readonly List<VampsetLedMatrixOutput> outputs = new List<VampsetLedMatrixOutput>();

        /// <summary>
        /// The descriptions of the outputs of the matrix.
        /// </summary>
        private readonly Dictionary<string, string> outputDescriptions = new Dictionary<string, string>();

        /// <summary>
        /// The connections of the matrix.
        /// </summary>
        private readonly List<VampsetLedMatrixConnection> connections = new List<VampsetLedMatrixConnection>();

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="id">ID of the matrix.</param>
        /// <param name="name">Name of the matrix.</param>
        public VampsetLedMatrix(IItemId id, string name) : base(id, name) { }

        /// <summary>
        /// Clears all information.
        /// </summary>
        public override void Clear()
        {
            base.Clear();
            outputs.Clear();
            outputDescriptions.Clear();
            connections.Clear();
        }

        /// <summary>
        /// Adds a new ouput to the matrix.
        /// </summary>
        /// <param name="output">The output to add.</param>
        public void AddOutput(VampsetLedMatrixOutput output)
        {
            outputs.Add(output);
        }

        /// <summary>
        /// Adds a description for an output to the matrix.
        /// </summary>
        /// <param name="name">The name of the output.</param>
        /// <param name="description">The description of the output.</param>
        public void AddOutputDescription(string name, string description)
        {
            // The first description registered for a name wins; later duplicates are ignored
            // instead of throwing.
            if (!outputDescriptions.ContainsKey(name))
            {
                outputDescriptions.Add(name, description);
            }
        }

        /// <summary>
        /// Adds a connection in the matrix.
        /// </summary>
        /// <param name="inputName">The name of the input.</param>
        /// <param name="outputName">The name of the output.</param>
        /// <param name="type">The type of the connection.</param>
        public override IErrorCollection AddConnection(string inputName, string outputName, MatrixConnectionType type)
        {
            ErrorCollection errors = new ErrorCollection();
            // Names are kept from the LED matrix's own usage, where the matched input is stored as
            // destination and the output as source.
            VampsetMatrixInput destination = inputs.FirstOrDefault(x => string.CompareOrdinal(StringHelper.RemoveRedundantSpaces(x.Setting.TranslatedDescription), StringHelper.RemoveRedundantSpaces(inputName)) == 0);
            if (destination == null)
            {
                errors.AddError(Resources.MatrixErrorMatrixInputNotFound, FullDisplayName, inputName);
            }
            // An output matches on translated description or on raw label, in that order of
            // preference.
            VampsetLedMatrixOutput source = outputs.FirstOrDefault(x => string.CompareOrdinal(StringHelper.RemoveRedundantSpaces(x.Setting.TranslatedDescription), StringHelper.RemoveRedundantSpaces(outputName)) == 0 || string.CompareOrdinal(StringHelper.RemoveRedundantSpaces(x.Setting.Label), StringHelper.RemoveRedundantSpaces(outputName)) == 0);
            if (source == null)
            {
                errors.AddError(Resources.MatrixErrorMatrixOutputNotFound, FullDisplayName, outputName);
            }
            if (errors.Errors.Count == 0)
            {
                // The LED connection keeps direct object references, not indexes, so it does not
                // depend on list order.
                VampsetLedMatrixConnection connection = new VampsetLedMatrixConnection(destination, source, type);
                connections.Add(connection);
            }

            return errors;
        }

        /// <summary>
        /// Checks whether an input is supported.
        /// </summary>
        /// <param name="connection">A connection to check.</param>
        /// <returns>Returns true is the input is supported, false otherwise.</returns>
        public override bool CheckInput(MatrixConnection connection)
        {
            VampsetMatrixInput input = inputs.FirstOrDefault(x => string.CompareOrdinal(StringHelper.RemoveRedundantSpaces(x.Setting.TranslatedDescription), StringHelper.RemoveRedundantSpaces(connection.Input)) == 0);
            bool success = input != null;
            if (input != null)
            {
                connection.InputTranslatedName = input.Setting.TranslatedDescription;
            }
            else
            {
                connection.InputTranslatedName = connection.Input?.Trim() ?? string.Empty;
            }
            return success;
        }

        /// <summary>
        /// Checks whether an output is supported.
        /// </summary>
        /// <param name="connection">A connection to check.</param>
        /// <returns>Returns true is the output is supported, false otherwise.</returns>
        public override bool CheckOutput(MatrixConnection connection)
        {
            // A name registered as an output description is first replaced by its mapped text,
            // which is then matched below; a null Output would throw in TryGetValue.
            if (outputDescriptions.TryGetValue(connection.Output, out string desc))
            {
                // This overwrites Output on the connection, so later reads see the mapped text,
                // not the rule's original text.
                connection.Output = desc;
            }

            VampsetLedMatrixOutput destination = outputs.FirstOrDefault(
                x => string.CompareOrdinal(
                    StringHelper.RemoveRedundantSpaces(x.Setting.TranslatedDescription),
                    StringHelper.RemoveRedundantSpaces(connection.Output)) == 0
                    || string.CompareOrdinal(
                        StringHelper.RemoveRedundantSpaces(x.Setting.Label),
                        StringHelper.RemoveRedundantSpaces(connection.Output)) == 0);
            bool success = destination != null;
            if (destination != null)
            {
                connection.OutputTranslatedName = GetOutputName(destination.Setting.Label, destination.Setting.TranslatedDescription);
            }
            else
            {
                connection.OutputTranslatedName = connection.Output?.Trim() ?? string.Empty;
            }
            return success;
        }

        /// <summary>
        /// Returns the names of the outputs.
        /// </summary>
        /// <returns>Returns an enumeration of the names.</returns>
        public override IEnumerable<string> GetOutputs()
        {
            return outputs.Select(x => GetOutputName(x.Setting.Label, x.Setting.TranslatedDescription).Trim());
        }


        /// <summary>
        /// Returns the supported connection types.
        /// </summary>
        /// <returns>Returns the supported connection types.</returns>
        public override IEnumerable<MatrixConnectionType> GetConnectionTypes()
        {
            return new List<MatrixConnectionType>() { MatrixConnectionType.Connected };
        }

        /// <summary>
        /// Logs the matrix.
        /// </summary>
        /// <param name="level">The log level used to log the script.</param>
        public override void Log(LogLevel level)
        {
            Loggers.Log(level, "----");
            Loggers.Log(level, "Matrix '{0}'", FullDisplayName);
            Loggers.Log(level, "Inputs");
            for (int i = 0; i < Inputs.Count; i++)
            {
                VampsetFileParameter input = Inputs[i].Setting;
                Loggers.Log(level, "Input  [{0,3}] : {1,-32} : '{2}'", i, input.Name, input.TranslatedDescription);
            }
            Loggers.Log(level, "Outputs");
            for (int i = 0; i < Outputs.Count; i++)
            {
                VampsetFileParameter output = Outputs[i].Setting;
                Loggers.Log(level, "Output [{0,3}] : {1,-32} : '{2}'", i, output.Name, GetOutputName(output.Label, output.TranslatedDescription));
            }
        }
    }
}
