using System;
using System.Collections.Generic;
using System.Linq;
using NLog;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Tools;
using Lorvenia.SettingConverter.Properties;


namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    /// <summary>
    /// Define a block modulation matrix in a result calculation file from a Vampset file.
    /// </summary>
    public class VampsetBlockMatrix : VampsetMatrix
    {
        /// <summary>
        /// The channels of the matrix.
        /// </summary>
        public IReadOnlyList<VampsetBlockMatrixChannel> Channels => channels;

        /// <summary>
        /// The outputs of the matrix.
        /// </summary>
        public IReadOnlyList<VampsetBlockMatrixChannel> Outputs => outputs;

        /// <summary>
        /// The OMCB inputs of the matrix.
        /// </summary>
        public IReadOnlyList<VampsetMatrixInput> OmcbInputs => omcbInputs;

        /// <summary>
        /// The connections in the matrix.
        /// </summary>
        public IReadOnlyList<VampsetBlockMatrixConnection> Connections => connections;

        /// <summary>
        /// The number of channels msut be exported in the calculation file.
        /// </summary>
        public int ChannelsInUse { get; set; }

        /// <summary>
        /// The channels of the matrix.
        /// </summary>
        private readonly List<VampsetBlockMatrixChannel> channels = new List<VampsetBlockMatrixChannel>();

        /// <summary>
        /// The outputs of the matrix.
        /// </summary>
        private readonly List<VampsetBlockMatrixChannel> outputs = new List<VampsetBlockMatrixChannel>();

        /// <summary>
        /// The OMCB inputs of the matrix.
        /// </summary>
        private readonly List<VampsetMatrixInput> omcbInputs = new List<VampsetMatrixInput>();

        /// <summary>
        /// The connections in the matrix.
        /// </summary>
        private readonly List<VampsetBlockMatrixConnection> connections = new List<VampsetBlockMatrixConnection>();

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="id">ID of the matrix.</param>
        /// <param name="name">Name of the matrix.</param>
        public VampsetBlockMatrix(IItemId id, string name) : base(id, name) { }

        /// <summary>
        /// Clears all information.
        /// </summary>
        public override void Clear()
        {
            // Resetting ChannelsInUse together with the lists keeps the count matching the InUse
            // flags of the outputs.
            base.Clear();
            channels.Clear();
            outputs.Clear();
            omcbInputs.Clear();
            connections.Clear();
            ChannelsInUse = 0;
        }

        /// <summary>
        /// Adds a new channel in the matrix.
        /// </summary>
        /// <param name="channel">The channel to add.</param>
        public void AddChannel(VampsetBlockMatrixChannel channel)
        {
            channels.Add(channel);
        }

        /// <summary>
        /// Adds a new output in the matrix.
        /// </summary>
        /// <param name="output">The output to add.</param>
        public void AddOutput(VampsetBlockMatrixChannel output)
        {
            outputs.Add(output);
        }

        /// <summary>
        /// Adds a new OMCB input in the matrix.
        /// </summary>
        /// <param name="input">The input to add.</param>
        public void AddOmcbInput(VampsetMatrixInput input)
        {
            omcbInputs.Add(input);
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
            // Inputs are matched by translated description with redundant spaces removed, compared
            // ordinally, so case differences do not match.
            int inputIndex = inputs.FindIndex(x => string.CompareOrdinal(StringHelper.RemoveRedundantSpaces(x.Setting.TranslatedDescription), StringHelper.RemoveRedundantSpaces(inputName)) == 0);
            if (inputIndex == -1)
            {
                errors.AddError(Resources.MatrixErrorMatrixInputNotFound, FullDisplayName, inputName);
            }
            // An output matches on either its raw label or its translated label, so rules written
            // with either name resolve.
            int outputIndex = outputs.FindIndex(x => string.CompareOrdinal(StringHelper.RemoveRedundantSpaces(x.Label), StringHelper.RemoveRedundantSpaces(outputName)) == 0 || string.CompareOrdinal(StringHelper.RemoveRedundantSpaces(x.TranslatedLabel), StringHelper.RemoveRedundantSpaces(outputName)) == 0);
            if (outputIndex == -1)
            {
                errors.AddError(Resources.MatrixErrorMatrixOutputNotFound, FullDisplayName, outputName);
            }
            if (errors.Errors.Count == 0)
            {
                // Only the first connection to an output uses up a channel; later connections to
                // the same output do not count again.
                if (!outputs[outputIndex].InUse)
                {
                    // At most 32 outputs can be in use; once the cap is reached, a connection to a
                    // new output is only warned about.
                    if (ChannelsInUse < 32)
                    {
                        outputs[outputIndex].InUse = true;
                        ChannelsInUse++;
                    }
                    else
                    {
                        // too many connected outputs
                        errors.AddWarning(Resources.MatrixTheMaximumNumberOfConnectedOutputsHasBeenReached, FullDisplayName, outputName, inputName);
                    }
                }

                // Warnings are not counted as errors, so when the cap is reached the connection is
                // still added and the output stays not in use.
                if (errors.Errors.Count == 0)
                {
                    // The connection stores list indexes, so the inputs and outputs must not be
                    // reordered or removed after connections are added.
                    VampsetBlockMatrixConnection connection = new VampsetBlockMatrixConnection(inputIndex, outputIndex, type);
                    connections.Add(connection);
                }
            }

            return errors;
        }

        /// <summary>
        /// Finds the index of an output from its value index and bit.
        /// </summary>
        /// <param name="valueIndex">The value index.</param>
        /// <param name="valueBit">The value bit.</param>
        public int FindOutputIndex(int valueIndex, int valueBit)
        {
            // Returns -1 when no output has this value index and bit; unset channels have both set
            // to -1 and would match a (-1, -1) query.
            return outputs.FindIndex(x => x.ValueIndex == valueIndex && x.ValueBit == valueBit);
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
                // When no input matches, the trimmed raw name is kept so error messages still show
                // what was asked for.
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
            VampsetBlockMatrixChannel destination = outputs.FirstOrDefault(x => string.CompareOrdinal(StringHelper.RemoveRedundantSpaces(x.Label), StringHelper.RemoveRedundantSpaces(connection.Output)) == 0 || string.CompareOrdinal(StringHelper.RemoveRedundantSpaces(x.TranslatedLabel), StringHelper.RemoveRedundantSpaces(connection.Output)) == 0);
            bool success = destination != null;
            if (destination != null)
            {
                // The reported name prefers a short translated description and otherwise falls
                // back to the translated label.
                connection.OutputTranslatedName = GetOutputName(destination.TranslatedLabel, destination.TranslatedDescription);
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
            // TranslatedLabel must not be null here, because Trim would throw.
            return outputs.Select(x => x.TranslatedLabel.Trim());
        }

        /// <summary>
        /// Returns the supported connection types.
        /// </summary>
        /// <returns>Returns the supported connection types.</returns>
        public override IEnumerable<MatrixConnectionType> GetConnectionTypes()
        {
            // Only plain connections are offered, so Evaluate rejects latched and not-connected
            // types for this matrix.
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
                var input = Inputs[i].Setting;
                Loggers.Log(level, "Input  [{0,3}] : {1,-32} : '{2}'", i, input.Name, input.TranslatedDescription);
            }
            Loggers.Log(level, "Outputs");
            for (int i = 0; i < Outputs.Count; i++)
            {
                VampsetBlockMatrixChannel channel = Outputs[i];
                // Channels have no parameter name, so the name column is padded blank to keep the
                // log aligned with the input rows.
                Loggers.Log(level, "Output [{0,3}] : {1,-32} : '{2}'", i, "", channel.TranslatedLabel);
            }
        }
    }
}
