/*
 * Abstract base for a named matrix identified by an item id. Subclasses supply the input and
 * output names, the allowed connection types and the checks of a connection's input and output.
 * The base class combines these into a connection-type check, formatted names and a log listing.
 * DumpUnitTestData writes the inputs and outputs as C# array-initializer text into two files.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using NLog;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.SettingFiles.Matrices;
using Lorvenia.SettingConverter.Tools;
using IItemId = Lorvenia.SettingConverter.Interface.SettingFiles.IItemId;
using SettingFileType = Lorvenia.SettingConverter.Interface.SettingFiles.SettingFileType;

namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    public abstract class Matrix
    {
        public IItemId Id { get; protected set; }
        public string FullDisplayName { get; set; }
        /// <summary>
        /// Cleared only by Clear in this class; nothing here sets it to true.
        /// </summary>
        public bool Exists { get; set; }

        protected Matrix(IItemId id, string name)
        {
            Id = id;
            FullDisplayName = name;
        }

        /// <summary>
        /// Overrides should call this so Exists is reset too, as VampsetOutputMatrix does before
        /// clearing its own lists.
        /// </summary>
        public virtual void Clear()
        {
            Exists = false;
        }

        /// <summary>
        /// True when the connection's type is among the subclass's allowed types; the connection
        /// must not be null.
        /// </summary>
        public bool CheckConnectionType(MatrixConnection connection)
        {
            return GetConnectionTypes().Contains(connection.Type);
        }

        public abstract IEnumerable<string> GetInputs();

        /// <summary>
        /// The subclass override shown here also stores the matched display name on the connection,
        /// not just the yes or no result.
        /// </summary>
        public abstract bool CheckInput(MatrixConnection connection);

        public abstract IEnumerable<string> GetOutputs();

        public abstract bool CheckOutput(MatrixConnection connection);

        public abstract IEnumerable<MatrixConnectionType> GetConnectionTypes();

        /// <summary>
        /// Returns the requested textual representation of this <see cref="Matrix"/>.
        /// </summary>
        /// <param name="format">The requested textual format.</param>
        /// <returns>The requested textual representation of this <see cref="Matrix"/>.</returns>
        public string ToFormattedString(OperandFormat format)
        {
            // Preview and ReportFullNames give the same text; every other format, including
            // unknown values, falls back to the item id.
            switch (format)
            {
                case OperandFormat.Preview:
                {
                    return FullDisplayName;
                }
                case OperandFormat.ReportFullNames:
                {
                    return FullDisplayName;
                }
                case OperandFormat.ReportIdentifiers:
                default:
                {
                    return string.Format(Globals.InternalFormatProvider, Id.ToString());
                }
            }
        }

        /// <summary>
        /// The middle column is left blank at this level; a subclass can override Log to fill it
        /// with parameter names.
        /// </summary>
        public virtual void Log(LogLevel level)
        {
            Loggers.Log(level, "----");
            Loggers.Log(level, "Matrix '{0}'", FullDisplayName);
            Loggers.Log(level, "Inputs");
            List<string> inputs = GetInputs().ToList();
            // Indices are right-aligned in three characters, so entry 7 logs as "Input  [  7]".
            for (int i = 0; i < inputs.Count; i++)
            {
                Loggers.Log(level, "Input  [{0,3}] : {1,-32} : '{2}'", i, string.Empty, inputs[i]);
            }

            Loggers.Log(level, "Outputs");
            List<string> outputs = GetOutputs().ToList();
            for (int i = 0; i < outputs.Count; i++)
            {
                Loggers.Log(level, "Output [{0,3}] : {1,-32} : '{2}'", i, string.Empty, outputs[i]);
            }
        }

        #region Unit testing support

        public void DumpUnitTestData()
        {
            string fileNameInputs = "matrices.matrix.inputs.txt";
            string fileNameOutputs = "matrices.matrix.outputs.txt";
            // Slashes are trimmed from both ends first, so "/LedMatrix/" still selects the LED
            // file names; any other name keeps the generic ones.
            string matrixName = Id.ItemName.Trim('/');
            switch (matrixName)
            {
                case "OutputMatrix":
                {
                    fileNameInputs = "matrices.output.matrix.inputs.txt";
                    fileNameOutputs = "matrices.output.matrix.outputs.txt";
                    break;
                }
                case "LedMatrix":
                {
                    fileNameInputs = "matrices.led.matrix.inputs.txt";
                    fileNameOutputs = "matrices.led.matrix.outputs.txt";
                    break;
                }
                case "BlockMatrix":
                {
                    fileNameInputs = "matrices.block.matrix.inputs.txt";
                    fileNameOutputs = "matrices.block.matrix.outputs.txt";
                    break;
                }
            }

            // The relative file names resolve against the current working directory, and an
            // existing file is overwritten.
            using (var writer = new System.IO.StreamWriter(fileNameInputs))
            {
                writer.WriteLine(@"        private static readonly string[] MatrixInputs = new string[]");
                writer.WriteLine(@"        {");
                foreach (string input in GetInputs())
                {
                    // Each name becomes one quoted array element with a trailing comma, in
                    // GetInputs order.
                    string line = string.Format(@"            ""{0}"",", input);
                    writer.WriteLine(line);
                }
                writer.WriteLine(@"        };");
            }

            using (var writer = new System.IO.StreamWriter(fileNameOutputs))
            {
                writer.WriteLine(@"        private static readonly string[] MatrixOutputs = new string[]");
                writer.WriteLine(@"        {");
                foreach (string output in GetOutputs())
                {
                    string line = string.Format(@"            ""{0}"",", output);
                    writer.WriteLine(line);
                }
                writer.WriteLine(@"        };");
            }
        }

        #endregion
    }
}
